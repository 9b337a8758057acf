Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions


Partial Public Class Invoice

#Region " ff_CalcDueDate - calculations due date result based on terms "
    Private Shared Function ff_CalcDueDate(ByRef objinv As Invoice) As Date
        Dim ls_days As String
        Try
            Dim ld_duedate As Date

            'Get Terms
            Dim lSQl As New SQLNative
            Dim lStrSQL As String
            ' The terms value is the description text of the value-list entry linked through
            ' project_bill.payment_terms, so the terms only become a day count when that
            ' description is a plain number.
            lStrSQL = "SELECT description from project_bill pb " & _
                    "inner join value_lists_values vlv on pb.payment_terms = vlv.vl_values_id " & _
                    "WHERE project_id = '{" & objinv.project_id.ToString & "}' "

            ls_days = lSQl.ExecuteScalar(lStrSQL)
            ' A non-numeric description such as "Net 30" falls back to 30 days, while a
            ' description of "15" gives 15 days.
            If Not IsNumeric(ls_days) Then
                ls_days = 30
            End If

            ' invoice_date's value is parsed as a Date before the days are added, e.g. 30 days
            ' after 1 March gives 31 March.
            ld_duedate = DateAdd(DateInterval.Day, CInt(ls_days), Date.Parse(objinv.invoice_date.Value))

            Return ld_duedate
        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "ff_AllTaxCalcs - Calculations tax amounts"
    ''' <summary>
    ''' Adds the time, expense and fixed-fee tax amounts into the two tax buckets and their sum. The
    ''' fixed-fee taxes are Strings and are turned into numbers by the addition, so a non-numeric
    ''' fixed-fee value throws. The function then returns False, possibly with tax_amount1 already
    ''' set.
    ''' </summary>
    Private Shared Function ff_AllTaxCalcs(ByRef objinv As Invoice) As Boolean

        Try
            objinv.tax_amount1 = objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1
            objinv.tax_amount2 = objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2
            objinv.taxTotal = objinv.tax_amount1 + objinv.tax_amount2

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
#End Region

#Region "ff_AllPaymentCalcs - calculates payments "
    ''' <summary>
    ''' Fills the invoice with the project's money movements not yet tied to an invoice
    ''' (invoice_id_on IS NULL): payments, retainer transfers, refunds and credits, plus the
    ''' retainer balance. Any failure returns False and leaves the fields filled so far as they are.
    ''' </summary>
    Private Shared Function ff_AllPaymentCalcs(ByVal pProjectID As String, ByRef objinv As Invoice, ByVal pShowRetainer As Boolean) As Boolean
        Dim ls_TotalAmount As String
        Dim lData As SqlClient.SqlDataReader

        Try
            Dim lsql As New SQLNative
            ' Doubling single quotes keeps an ID that contains an apostrophe inside the quoted
            ' literal the queries build.
            pProjectID = Replace(pProjectID, "'", "''")

            '' ---get payment

            strSQL = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = 1 AND TI.project_id = '" & "{" & pProjectID & "}" & "' AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL"
            ls_TotalAmount = CStr(lsql.ExecuteScalar(strSQL))

            ' A non-numeric result, such as an empty sum, counts as 0 before it is stored.
            If Not IsNumeric(ls_TotalAmount) Then
                ls_TotalAmount = 0
            End If
            objinv.payment_received = ls_TotalAmount

            ls_TotalAmount = 0
            '' ---get payments to the retainer
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " & _
                "WHERE T.ol_client_id = 1 AND T.project_id = '" & "{" & pProjectID & "}" & "' AND T.flag_payment_to_retainer = 1 AND TI.invoice_id_on IS NULL"

            ls_TotalAmount = CStr(lsql.ExecuteScalar(strSQL))

            If Not IsNumeric(ls_TotalAmount) Then
                ls_TotalAmount = 0
            End If
            objinv.retainer_payment_to = ls_TotalAmount
            ls_TotalAmount = 0
            '' ---get payments from the retainer
            strSQL = "SELECT SUM(retainerFrom) as retainerFrom, SUM(retainerFromForInvoice) as retainerFromForInvoice FROM(SELECT CASE WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) ELSE 0 END As retainerFrom, CASE WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) ELSE 0 END As retainerFromForInvoice, invoice_id, TI.transaction_item_id FROM [transaction_items] TI INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id WHERE T.ol_client_id = 1 AND T.project_id = '" & "{" & pProjectID & "}" & "' AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL" & _
                ") TRANS"

            lData = lsql.ExecuteSqlReader(strSQL)

            If lData.HasRows Then
                lData.Read()

                ' Appending "" turns a DBNull sum into an empty string, so IsNumeric rejects it
                ' and the field becomes 0 instead of failing conversion.
                If Not IsNumeric(lData.Item("retainerFrom") & "") Then
                    objinv.retainer_payment_from = 0
                Else
                    objinv.retainer_payment_from = CType(lData.Item("retainerFrom"), Double?)
                End If

                If Not IsNumeric(lData.Item("retainerFromForInvoice") & "") Then
                    objinv.retainerFromForInvoice = 0
                Else
                    objinv.retainerFromForInvoice = CDbl(lData.Item("retainerFromForInvoice"))
                End If

            End If

            ' e.g. payments 1000, retainerFrom 200 and retainerFromForInvoice 50: with
            ' pShowRetainer, payment_received becomes 1200, otherwise 1050.
            If pShowRetainer Then
                objinv.payment_received += objinv.retainer_payment_from
            Else
                objinv.payment_received += objinv.retainerFromForInvoice
            End If

            ' The reader is closed before the next query runs on the same SQLNative object.
            lData.Close()

            '' ---get refund
            strSQL = "SELECT SUM(T.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " & _
                "WHERE T.ol_client_id = 1 AND T.project_id = '" & "{" & pProjectID & "}" & "' AND T.flag_refund_retainer = 1 AND TI.invoice_id_on IS null"

            ls_TotalAmount = CStr(lsql.ExecuteScalar(strSQL))

            If Not IsNumeric(ls_TotalAmount) Then
                ls_TotalAmount = 0
            End If
            objinv.retainer_refund = ls_TotalAmount
            ls_TotalAmount = 0
            '' ---get retainer balance -- not all retainer funds will be invoiced, therefore not all will have an invoice id
            strSQL = "SELECT " & _
                "SUM (CASE " & _
                "WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount " & _
                "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) THEN T.amount * -1 ELSE NULL " & _
                "END) AS 'Retainer' " & _
                "FROM transaction_items t WHERE t.ol_client_id = 1 AND t.project_id = '" & "{" & pProjectID & "}" & "'"

            ls_TotalAmount = CStr(lsql.ExecuteScalar(strSQL))

            If Not IsNumeric(ls_TotalAmount) Then
                ls_TotalAmount = 0
            End If
            objinv.retainer_balance = ls_TotalAmount
            ls_TotalAmount = 0
            '' ---get credits
            strSQL = "SELECT SUM(credits) as credits, SUM(creditsForInvoice) as creditsForInvoice FROM(SELECT CASE WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) ELSE 0 END As credits, CASE WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) ELSE 0 END As creditsForInvoice, invoice_id, TI.transaction_item_id FROM [transaction_items] TI INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id WHERE T.ol_client_id = 1 AND T.project_id = '" & "{" & pProjectID & "}" & "' AND T.flag_credit = 1 AND TI.invoice_id_on IS NULL" & _
                ") TRANS"

            lData = lsql.ExecuteSqlReader(strSQL)

            If lData.HasRows Then
                lData.Read()

                If Not IsNumeric(lData.Item("credits") & "") Then
                    objinv.credit_payment = 0
                Else
                    objinv.credit_payment = CType(lData.Item("credits"), Double?)
                End If

                If Not IsNumeric(lData.Item("creditsForInvoice") & "") Then
                    objinv.creditsForInvoice = 0
                Else
                    objinv.creditsForInvoice = CDbl(lData.Item("creditsForInvoice"))
                End If

            End If

            lData.Close()

            '' ---refund
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_items] TI " & _
                "WHERE TI.ol_client_id = 1 AND TI.project_id = '" & "{" & pProjectID & "}" & "' AND TI.flag_refund = 1 AND TI.invoice_id_on IS null "

            ls_TotalAmount = CStr(lsql.ExecuteScalar(strSQL))

            If Not IsNumeric(ls_TotalAmount) Then
                ls_TotalAmount = 0
            End If
            objinv.refund_amount = ls_TotalAmount
            ls_TotalAmount = 0

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

    '* No Charge Calcs
    '* Architect & Owner Interface
    '********************************************************
    Private Shared Function fp_NoChargeCalcs(ByVal pProjectID As String) As Boolean
        ' Zeroes invoiced_amount on the project's draft slips that are reimbursable or have
        ' charge_status_id 0, so fp_ApplyTax adds nothing for them. Any error returns False.
        Try
            Dim l_SQL As New SQLNative
            pProjectID = Replace(pProjectID, "'", "''")

            '* update all entries flagged nocharge en expense_id
            strSQL = "UPDATE time_expense SET invoiced_amount = 0 "
            ' A slip counts as a draft when completion_image equals the session's IMAGE_PATH
            ' followed by slip_draft.png; fp_ApplyTax picks draft slips with the same test.
            strSQL += "WHERE project_id = '" & "{" & pProjectID & "}" & "'  AND completion_image = '" & System.Web.HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png' AND "
            strSQL += "(flag_reimbursable = 1 OR charge_status_id = 0)"

            l_SQL.ExecuteSql(strSQL, False)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "APPLY TAXES"
    ''' <summary>
    ''' Totals the project's draft slips from time_expense: slip_type_id 1 feeds the time tax and
    ''' hourly basic totals, and slip_type_id 2 feeds the expense tax and totals.
    ''' </summary>
    Public Shared Sub fp_ApplyTax(ls_ProjectID As String, ByRef objInv As Invoice)
        Dim ldata As SqlClient.SqlDataReader = Nothing
        Try
            Try

                'Declaration
                Dim l_SQL As New SQLNative
                ls_ProjectID = Replace(ls_ProjectID, "'", "''")

                'GETTING TAXES FOR TIME

                '' GROUP SLIPS TO A SINGLE ENTRY ( SINGLE ROW ) FOR TIME DESCRIPTION
                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, CASE WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) else 0 end AS Tax1,CASE WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) else 0 end AS Tax2 " _
                            & "From time_expense " _
                            & "WHERE project_id = '" & "{" & ls_ProjectID & "}' " _
                            & " AND completion_image = '" & System.Web.HttpContext.Current.Session("IMAGE_PATH") _
                            & "slip_draft.png'" _
                            & "AND slip_type_id = 1 " _
                            & "GROUP BY flag_tax1,flag_tax2"

                ldata = l_SQL.ExecuteSqlReader(strSQL)

                ' The time fields are reset only when rows come back; with no draft time slips
                ' their earlier values stay.
                If ldata.HasRows Then
                    objInv.timeTax1 = 0
                    objInv.timeTax2 = 0
                    objInv.hourlyBasicSvcTotal = 0
                    While ldata.Read()
                        objInv.timeTax1 += CDbl(ldata.Item("Tax1"))
                        objInv.timeTax2 += CDbl(ldata.Item("Tax2"))
                        objInv.hourlyBasicSvcTotal += CDbl(ldata.Item("Amt"))
                    End While
                    objInv.timeTaxTotal = objInv.timeTax1 + objInv.timeTax2
                    ' timeTotal is added to rather than set, so it keeps whatever it held before
                    ' this call.
                    If (objInv.hourlyBasicSvcTotal > 0) Then
                        objInv.showTimeAdj = "1"
                        objInv.timeTotal += objInv.hourlyBasicSvcTotal
                    End If


                End If
                ldata.Close()


                '' GROUP SLIPS TO A SINGLE ENTRY ( SINGLE ROW ) FOR EXPENSE DESCRIPTION
                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, CASE WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) else 0 end AS Tax1,CASE WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) else 0 end AS Tax2 " _
                            & "From time_expense " _
                            & "WHERE project_id = '" & "{" & ls_ProjectID & "}' " _
                            & " AND completion_image = '" & System.Web.HttpContext.Current.Session("IMAGE_PATH") _
                            & "slip_draft.png'" _
                            & "AND slip_type_id = 2 " _
                            & "GROUP BY flag_tax1, flag_tax2"

                ldata = l_SQL.ExecuteSqlReader(strSQL)

                If ldata.HasRows Then
                    ' Only the first returned group is read, so the expense values come from a
                    ' single flag combination when slips carry several.
                    ldata.Read()
                    objInv.expenseTax1 = CDbl(ldata.Item("Tax1"))
                    objInv.expenseTax2 = CDbl(ldata.Item("Tax2"))
                    ' expense_tax_percent receives the sum of the two expense tax amounts.
                    objInv.expense_tax_percent = objInv.expenseTax1 + objInv.expenseTax2
                    objInv.expenseTotal = CDbl(ldata.Item("Amt"))
                    ' A positive expense_amount already on the invoice is added on top of the
                    ' draft expense total.
                    If (objInv.expense_amount > 0) Then
                        objInv.expenseTotal += objInv.expense_amount
                    End If
                End If
                ldata.Close()


            Catch ex As Exception
                ' The inner handler closes a reader left open by a failed query before rethrowing;
                ' the outer handler only rethrows.
                If ldata IsNot Nothing AndAlso Not ldata.IsClosed Then ldata.Close()
                Throw
            End Try

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
#Region "Applying Caps"
    ''' <summary>
    ''' Caps each phase flagged flag_hourly_cap. The budget comes from budget_fees_hourly and the
    ''' amount already billed from the phase's invoice line amounts. Draft slips in
    ''' hourlyBasicSvcSQLQuery are then trimmed so the phase does not pass its budget.
    ''' </summary>
    Public Shared Sub applyHourlyBasicSvcCap(ol_client_id As Integer, pProjectID As String, objinv As Invoice)
        Dim strSQL As String
        Dim dt_PCList As New DataTable
        Dim dt_adjustments As New DataTable
        pProjectID = Replace(pProjectID, "'", "''")

        '*  Updating invoiced amount in time_expense table

        strSQL = "SELECT PP.project_phase_id, MAX(COALESCE(PP.budget_fees_hourly,0)), SUM(COALESCE(IL.amount,0))" & _
        " FROM project_phase PP LEFT JOIN invoice_lineitems IL ON PP.project_phase_id = IL.project_phase_id WHERE PP.ol_client_id = " & ol_client_id & _
        " AND PP.project_id = '" & "{" & pProjectID & "}" & "'" & _
        " AND PP.flag_hourly_cap = 1" & _
        " GROUP BY PP.project_phase_id"

        dt_PCList = mdlData.gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

        ' hourlyBasicSvcSQLQuery is inserted as a subquery inside IN (...), so it has to select
        ' time_expense_id values.
        strSQL = "SELECT time_expense_id, phase_id, invoiced_amount from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"

        dt_adjustments = mdlData.gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

        If dt_PCList IsNot Nothing AndAlso dt_PCList.Rows.Count > 0 Then
            Dim ldecHourlyBudget, ldecInvoicedAmount As Double
            Dim lg_recid As Guid
            Dim ldecAdjustments As Double
            Dim lblnCapReached As Boolean
            Dim objTimeExpense As Time_Expense
            Dim llstUpdateField As ArrayList
            For i As Integer = 0 To dt_PCList.Rows.Count - 1
                ldecHourlyBudget = dt_PCList.Rows(i).Item(1)
                lg_recid = dt_PCList.Rows(i).Item(0) 'Project Phase
                ldecInvoicedAmount = dt_PCList.Rows(i).Item(2)
                ldecAdjustments = 0
                ' A phase already billed at or over its budget sends all its slips to 0.
                lblnCapReached = IIf(ldecInvoicedAmount >= ldecHourlyBudget, True, False)

                ' Slips are taken in the order this query returns them, as it has no ORDER BY, and
                ' only those of the current phase are touched.
                For j As Integer = 0 To dt_adjustments.Rows.Count - 1
                    llstUpdateField = New ArrayList
                    If CType(dt_adjustments.Rows(j).Item("phase_id"), Guid) = lg_recid Then
                        objTimeExpense = New Time_Expense()

                        If lblnCapReached Then
                            objTimeExpense.invoiced_amount = 0
                            llstUpdateField.Add("invoiced_amount")
                        Else
                            ' e.g. budget 1000, billed 700 and slips 200, 150, 80 leave 300. The
                            ' 200 slip fits, leaving 100. The 150 slip is cut to 100 and the cap
                            ' is reached, so the 80 slip becomes 0.
                            If ((ldecHourlyBudget - ldecInvoicedAmount - ldecAdjustments) - dt_adjustments.Rows(j).Item("invoiced_amount")) < 0 Then
                                Dim decNewFeeAmt As Double = (ldecHourlyBudget - ldecInvoicedAmount - ldecAdjustments)
                                objTimeExpense.invoiced_amount = decNewFeeAmt
                                llstUpdateField.Add("invoiced_amount")
                                lblnCapReached = True
                            End If
                            ldecAdjustments += dt_adjustments.Rows(j).Item("invoiced_amount")
                        End If
                        ' Every matched slip gets an update call; a slip that fits under the
                        ' budget has only time_expense_id in its ParamList.
                        objTimeExpense.time_expense_id = dt_adjustments.Rows(j).Item("time_expense_id")
                        llstUpdateField.Add("time_expense_id")
                        objTimeExpense.ParamList = llstUpdateField
                        objTimeExpense.CreateUpdateTimeExpense(True, False)
                        objTimeExpense = Nothing
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Caps the basic hourly draft slips against the project-wide capAmount, counting time already
    ''' billed on job codes that take part in the cap.
    ''' </summary>
    Public Shared Sub applyTotalTimeCap(ol_client_id As Integer, pProjectID As String, objinv As Invoice)

        Dim strSQL As String
        Dim dt_Adjustments As New DataTable
        Dim dt_phases As New DataTable
        Dim l_SQL As New SQLNative
        pProjectID = Replace(pProjectID, "'", "''")
        ''*  Updating invoiced amount in time_expense table

        strSQL = "SELECT SUM(TE.invoiced_amount) As invoiced_amount FROM time_expense TE WHERE TE.ol_client_id = " & ol_client_id & " AND " & _
                 "TE.project_id = '" & "{" & pProjectID & "}" & "'" & " AND TE.slip_type_id = 1" & " AND TE.completion_image LIKE '%billed%'" _
               & " AND TE.job_code_id NOT IN (SELECT pjc.project_job_code_id FROM project_job_code pjc WHERE pjc.project_id = TE.project_id AND (pjc.flag_cap IS NULL OR pjc.flag_cap = 0))"

        dt_phases = l_SQL.ExecuteSqlDatatable(strSQL)


        ' Slips from phases with flag_hourly_cap come first, then smaller amounts, so the larger
        ' and later slips are the ones that get cut or zeroed.
        strSQL = "SELECT time_expense_id, invoiced_amount from time_expense TE INNER JOIN project_phase PP ON TE.phase_id=PP.project_phase_id where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ") ORDER BY flag_hourly_cap DESC, invoiced_amount"

        dt_Adjustments = l_SQL.ExecuteSqlDatatable(strSQL)

        ' iTotal is reset here and again after the loop, so no value carries between calls.
        iTotal = 0
        If dt_phases IsNot Nothing AndAlso dt_phases.Rows.Count > 0 Then
            ' Appending "" turns a NULL sum into an empty string, leaving iTotal at 0.
            If (dt_phases.Rows(0)(0) & "" <> String.Empty) Then
                iTotal = dt_phases.Rows(0)(0)
            End If
        End If
        Dim blnCapReached As Boolean
        Dim lecAdjustments As Double


        ' With capAmount 0 and nothing billed, 0 >= 0 counts as reached and every slip is set to
        ' 0.
        If iTotal >= objinv.capAmount Then
            blnCapReached = True
        Else
            blnCapReached = False
        End If

        For i As Integer = 0 To dt_Adjustments.Rows.Count - 1

            strSQL = "UPDATE time_expense SET invoiced_amount = "
            ' The running total includes the current slip before the balance is checked.
            lecAdjustments += dt_Adjustments.Rows(i).Item("invoiced_amount")

            If blnCapReached Then
                strSQL += "0"
            Else
                ' e.g. cap 1000, billed 800 and slips 50, 100, 120: after the first two slips the
                ' balance is 50. Adding 120 gives -70, so that slip is set to 120 - 70 = 50 and
                ' the rest become 0. A balance of exactly 0 keeps the slip's full amount but marks
                ' the cap reached.
                Dim decBalance As Double = (objinv.capAmount - iTotal - lecAdjustments)
                If decBalance <= 0 Then
                    strSQL &= (dt_Adjustments.Rows(i).Item("invoiced_amount") - (iTotal + lecAdjustments - objinv.capAmount))

                    blnCapReached = True
                Else
                    ' Slips still under the cap get an empty statement, which the check below
                    ' skips, so they stay unchanged.
                    strSQL = ""
                End If
            End If
            If strSQL <> "" Then
                strSQL += " WHERE time_expense_id = '" & dt_Adjustments.Rows(i).Item("time_expense_id").ToString & "'"
                l_SQL.ExecuteSql(strSQL, False)
            End If
        Next

        iTotal = 0

    End Sub

#End Region

#Region "Apply Adjustments on Fee"

    ''' <summary>
    ''' Applies adjustmentValue to each non-zero draft slip in one slip list and adds each change to
    ''' the invoice's adjustment totals. It acts only when adjustmentMethod is 1 and the value is
    ''' non-zero.
    ''' </summary>
    Public Shared Sub applyAdjustment(objinv As Invoice, Type As String, pQType As String)
        Try
            Dim l_TimeExp As New SQLNative
            Dim dt_PCList As New DataTable
            Dim l_TimeExpense As New Time_Expense
            Dim ldecAdjustments As Decimal
            Dim l_Sql As New SQLNative
            Dim llstUpdateField As New ArrayList

            If objinv.adjustmentMethod = 1 And objinv.adjustmentValue <> 0 Then 'Percent
                strSQL = "SELECT time_expense_id, ISNULL(invoiced_amount, 0) AS invoiced_amount FROM time_expense WHERE time_expense_id IN "
                ' Type "Time" with pQType "Basic" uses hourlyBasicSvcSQLQuery, "Time" with any
                ' other pQType uses timeSQLQuery, and any other Type uses expenseSQLQuery.
                If Type = "Time" Then
                    If pQType = "Basic" Then
                        strSQL = strSQL & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
                    Else
                        strSQL = strSQL & "(" & objinv.timeSQLQuery & ")"
                    End If
                Else
                    strSQL = strSQL & "(" & objinv.expenseSQLQuery & ")"
                End If
                dt_PCList = mdlData.gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                If dt_PCList Is Nothing Then
                    Exit Sub
                End If

                For i As Integer = 0 To dt_PCList.Rows.Count - 1
                    ' With "%" the change is a share of the slip, e.g. -10 on 250 gives -25 and a
                    ' new amount of 225. Any other adjustmentBy adds the value itself to each
                    ' slip.
                    If objinv.adjustmentBy = "%" Then
                        ldecAdjustments = (dt_PCList.Rows(i).Item("invoiced_amount") * objinv.adjustmentValue) / 100
                    Else
                        ldecAdjustments = objinv.adjustmentValue
                    End If

                    ' Slips whose amount prints as "0" are skipped and add nothing to the totals.
                    If dt_PCList.Rows(i).Item("invoiced_amount").ToString <> "0" Then
                        l_TimeExpense.invoiced_amount = dt_PCList.Rows(i).Item("invoiced_amount") + ldecAdjustments
                        ' The same Time_Expense object and field list serve every row, so the list
                        ' gains two more entries for each updated slip.
                        llstUpdateField.Add("invoiced_amount")

                        l_TimeExpense.time_expense_id = dt_PCList.Rows(i).Item("time_expense_id")
                        llstUpdateField.Add("time_expense_id")

                        l_TimeExpense.ParamList = llstUpdateField

                        Call l_TimeExpense.CreateUpdateTimeExpense(True, False)

                        ' Basic and additional time changes each go to their own field and also to
                        ' slipAdjustment; expense changes go to expenseAdjustment.
                        If Type = "Time" Then
                            If pQType = "Basic" Then
                                objinv.slipAdjustmentBasic += Convert.ToDouble(ldecAdjustments)
                            Else
                                objinv.slipAdjustmentAdditional += Convert.ToDouble(ldecAdjustments)
                            End If
                            objinv.slipAdjustment += Convert.ToDouble(ldecAdjustments)
                        Else
                            objinv.expenseAdjustment += Convert.ToDouble(ldecAdjustments)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
#Region "Apply dse rate to tine, expense feeAdj FES"
    ''' <summary>
    ''' Rewrites invoiced_amount of the project's slips in one list as the worker's salary from
    ''' user_hr × dpesMult × hours, e.g. 40 × 2.5 × 3 = 300.
    ''' </summary>
    Public Shared Sub applyDseDpeRate(objInv As Invoice, qType As String)

        Try
            Dim Sql As New SQLNative

            ' Only "DSE" selects dse_salary; any other dpesType uses dpe_salary.
            If objInv.dpesType = "DSE" Then
                strSQL = "Update T set T.invoiced_amount = U.dse_salary * " & objInv.dpesMult.ToString() & " * hours From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            Else
                strSQL = "Update T set T.invoiced_amount = U.dpe_salary * " & objInv.dpesMult.ToString() & " * hours From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            End If
            strSQL = strSQL & "WHERE project_id = '" & "{" & objInv.project_id.ToString() & "}'  AND time_expense_id IN ("

            ' "Basic" uses hourlyBasicSvcSQLQuery, "Time" uses timeSQLQuery, and any other value
            ' uses expenseSQLQuery.
            If qType = "Basic" Then
                strSQL += objInv.hourlyBasicSvcSQLQuery
            ElseIf qType = "Time" Then
                strSQL += objInv.timeSQLQuery
            Else
                strSQL += objInv.expenseSQLQuery
            End If
            strSQL += ")"

            Sql.ExecuteSql(strSQL, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

End Class

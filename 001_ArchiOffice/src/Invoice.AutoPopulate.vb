Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.HttpContext

Partial Public Class Invoice

#Region "Auto Populate Invoice Form Fields"

    ''' <summary>
    ''' Works out the invoice due date from the project's payment terms. It reads the description of
    ''' the project's payment-terms entry and treats it as a number of days, then adds those days to
    ''' the invoice date. For example, a description of "45" gives the invoice date plus 45 days.
    ''' Any exception in the lookup, the conversion or the date parse is caught, and the method then
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function ff_CalcDueDate(ByRef objinv As Invoice) As DateTime
        Dim xSQL As String
        Dim numDays As String
        Dim result As DateTime
        Try
            Dim sql As New SQLNative()

            ' The terms are stored as a value_lists_values id on project_bill, so the join turns
            ' that id into the description text. The project id goes in as a braced GUID literal.
            xSQL = "SELECT description from project_bill pb inner join value_lists_values vlv on pb.payment_terms = vlv.vl_values_id WHERE project_id = '{" & objinv.project_id.ToString & "}' "
            numDays = sql.ExecuteScalar(xSQL)
            ' A description that is missing or not numeric falls back to 30 days.
            If Not IsNumeric(numDays) Then
                numDays = 30
            End If

            ' CInt rounds a fractional description to a whole day count, so "10.5" becomes 10
            ' days. Parsing invoice_date.Value throws when the date cannot be read, and that
            ' exception ends in the Catch below.
            result = DateAdd(DateInterval.Day, CInt(numDays), DateTime.Parse(objinv.invoice_date.Value))
        Catch ex As Exception
            ' Assigning Nothing to a DateTime gives DateTime.MinValue, so a failure comes back as
            ' that value and not as an exception.
            result = Nothing

            Return result
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Combines the per-source tax amounts into the two tax totals and the grand tax total. The
    ''' time and expense parts are the ones fp_ApplyTax fills, so this gives current figures only
    ''' after that has run. For example, timeTax1 10, expenseTax1 2 and fixedFeeTax1 3 give
    ''' tax_amount1 15. Any exception makes it return False.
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

    ''' <summary>
    ''' Fills the invoice's payment, retainer, credit and refund fields from the transaction tables.
    ''' Each query looks only at client 1 and the given project, and apart from the retainer balance
    ''' only at items not yet placed on an invoice (invoice_id_on IS NULL). Every sum that is not
    ''' numeric becomes 0. If a query throws, the method returns False and keeps the fields it had
    ''' already set.
    ''' </summary>
    Private Shared Function ff_AllPaymentCalcs(pProjectID As String, ByRef objinv As Invoice, pShowRetainer As Boolean) As Boolean
        Dim rtnValue As String

        ' Doubling the single quotes keeps the project id inside its quoted literal. The same step
        ' appears in each method below that splices pProjectID into SQL.
        pProjectID = Replace(pProjectID, "'", "''")

        Try

            Dim sql As New SQLNative
            ' Payments recorded directly on items. This sum becomes the base of payment_received,
            ' and the retainer drawdown is added to it further down.
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_items] TI " &
                     "WHERE TI.ol_client_id = 1 AND TI.project_id = '{" & pProjectID & "}' " &
                     "AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL"

            rtnValue = sql.ExecuteScalar(strSQL)
            If Not IsNumeric(rtnValue) Then
                rtnValue = 0
            End If
            objinv.payment_received = rtnValue


            rtnValue = 0
            ' Payments into the retainer are found by a flag on the transaction header, so the
            ' header is joined to its items to apply the uninvoiced filter.
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " &
                     "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' " &
                     "AND T.flag_payment_to_retainer = 1 AND TI.invoice_id_on IS NULL"

            rtnValue = sql.ExecuteScalar(strSQL)
            If Not IsNumeric(rtnValue) Then
                rtnValue = 0
            End If
            objinv.retainer_payment_to = rtnValue

            Dim retainerTransactions As SqlDataReader

            rtnValue = 0
            ' Splits retainer drawdowns in two by whether the item has an invoice_id. retainerFrom
            ' holds the linked ones and retainerFromForInvoice the unlinked ones. Wrapping both in
            ' one outer SUM returns them in a single row.
            strSQL = "SELECT SUM(retainerFrom) as retainerFrom, SUM(retainerFromForInvoice) as retainerFromForInvoice FROM(SELECT CASE WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) ELSE 0 END As retainerFrom, CASE WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) ELSE 0 END As retainerFromForInvoice, " &
                    "invoice_id, TI.transaction_item_id FROM [transaction_items] TI INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id " &
                    "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' " &
                    "AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL) TRANS"

            retainerTransactions = sql.ExecuteSqlReader(strSQL)
            If retainerTransactions.HasRows Then
                retainerTransactions.Read()

                ' Appending "" turns a DBNull sum (no matching items) into an empty string, which
                ' fails IsNumeric and so stores 0.
                If Not IsNumeric(retainerTransactions("retainerFrom") & "") Then
                    objinv.retainer_payment_from = 0
                Else
                    objinv.retainer_payment_from = retainerTransactions("retainerFrom")
                End If

                If Not IsNumeric(retainerTransactions("retainerFromForInvoice") & "") Then
                    objinv.retainerFromForInvoice = 0
                Else
                    objinv.retainerFromForInvoice = retainerTransactions("retainerFromForInvoice")
                End If

            End If

            ' pShowRetainer chooses which drawdown part counts as received. For example, with
            ' payments of 100, retainerFrom 40 and retainerFromForInvoice 25, payment_received
            ' becomes 140 when true and 125 when false.
            If pShowRetainer Then
                objinv.payment_received += objinv.retainer_payment_from
            Else
                objinv.payment_received += objinv.retainerFromForInvoice
            End If

            ' The reader is closed before the next query runs on the same SQLNative object.
            retainerTransactions.Close()

            ' Retainer refunds are flagged on the header but read only where the joined item is
            ' still uninvoiced.
            strSQL = "SELECT SUM(T.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " &
                     "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' " &
                     "AND T.flag_refund_retainer = 1 AND TI.invoice_id_on IS null"

            rtnValue = sql.ExecuteScalar(strSQL)
            If Not IsNumeric(rtnValue) Then
                rtnValue = 0
            End If
            objinv.retainer_refund = rtnValue


            rtnValue = 0
            ' Net retainer balance across all of the project's items, whether invoiced or not.
            ' Retainer rows flagged as payments-to count as positive, other retainer rows count as
            ' negative, and non-retainer rows give NULL, which SUM ignores. For example, 500 paid
            ' in and 200 drawn gives 300.
            strSQL = "SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) THEN T.amount * -1 " &
                    "ELSE NULL END) AS 'Retainer' " &
                     "FROM transaction_items t WHERE t.ol_client_id = 1 AND t.project_id = '{" & pProjectID & "}'"

            rtnValue = sql.ExecuteScalar(strSQL)
            If Not IsNumeric(rtnValue) Then
                rtnValue = 0
            End If
            objinv.retainer_balance = rtnValue

            rtnValue = 0
            ' Credits use the same linked/unlinked split as the retainer drawdown. The two parts
            ' are stored separately here and are not added into payment_received.
            strSQL = "SELECT SUM(credits) as credits, SUM(creditsForInvoice) as creditsForInvoice FROM(SELECT CASE WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) ELSE 0 END As credits, CASE WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) ELSE 0 END As creditsForInvoice, " &
                    "invoice_id, TI.transaction_item_id FROM [transaction_items] TI INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id " &
                    "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' " &
                    "AND T.flag_credit = 1 AND TI.invoice_id_on IS NULL) TRANS"

            Dim creditTransactions As SqlDataReader

            creditTransactions = sql.ExecuteSqlReader(strSQL)
            If creditTransactions.HasRows Then
                creditTransactions.Read()

                If Not IsNumeric(creditTransactions("credits") & "") Then
                    objinv.credit_payment = 0
                Else
                    objinv.credit_payment = creditTransactions("credits")
                End If

                If Not IsNumeric(creditTransactions("creditsForInvoice") & "") Then
                    objinv.creditsForInvoice = 0
                Else
                    objinv.creditsForInvoice = creditTransactions("creditsForInvoice")
                End If
            End If
            creditTransactions.Close()

            ' Refunds flagged directly on uninvoiced items.
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_items] TI " &
                     "WHERE TI.ol_client_id = 1 AND TI.project_id = '{" & pProjectID &
                     "}' AND TI.flag_refund = 1 AND TI.invoice_id_on IS null "

            rtnValue = sql.ExecuteScalar(strSQL)
            If Not IsNumeric(rtnValue) Then
                rtnValue = 0
            End If
            objinv.refund_amount = rtnValue
            rtnValue = 0
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Sets invoiced_amount to 0 on the project's draft slips that are reimbursable or have
    ''' charge_status_id 0. A slip counts as draft when its completion_image equals the session
    ''' IMAGE_PATH followed by slip_draft.png. Any exception makes it return False.
    ''' </summary>
    Private Shared Function fp_NoChargeCalcs(pProjectID As String) As Boolean
        pProjectID = Replace(pProjectID, "'", "''")
        Try
            Dim sql As New SQLNative
            strSQL = "UPDATE time_expense SET invoiced_amount = 0 "
            strSQL += "WHERE project_id = '{" & pProjectID & "}'  AND completion_image = '" & HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png' AND "
            strSQL += "(flag_reimbursable = 1 OR charge_status_id = 0)"
            sql.ExecuteSql(strSQL, False)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Totals the project's draft slips and their taxes, with time slips (slip_type_id 1) and
    ''' expense slips (2) handled separately. Rows are grouped by the two tax flags, so each group
    ''' yields its amount and a tax sum only for the flags it has set. Exceptions are passed on to
    ''' the caller.
    ''' </summary>
    Public Shared Sub fp_ApplyTax(ls_ProjectID As String, ByRef objInv As Invoice)
        ls_ProjectID = Replace(ls_ProjectID, "'", "''")
        Try
            Try
                Dim sql As New SQLNative()
                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, " &
                    "CASE WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) else 0 end AS Tax1," &
                    "CASE WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) else 0 end AS Tax2 " &
                    "From time_expense WHERE project_id = '{" & ls_ProjectID & "}'  AND completion_image = '" & HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png'" &
                    "AND slip_type_id = 1 GROUP BY flag_tax1,flag_tax2"
                Dim rowsTime As SqlDataReader = sql.ExecuteSqlReader(strSQL)
                ' The time totals are reset only when rows exist, so with no draft time slips the
                ' earlier values stay. For example, a group with tax1 set, a 0.05 rate and 200
                ' invoiced plus an untaxed group of 100 give timeTax1 10 and hourlyBasicSvcTotal
                ' 300.
                If rowsTime.HasRows Then
                    objInv.timeTax1 = 0
                    objInv.timeTax2 = 0
                    objInv.hourlyBasicSvcTotal = 0
                    While rowsTime.Read()
                        objInv.timeTax1 += rowsTime("Tax1")
                        objInv.timeTax2 += rowsTime("Tax2")
                        objInv.hourlyBasicSvcTotal += rowsTime("Amt")
                    End While
                    objInv.timeTaxTotal = objInv.timeTax1 + objInv.timeTax2
                    ' timeTotal grows and showTimeAdj is set only when the draft time amount is
                    ' positive.
                    If objInv.hourlyBasicSvcTotal > 0 Then
                        objInv.showTimeAdj = "1"
                        objInv.timeTotal += objInv.hourlyBasicSvcTotal
                    End If
                End If
                rowsTime.Close()

                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, " &
                  "CASE WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) else 0 end AS Tax1," &
                  "CASE WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) else 0 end AS Tax2 " &
                  "From time_expense WHERE project_id = '{" & ls_ProjectID & "}'  AND completion_image = '" & HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png'" &
                  "AND slip_type_id = 2 GROUP BY flag_tax1, flag_tax2"
                Dim rowsExp As SqlDataReader = sql.ExecuteSqlReader(strSQL)
                ' This reads a single row from the expense groups. expense_tax_percent receives
                ' the sum of the two tax amounts, and expense_amount is added to expenseTotal only
                ' when it is positive.
                If rowsExp.HasRows Then
                    rowsExp.Read()
                    objInv.expenseTax1 = rowsExp("Tax1")
                    objInv.expenseTax2 = rowsExp("Tax2")

                    objInv.expense_tax_percent = objInv.expenseTax1 + objInv.expenseTax2

                    objInv.expenseTotal = rowsExp("Amt")
                    If objInv.expense_amount > 0 Then
                        objInv.expenseTotal += objInv.expense_amount
                    End If
                End If
                rowsExp.Close()

            Catch ex As Exception
                Throw
            End Try

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Enforces each hourly-capped phase's fee budget on the slips chosen for invoicing. Per phase
    ''' it compares budget_fees_hourly with the amount already on invoice line items, then walks the
    ''' chosen slips of that phase in the order the query returns them. Slips that fit keep their
    ''' amount, the first slip that would overrun is cut to the remaining room, and every later slip
    ''' is set to 0.
    ''' </summary>
    Public Shared Sub applyHourlyBasicSvcCap(ByVal ol_client_id As Integer, pProjectID As String, objinv As Invoice)
        Dim sql As String
        Dim dt, hbsPhases As New DataTable
        pProjectID = Replace(pProjectID, "'", "''")
        sql = "SELECT PP.project_phase_id, MAX(COALESCE(PP.budget_fees_hourly,0)), SUM(COALESCE(IL.amount,0)) " &
                "FROM project_phase PP LEFT JOIN invoice_lineitems IL ON PP.project_phase_id = IL.project_phase_id WHERE PP.ol_client_id = " & ol_client_id & " AND PP.project_id = '{" & pProjectID & "}' " &
                "AND PP.flag_hourly_cap = 1 GROUP BY PP.project_phase_id"

        ' The columns are unnamed and are read by position: 0 is the phase id, 1 is the cap and 2
        ' is the invoiced sum. COALESCE keeps both numbers non-null when a phase has no budget or
        ' no line items.
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)

        ' hourlyBasicSvcSQLQuery is spliced in as a subquery and must return time_expense_id
        ' values.
        sql = "SELECT time_expense_id, phase_id, invoiced_amount from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        hbsPhases = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                Dim idx As Integer

                'variables
                Dim hourlyCap As Double
                Dim phaseID As Guid
                Dim sumAmt As Double
                Dim sumAdj As Double
                Dim capped As Boolean

                Dim objTimeExpense As Time_Expense
                Dim idx2 As Integer
                Dim paramList As ArrayList

                For idx = 0 To dt.Rows.Count - 1
                    hourlyCap = dt.Rows(idx)(1)
                    phaseID = dt.Rows(idx)(0)
                    sumAmt = dt.Rows(idx)(2)
                    sumAdj = 0

                    ' When the line items already reach the cap, every chosen slip in the phase is
                    ' set to 0.
                    If sumAmt >= hourlyCap Then capped = True Else capped = False

                    For idx2 = 0 To hbsPhases.Rows.Count - 1 'loops through user selected timeexps to be invoiced 
                        paramList = New ArrayList
                        If CType(hbsPhases.Rows(idx2)("phase_id"), Guid) = phaseID Then
                            objTimeExpense = New Time_Expense
                            If capped = True Then
                                objTimeExpense.invoiced_amount = 0
                                paramList.Add("invoiced_amount")
                            Else
                                ' For example, a cap of 1000, 700 invoiced and slips of 200 then
                                ' 150: the first leaves 100 of room and is kept, and the second
                                ' would overrun by 50, so it is cut to 100.
                                If (hourlyCap - sumAmt - sumAdj) - (hbsPhases.Rows(idx2)("invoiced_amount")) < 0 Then
                                    Dim adj As Double   'amt to adjust time entry by
                                    adj = hourlyCap - sumAmt - sumAdj

                                    objTimeExpense.invoiced_amount = adj
                                    paramList.Add("invoiced_amount")
                                    capped = True
                                End If
                                sumAdj += (hbsPhases.Rows(idx2)("invoiced_amount"))
                            End If

                            objTimeExpense.time_expense_id = hbsPhases.Rows(idx2)("time_expense_id")
                            paramList.Add("time_expense_id")
                            objTimeExpense.ParamList = paramList
                            ' The update runs for every matching slip. When a slip is kept,
                            ' paramList lists only time_expense_id.
                            objTimeExpense.CreateUpdateTimeExpense(True, False)
                            objTimeExpense = Nothing
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enforces the invoice's overall capAmount on the chosen time slips. It first sums the already
    ''' billed time on cap-counted job codes into iTotal, then walks the chosen slips with
    ''' hourly-capped phases first and smaller amounts first. It writes SQL updates only for the
    ''' slip that crosses the cap and for every slip after it.
    ''' </summary>
    Public Shared Sub applyTotalTimeCap(ByVal ol_client_id As Integer, pProjectID As String, objinv As Invoice)

        Dim sql As String
        Dim dt, hbsPhases As New DataTable

        Dim comSql As New SQLNative

        pProjectID = Replace(pProjectID, "'", "''")

        ' A slip is counted unless its job code is one of the project's codes with flag_cap unset
        ' or 0. Only slips whose completion_image contains "billed" are counted.
        sql = "SELECT SUM(TE.invoiced_amount) As invoiced_amount FROM time_expense TE " &
              "WHERE TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & pProjectID & "}' " &
              "AND TE.slip_type_id = 1 AND TE.completion_image LIKE '%billed%' " &
              "AND TE.job_code_id NOT IN (SELECT pjc.project_job_code_id FROM project_job_code pjc " &
              "WHERE pjc.project_id = TE.project_id AND (pjc.flag_cap IS NULL OR pjc.flag_cap = 0))"

        dt = comSql.ExecuteSqlDatatable(sql)

        sql = "SELECT time_expense_id, invoiced_amount from time_expense TE INNER JOIN project_phase PP ON TE.phase_id=PP.project_phase_id " &
              "where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ") ORDER BY flag_hourly_cap DESC, invoiced_amount"

        hbsPhases = comSql.ExecuteSqlDatatable(sql)

        iTotal = 0      'Sum of whats being invoiced

        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                ' Appending "" catches the DBNull that SUM returns when no slip matches, so iTotal
                ' stays 0.
                If dt.Rows(0)(0) & "" <> String.Empty Then
                    iTotal = dt.Rows(0)(0)
                End If
            End If
        End If

        'variables
        Dim idx As Integer
        Dim capped As Boolean

        Dim hourlyCap As Double = objinv.capAmount      ' the cap
        Dim sumAmt As Double = iTotal       ' should go off of what's not invoiced and billed vs whats being selected ((amount less than 0 after taking in to account the currently invoices))
        Dim sumAdj As Double         'running balance of amount of time being invoiced

        If sumAmt >= hourlyCap Then capped = True Else capped = False

        For idx = 0 To hbsPhases.Rows.Count - 1 'loops through user selected timeexps to be invoiced 
            sql = "UPDATE time_expense SET invoiced_amount = "

            ' The running total includes the current slip before the test. For example, with a cap
            ' of 1000, iTotal 600 and slips of 150 then 300: after 150 there is 250 left and no
            ' update, and after 300 the running total overshoots by 50, so that slip is set to
            ' 250.
            sumAdj += hbsPhases.Rows(idx)("invoiced_amount")

            If capped Then
                sql = sql & 0
            ElseIf hourlyCap - iTotal - sumAdj <= 0 Then       'removes time from a timeexp until cap is reached

                Dim adj As Double = hbsPhases.Rows(idx)("invoiced_amount")

                sql &= hbsPhases.Rows(idx)("invoiced_amount") - ((iTotal + sumAdj) - hourlyCap)

                capped = True

            Else
                ' An empty statement marks a slip that fits under the cap, and nothing is written
                ' for it.
                sql = ""
            End If

            If sql <> "" Then
                sql = sql & " WHERE time_expense_id = '" & hbsPhases.Rows(idx)("time_expense_id").ToString & "'"
                comSql.ExecuteSql(sql, False)
            End If
        Next

        ' iTotal is zeroed so the next call starts from its own billed sum.
        iTotal = 0

    End Sub

    ''' <summary>
    ''' Adds an adjustment to each chosen slip when adjustmentMethod is 1 and adjustmentValue is
    ''' non-zero. The slip set comes from the basic-service, time or expense subquery, chosen by
    ''' Type and pQType. With adjustmentBy "%", a slip of 200 at 10 becomes 220. Otherwise the flat
    ''' value is added to each slip, so -5 turns 200 into 195.
    ''' </summary>
    Public Shared Sub applyAdjustment(objinv As Invoice, Type As String, pQType As String)
        Try
            'write time expense items here
            Dim sql As New SQLNative
            Dim dt As New DataTable
            Dim cmd As New SQLNative
            Dim objTimeExp As New Time_Expense
            Dim paramList As New ArrayList
            Dim amount As Decimal
            If objinv.adjustmentMethod = 1 And objinv.adjustmentValue <> 0 Then
                strSQL = "SELECT time_expense_id, ISNULL(invoiced_amount, 0) AS invoiced_amount FROM time_expense WHERE time_expense_id IN "
                If Type = "Time" Then
                    If pQType = "Basic" Then
                        strSQL += "(" & objinv.hourlyBasicSvcSQLQuery & ")"
                    Else
                        strSQL += "(" & objinv.timeSQLQuery & ")"
                    End If
                Else
                    strSQL += "(" & objinv.expenseSQLQuery & ")"
                End If

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQL)
                If dt Is Nothing Then Return

                For idx As Integer = 0 To dt.Rows.Count - 1
                    If objinv.adjustmentBy = "%" Then
                        amount = CDec((dt.Rows(idx)("invoiced_amount") * objinv.adjustmentValue) / 100)
                    Else
                        amount = CDec(objinv.adjustmentValue)
                    End If

                    ' Slips whose amount reads as 0 are skipped and get no flat amount either.
                    ' Basic and additional time adjustments each also add into slipAdjustment,
                    ' while expense adjustments go only to expenseAdjustment.
                    If dt.Rows(idx)("invoiced_amount").ToString <> "0" Then
                        objTimeExp.invoiced_amount = dt.Rows(idx)("invoiced_amount") + amount
                        paramList.Add("invoiced_amount")
                        objTimeExp.time_expense_id = dt.Rows(idx)("time_expense_id")
                        paramList.Add("time_expense_id")
                        objTimeExp.ParamList = paramList
                        objTimeExp.CreateUpdateTimeExpense(True, False)

                        If Type = "Time" Then
                            If pQType = "Basic" Then
                                objinv.slipAdjustmentBasic += Convert.ToDouble(amount)
                            Else
                                objinv.slipAdjustmentAdditional += Convert.ToDouble(amount)
                            End If
                            objinv.slipAdjustment += Convert.ToDouble(amount)
                        Else
                            objinv.expenseAdjustment += Convert.ToDouble(amount)
                        End If
                    End If

                Next

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reprices the chosen slips as salary × dpesMult × hours. It uses the user's dse_salary when
    ''' dpesType is "DSE" and dpe_salary otherwise. For example, a salary of 40, a multiplier of 2.5
    ''' and 3 hours give 300. Because of the inner join, slips whose user has no user_hr row are
    ''' left unchanged.
    ''' </summary>
    Public Shared Sub applyDseDpeRate(objInv As Invoice, qType As String)
        Try
            Dim sql As New SQLNative

            If objInv.dpesType = "DSE" Then
                strSQL = "Update T set T.invoiced_amount = U.dse_salary * " & objInv.dpesMult.ToString & " * hours From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            Else
                strSQL = "Update T set T.invoiced_amount = U.dpe_salary * " & objInv.dpesMult.ToString & " * hours From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            End If

            strSQL += "WHERE project_id = '{" & objInv.project_id.ToString & "}'  AND time_expense_id IN ("
            ' "Basic" picks the basic-service slips and "Time" the time slips. Any other qType
            ' falls through to the expense subquery.
            If qType = "Basic" Then
                strSQL += objInv.hourlyBasicSvcSQLQuery
            ElseIf qType = "Time" Then
                strSQL += objInv.timeSQLQuery
            Else
                strSQL += objInv.expenseSQLQuery
            End If
            strSQL += ")"

            sql.ExecuteSql(strSQL, False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class

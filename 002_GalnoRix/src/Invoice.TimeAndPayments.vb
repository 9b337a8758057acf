Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Linq
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Invoice

    ''' <summary>
    ''' Sums transaction items for the invoice's client and project that are not yet tied to an
    ''' invoice (invoice_id_on is null). It counts items whose transaction has
    ''' flag_payment_to_retainer = 1 or flag_payment_from_retainer equal to 3, stores the sum in
    ''' objinv.retainerTo and returns True.
    ''' </summary>
    Private Shared Function calculateRetainer_to(ByRef objinv As Invoice) As Object

        Dim strSQL As String = "SELECT SUM(TI.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id WHERE T.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND (T.flag_payment_to_retainer = 1 OR ISNULL(T.flag_payment_from_retainer,0) = 3) " & " AND TI.invoice_id_on IS NULL;"
        Dim iretainerTo As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        ' SUM over no matching rows returns NULL, so a non-numeric scalar is turned into 0 before
        ' CDbl.
        If Not IsNumeric(iretainerTo) Then iretainerTo = 0
        objinv.retainerTo = CDbl(iretainerTo)
        Return True

    End Function

    ''' <summary>
    ''' Totals payment items (flag_payment = 1) of the client and project that are not yet tied to
    ''' an invoice, and stores the total in objinv.payments.
    ''' </summary>
    Private Shared Function calculatePayments(ByRef objinv As Invoice) As Double

        Dim strSQL As String = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL"
        Dim ipayments As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        If Not IsNumeric(ipayments) Then ipayments = 0
        ' A positive sum is flipped, e.g. 250 becomes -250, and a zero or negative sum is kept, so
        ' payments is always stored as zero or less.
        If CDbl(ipayments) > 0 Then ipayments = CDbl(ipayments) * -1
        objinv.payments = CDbl(ipayments)
        Return True

    End Function

    ''' <summary>
    ''' Reads the interest terms, rate and compound flag for the project in Session("pid"), loads
    ''' the overdue unpaid invoices, and adds interest on each open balance from its invoice date to
    ''' objinv.invoice_date into objinv.interest. Returns True when overdue invoices exist and 0
    ''' otherwise. An exception while reading the settings returns 0 before any interest is set.
    ''' </summary>
    Private Shared Function calculatePastDueInterest(ByRef objinv As Invoice) As Double

        Dim unpaidInvoices As Boolean, iPrincipal As Double, iDailyInterestRate As Double
        Dim currentId As Integer = 0

        Try

            ' interest_terms is an id into value_lists_values, and its description is used as a
            ' day count: getUnpaidInvoices filters overdue invoices by it, and compounding below
            ' uses it as the period length.
            Dim ls_Terms As String = "SELECT description FROM value_lists_values WHERE vl_values_id = (SELECT TOP 1 interest_terms FROM project_bill WHERE project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "')"
            ls_Terms = gf_ExecuteQueryScalar(ls_Terms, HttpContext.Current.Session("cnGlobal"))
            ' A missing or non-numeric description gives 0 terms. Any invoice whose remit date
            ' lies before the invoice date then counts as overdue, and compounding falls back to
            ' 365 periods a year.
            If Not IsNumeric(ls_Terms) Then
                objinv.interestTerms = 0
            Else
                objinv.interestTerms = ls_Terms
            End If

            ls_Terms = "SELECT TOP 1 interest_rate FROM project_bill WHERE project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "'"
            ls_Terms = gf_ExecuteQueryScalar(ls_Terms, HttpContext.Current.Session("cnGlobal"))
            If Not IsNumeric(ls_Terms) Then
                objinv.interestRate = 0
            Else
                objinv.interestRate = ls_Terms
            End If

            ' compoundInterest is only assigned when the flag is numeric, so otherwise it keeps
            ' its earlier value.
            ls_Terms = "SELECT TOP 1 flag_compound_interest FROM project_bill WHERE project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "'"
            ls_Terms = gf_ExecuteQueryScalar(ls_Terms, HttpContext.Current.Session("cnGlobal"))
            If IsNumeric(ls_Terms) Then
                objinv.compoundInterest = ls_Terms
            End If

        Catch ex As Exception
            Return 0
        End Try

        ' This call must come after interestTerms is set above, because its query filters on that
        ' day count.
        unpaidInvoices = getUnpaidInvoices(objinv)

        Dim iPastDueInterest As Double = 0, iToAdd As Double = 0, iTotalPastDueInterest As Double = 0, iBalance As Double = 0, iToAddDollar As Double = 0
        Dim iPaid As Double, dtLastInvoice As Date

        ' The last invoice date is the start date used for any row whose invoice_date is not a
        ' valid date.
        dtLastInvoice = getLastInvoiceDate(objinv)
        If unpaidInvoices Then

            Dim dt As DataTable = objinv.dtUnpaidInvs
            For i = 0 To dt.Rows.Count - 1
                ' This is the open balance, amount minus paid, e.g. 1000 - 400 = 600.
                iPaid = CDbl(dt.Rows(i).Item("invoice_amount").ToString) - CDbl(dt.Rows(i).Item("invoice_paid").ToString)

                Dim ld_dateFrom As Date

                If IsDate(dt.Rows(i).Item("invoice_date")) Then ld_dateFrom = CDate(dt.Rows(i).Item("invoice_date")) Else ld_dateFrom = dtLastInvoice

                Dim datFrom As Date = ld_dateFrom
                ' The number of days from the start date to the new invoice's date is held in a
                ' Short, so it can be at most 32767.
                Dim li_nodays As Short = DateDiff(DateInterval.Day, datFrom, objinv.invoice_date)

                iTotalPastDueInterest += iToAdd
                If li_nodays > 0 Then
                    ' Simple interest is balance × annual rate / 365 × days. For example, 600 at
                    ' 12% for 30 days gives 600 × 0.12 / 365 × 30 ≈ 5.92.
                    iToAdd = iPaid * (objinv.interestRate / 100) / 365 * li_nodays

                    ' In compound mode the simple figure is dropped and interest compounds n = 365
                    ' / terms times a year: balance × (1 + rate/n)^(n × years) − balance. With
                    ' terms 30, n ≈ 12.17, so 600 at 12% over 365 days gives about 676.1 − 600 ≈
                    ' 76.1.
                    If objinv.compoundInterest <> Nothing AndAlso objinv.compoundInterest = True Then
                        iToAdd = 0
                        Dim l_years As Double = li_nodays / 365
                        Dim l_terms_denominator As Double = If(CDbl(objinv.interestTerms) <> 0, 365 / CDbl(objinv.interestTerms), 365)
                        Dim l_interest As Double = objinv.interestRate / 100
                        Dim l_total_compound As Double = iPaid * ((1 + (l_interest / l_terms_denominator)) ^ (l_terms_denominator * l_years))
                        l_total_compound -= iPaid
                        ' Compound amounts build up separately in iToAddDollar and are added to
                        ' the simple total only once, after the loop.
                        iToAddDollar += l_total_compound
                    End If

                    iPastDueInterest += iToAdd
                End If
            Next
            ' When neither the simple part nor the compound part is positive, the interest is set
            ' to 0, so the result can't come out negative.
            If iPastDueInterest > 0 Or iToAddDollar > 0 Then iPastDueInterest = iPastDueInterest + iToAddDollar Else iPastDueInterest = 0
            objinv.interest = iPastDueInterest
            Return True
        End If

        Return 0

    End Function


    ''' <summary>
    ''' Loads unpaid invoices (flag_fully_paid null or 0) for the client and project whose remit
    ''' date, or today when there is none, lies more than interestTerms days before
    ''' objinv.invoice_date. For example, with terms 30, a remit date 45 days before the invoice
    ''' date qualifies. Found rows go to objinv.dtUnpaidInvs and True is returned; otherwise the
    ''' table is set to Nothing and False is returned.
    ''' </summary>
    Private Shared Function getUnpaidInvoices(ByRef objinv As Invoice) As Boolean

        Dim tblInvoices As New SQLNative
        Dim dtInvs As New datatable
        Dim lSQL As String

        lSQL = "SELECT I.invoice_id, ISNULL(I.invoice_amount,0) AS invoice_amount, ISNULL(I.invoice_paid,0) AS invoice_paid, I.invoice_date FROM invoice I WHERE I.ol_client_id = " & objinv.ol_client_id & " AND I.project_id = '{" & objinv.project_id.ToString & "}' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) AND DATEDIFF(DAY, ISNULL(I.remit_date, GETDATE()), '" & objinv.invoice_date & "') > " & objinv.interestTerms
        dtInvs = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSQL)
        If Not dtInvs Is Nothing AndAlso dtInvs.Rows.Count > 0 Then
            objinv.dtUnpaidInvs = dtInvs
            Return True
        End If

        objinv.dtUnpaidInvs = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Adds the invoiced amounts of the slips listed in objinv.timeSQLQuery, which
    ''' getUnbilledTimeSlips builds, to timeTotal and recomputes timeTotal_withTax. Returns the same
    ''' Invoice object.
    ''' </summary>
    Private Shared Function getTotal_time(ByRef objInv As Invoice)

        Dim total As Decimal = 0D
        Dim totalExp As Decimal = 0D

        Dim dtSlips As New datatable
        Dim lSQL As String

        lSQL = "SELECT time_expense_id, invoiced_amount from time_expense where time_expense_id IN (" & objInv.timeSQLQuery & ")"
        dtSlips = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSQL)

        If Not dtSlips Is Nothing Then

            For i = 0 To dtSlips.Rows.Count - 1
                ' Slips with a null invoiced_amount add nothing to the sum.
                If Not IsDBNull(dtSlips.Rows(i).Item("invoiced_amount")) Then total += dtSlips.Rows(i).Item("invoiced_amount")
            Next
        End If

        ' Only a positive sum sets showTimeAdj to "2" and is added to timeTotal. additionalTotal
        ' is overwritten with the sum, not added to.
        If total > 0 Then
            objInv.showTimeAdj = "2"

            objInv.timeTotal += total
            objInv.additionalTotal = total
        End If

        ' timeTaxTotal is filled by applyTax_time. If it isn't numeric here it is reset to 0, so
        ' the with-tax sum still works.
        If Not IsNumeric(objInv.timeTaxTotal) Then objInv.timeTaxTotal = 0
        objInv.timeTotal_withTax = objInv.timeTotal + objInv.timeTaxTotal
        Return objInv

    End Function

    ''' <summary>
    ''' Writes an invoiced_amount back to each slip in the chosen id list. Type "Time" uses
    ''' hourlyBasicSvcSQLQuery when pQType is "Basic" and timeSQLQuery otherwise, and any other Type
    ''' uses expenseSQLQuery. Returns False only when the select gives no table.
    ''' </summary>
    Private Shared Function applyNoCharge(ByRef objinv As Invoice, ByVal Type As String, ByVal pQType As String, Optional ByVal isFixedFeeTime As Boolean = False) As Boolean

        Dim tblMisc As New SQLNative
        Dim dtSlips As New DataTable
        Dim strSQL As String

        strSQL = "SELECT time_expense_id, invoiced_amount, charge_status_id, total from time_expense where time_expense_id IN "
        If Type = "Time" Then
            If pQType = "Basic" Then
                strSQL = strSQL & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
            Else
                strSQL = strSQL & "(" & objinv.timeSQLQuery & ")"
            End If
        Else
            strSQL = strSQL & "(" & objinv.expenseSQLQuery & ")"
        End If

        dtSlips = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQL)
        If dtSlips Is Nothing Then
            Return False
        End If

        For i = 0 To dtSlips.Rows.Count - 1

            strSQL = "UPDATE time_expense SET invoiced_amount = "
            ' Slips with charge_status_id 0 get 0, and so does every slip when isFixedFeeTime is
            ' set.
            If dtSlips.Rows(i).Item("charge_status_id") = 0 Or isFixedFeeTime Then
                strSQL = strSQL & 0
            Else

                ' Otherwise a positive invoiced_amount is kept, failing that a positive total is
                ' copied in, and failing that 0 is written; e.g. invoiced 0 with total 150 gives
                ' 150. A non-numeric total always writes 0.
                If IsNumeric(dtSlips.Rows(i).Item("total") & "") Then

                    If IsNumeric(dtSlips.Rows(i).Item("invoiced_amount")) AndAlso dtSlips.Rows(i).Item("invoiced_amount") > 0 Then
                        strSQL = strSQL & CDbl(dtSlips.Rows(i).Item("invoiced_amount"))
                    ElseIf dtSlips.Rows(i).Item("total") > 0 Then
                        strSQL = strSQL & CDbl(dtSlips.Rows(i).Item("total"))
                    Else
                        strSQL = strSQL & 0
                    End If
                Else
                    strSQL = strSQL & 0
                End If

            End If
            strSQL = strSQL & " WHERE time_expense_id = '" & dtSlips.Rows(i).Item("time_expense_id").ToString & "'"
            ' Each slip gets its own UPDATE, and the result of each update is not checked.
            tblMisc.ExecuteSql(strSQL, False)
        Next
        Return True

    End Function

    ''' <summary>
    ''' Builds objinv.timeSQLQuery as a comma-separated list of quoted time_expense_ids, which the
    ''' other methods place inside IN (...). The slips are time slips (slip_type_id 1) whose charge
    ''' status is set and not -1, on job codes with no cap, ordered by slip date.
    ''' </summary>
    Public Shared Sub getUnbilledTimeSlips(ByVal pProjectID As String, objinv As Invoice, ByVal ol_client_id As Integer, ByVal pSlipsReqApproval As Boolean, Optional ByVal pAdditOnly As Boolean = True)
        Dim tblTime As New SQLNative
        Dim dtSlips As New DataTable
        Dim strSQL As String

        pProjectID = Replace(pProjectID, "'", "''")
        ' Hourly Rate, Multiple of DSE/DPE or pAdditOnly take complete, approved or no-charge
        ' slips and require a matching user and contact. Other methods take draft or approved
        ' slips and leave out phases flagged flag_hourly_fee.
        If objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE" Or pAdditOnly = True Then

            strSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C WHERE TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & pProjectID & "}' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " & " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1  AND U.contact_id = C.contact_id AND TE.user_id = U.user_id AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & ol_client_id & " AND j.project_id = '{" & pProjectID & "}' AND (j.flag_cap = 0 OR j.flag_cap IS NULL))"

        Else

            strSQL = "SELECT TE.time_expense_id FROM time_expense TE WHERE TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & pProjectID & "}' AND (TE.completion_image LIKE '%slip_draft%' OR TE.completion_image LIKE '%slip_approved%') " & " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1  AND TE.job_code_id IN (SELECT DISTINCT PJC.project_job_code_id " & " FROM project_job_code PJC WHERE PJC.project_id = '{" & pProjectID & "}' AND PJC.ol_client_id = " & ol_client_id & " AND (PJC.flag_cap = 0 OR PJC.flag_cap IS NULL)) AND TE.phase_id NOT IN (SELECT DISTINCT PP.project_phase_id FROM project_phase PP WHERE PP.project_id = '{" & pProjectID & "}' AND PP.ol_client_id = " & ol_client_id & " AND PP.flag_hourly_fee = 1) "

        End If

        If pSlipsReqApproval Then
            strSQL = strSQL & " AND TE.flag_approved = 1 "
        End If
        ' When both cut-off dates are given they form a date range; otherwise only the end date
        ' limits the slips.
        If objinv.cutOffStart <> "" And objinv.cutOffEnd <> "" Then
            strSQL = strSQL & " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "' AND TE.slip_date >= '" & Replace(objinv.cutOffStart, "'", "''") & "'"
        Else
            strSQL = strSQL & " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "'"
        End If

        strSQL = strSQL & " ORDER BY TE.slip_date ASC "
        dtSlips = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQL)
        ' The list is cleared first, so a run with no matching slips leaves an empty string rather
        ' than the previous list.
        objinv.timeSQLQuery = ""
        If Not dtSlips Is Nothing Then

            If dtSlips.Rows.Count > 0 Then

                For Each dr As DataRow In dtSlips.Rows
                    objinv.timeSQLQuery += "'"
                    objinv.timeSQLQuery += dr.Item(0).ToString
                    objinv.timeSQLQuery += "'"
                    objinv.timeSQLQuery += ", "
                Next
            End If
        End If

        ' Cuts from the last comma to the end, so "'a', 'b', " becomes "'a', 'b'". An empty list
        ' stays empty.
        If objinv.timeSQLQuery <> "" Then objinv.timeSQLQuery = objinv.timeSQLQuery.Remove(objinv.timeSQLQuery.LastIndexOf(","))
    End Sub

    ''' <summary>
    ''' Adds per-slip tax1 and tax2 from applyTax for the hourlyBasicSvcSQLQuery slips to
    ''' hourlyBasicSvcTax1 and hourlyBasicSvcTax2. It then sets hourlyBasicSvcTotal_withTax from
    ''' hourlyBasicSvcTotal, which calculateHourlyBasicSvcTotal accumulates. Both branches of the
    ''' adjustment check add the same taxes, and the adjustment only changes ladjustment.
    ''' </summary>
    Private Shared Function calculateHourlyBasicSvcTax(ByRef objinv As Invoice, ByVal ls_AdjustmentType As String, ByVal ls_AdjustmentBy As String, ByVal ld_AdjustmentValue As Double)

        Dim tblTime As New SQLNative
        Dim dtSlips As New DataSet
        Dim strSQL As String, tax1 As Double, tax2 As Double, ttax1 As Double = 0, ttax2 As Double = 0, ladjustment As Double = 0

        strSQL = "SELECT time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        dtSlips = tblTime.ExecuteSqlDataSet(strSQL)

        For i = 0 To dtSlips.Tables(0).Rows.Count - 1

            ' applyTax leaves its result in objinv.tax1 and tax2, which are read immediately
            ' after, so they reflect only this row.
            Call applyTax(dtSlips.Tables(0).Rows(i), objinv)

            tax1 = objinv.tax1
            tax2 = objinv.tax2

            If ls_AdjustmentType = 1 Then
                If ls_AdjustmentBy = 0 Then
                    'total + value * total
                    ladjustment += dtSlips.Tables(0).Rows(0).Item("invoiced_amount") * ld_AdjustmentValue
                Else
                    'total + value tax
                    ladjustment += ld_AdjustmentValue
                End If
                Dim ladjustedAmount As Double = dtSlips.Tables(0).Rows(0).Item("invoiced_amount") + ladjustment

                ttax1 += tax1
                ttax2 += tax2
            Else
                ttax1 += tax1
                ttax2 += tax2
            End If

        Next
        objinv.hourlyBasicSvcTax1 += ttax1
        objinv.hourlyBasicSvcTax2 += ttax2

        objinv.hourlyBasicSvcTotal_withTax = objinv.hourlyBasicSvcTotal + objinv.hourlyBasicSvcTax1 + objinv.hourlyBasicSvcTax2

        Return True
    End Function

    ''' <summary>
    ''' Sets objinv.tax1 and tax2 for one slip. The base is invoiced_amount for time slips
    ''' (slip_type_id 1) and invoiced_amount plus markup otherwise. Each tax is base × rate when the
    ''' rate is positive and 0 otherwise; e.g. 100 + 10 markup at tax1 0.05 gives 5.5.
    ''' </summary>
    Private Shared Function applyTax(ByVal pRow As DataRow, ByRef objinv As Invoice) As Boolean

        objinv.tax1 = 0
        objinv.tax2 = 0
        If pRow.Item("slip_type_id") = 1 Then
            iTotal = pRow.Item("invoiced_amount")
        Else
            iTotal = pRow.Item("invoiced_amount") + pRow.Item("markup")
        End If
        If pRow.Item("tax1") > 0 Then objinv.tax1 = iTotal * pRow.Item("tax1")
        If pRow.Item("tax2") > 0 Then objinv.tax2 = iTotal * pRow.Item("tax2")
        Return True
    End Function

    ''' <summary>
    ''' Taxes the Basic list or the regular time list. Only slips with a positive invoiced_amount
    ''' count, and each tax applies only when its flag is 1. timeTax1 and timeTax2 hold this call's
    ''' totals, but their sum is added to timeTaxTotal, so repeated calls accumulate there.
    ''' </summary>
    Private Shared Function applyTax_time(ByRef objinv As Invoice, ByVal pQType As String) As Boolean
        Dim tblTime As New SQLNative, dtTimeTax As New DataTable
        Dim strSQL As String
        Dim tax1 As Double
        Dim tax2 As Double
        Dim ttax1 As Double = 0
        Dim ttax2 As Double = 0

        strSQL = "SELECT time_expense_id, tax1, tax2, flag_tax1, flag_tax2, invoiced_amount from time_expense where time_expense_id IN "
        If pQType = "Basic" Then
            strSQL = strSQL & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
        Else
            strSQL = strSQL & "(" & objinv.timeSQLQuery & ")"
        End If

        dtTimeTax = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQL)
        If dtTimeTax Is Nothing Then
            Return True
        End If

        For i = 0 To dtTimeTax.Rows.Count - 1
            If IsNumeric(dtTimeTax.Rows(i).Item("invoiced_amount")) AndAlso dtTimeTax.Rows(i).Item("invoiced_amount") > 0 Then

                ' Null or non-numeric rates and flags are set to 0 in the in-memory row only, so
                ' the comparisons and products below don't fail. For example, invoiced 200 with
                ' tax1 0.07 and flag_tax1 1 gives 14.
                If Not IsNumeric(dtTimeTax.Rows(i).Item("tax1") & "") Then dtTimeTax.Rows(i).Item("tax1") = 0
                If Not IsNumeric(dtTimeTax.Rows(i).Item("tax2") & "") Then dtTimeTax.Rows(i).Item("tax2") = 0
                If Not IsNumeric(dtTimeTax.Rows(i).Item("flag_tax1") & "") Then dtTimeTax.Rows(i).Item("flag_tax1") = 0
                If Not IsNumeric(dtTimeTax.Rows(i).Item("flag_tax2") & "") Then dtTimeTax.Rows(i).Item("flag_tax2") = 0

                If dtTimeTax.Rows(i).Item("flag_tax1") = 1 Then
                    tax1 = dtTimeTax.Rows(i).Item("invoiced_amount") * dtTimeTax.Rows(i).Item("tax1")
                Else
                    tax1 = 0
                End If
                If dtTimeTax.Rows(i).Item("flag_tax2") = 1 Then
                    tax2 = dtTimeTax.Rows(i).Item("invoiced_amount") * dtTimeTax.Rows(i).Item("tax2")
                Else
                    tax2 = 0
                End If
                ttax1 += tax1
                ttax2 += tax2
            End If
        Next
        objinv.timeTax1 = ttax1
        objinv.timeTax2 = ttax2
        objinv.timeTaxTotal += objinv.timeTax1 + objinv.timeTax2
        Return True
    End Function

    ''' <summary>
    ''' Adds the invoiced amounts of the hourlyBasicSvcSQLQuery slips to hourlyBasicSvcTotal. A
    ''' positive sum also sets showTimeAdj to "1" and is added to timeTotal.
    ''' </summary>
    Private Shared Function calculateHourlyBasicSvcTotal(ByRef objinv As Invoice) As Boolean
        Dim tblTime As New SQLNative
        Dim dtSlip As New datatable
        Dim strSQL As String

        iTotal = 0
        strSQL = "SELECT time_expense_id, invoiced_amount from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        dtSlip = tblTime.ExecuteSqlDatatable(strSQL)

        For i = 0 To dtSlip.Rows.Count - 1
            iTotal = iTotal + dtSlip.Rows(i).Item("invoiced_amount")
        Next
        objinv.hourlyBasicSvcTotal += iTotal

        If iTotal > 0 Then
            objinv.showTimeAdj = "1"

            objinv.timeTotal += iTotal
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the account_balance of the project's latest invoice by invoice_date; the lookup uses
    ''' ol_client_id = 1. Returns 0 when the value is not numeric or the query throws.
    ''' </summary>
    Private Shared Function ff_CalculatePreviousBalance(ByVal pProjectID As String) As Double
        Try
            Dim tbl As New SQLNative
            Dim strValue As String

            strSQL = "SELECT i.account_balance FROM invoice i WHERE i.invoice_id = (SELECT TOP(1) ii.invoice_id FROM invoice ii WHERE ii.ol_client_id = 1 AND ii.project_id = '{" & Replace(pProjectID, "'", "''") & "}' ORDER BY ii.invoice_date DESC)"

            strValue = tbl.ExecuteScalar(strSQL)

            If Not IsNumeric(strValue) Then strValue = 0

            Return CDbl(strValue)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns project_bill.adjustment_amount for the client and project, or 0 when it is missing,
    ''' non-numeric or the query throws. When both cap_amount and no_cap_amount are positive, each
    ''' call also halves clc_total_adjustments, e.g. 300 becomes 150. The adjustment type, by and
    ''' value arguments are not read.
    ''' </summary>
    Private Shared Function ff_SetAdjustmentTotals(ByRef objinv As Invoice, ByVal pProjectID As String, ByVal pAdjustmentType As String, ByVal pAdjustmentBy As String, ByVal pAdjustmentValue As Double) As Double
        Try
            Dim tbl As New SQLNative
            Dim strValue As String

            strSQL = "SELECT adjustment_amount FROM project_bill pb WHERE pb.ol_client_id = " & objinv.ol_client_id & " AND pb.project_id = '{" & Replace(pProjectID, "'", "''") & "}' "

            strValue = tbl.ExecuteScalar(strSQL)

            If Not IsNumeric(strValue) Then strValue = 0

            If objinv.cap_amount > 0 AndAlso objinv.no_cap_amount > 0 Then
                objinv.clc_total_adjustments = objinv.clc_total_adjustments / 2
            End If

            Return CDbl(strValue)
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class

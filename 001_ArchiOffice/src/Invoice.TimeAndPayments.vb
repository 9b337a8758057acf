Imports System.Web
Imports Jayrock.Json
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Invoice


    ''' <summary>
    ''' Sums the payment items for this client and project that are not yet on an invoice, and
    ''' stores the total in objinv.payments as a value of zero or less.
    ''' </summary>
    Private Shared Function calculatePayments(ByRef objinv As Invoice) As Double
        'Amount is the deduction to be made from the client's bill; therefore
        'should have (-) value
        Dim strPayments As String
        strPayments = gf_ExecuteQueryScalar("SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' Any result that is not numeric, such as the one returned when no item matches, counts as
        ' 0.
        If Not (IsNumeric(strPayments)) Then
            strPayments = 0
        End If
        ' A positive total is flipped, so 400 becomes -400. A total that is already negative is
        ' kept as it is.
        If (strPayments > 0) Then
            strPayments = strPayments * -1
        End If
        objinv.payments = strPayments
        Return True
    End Function

    'CALCULATE PAST DUE INTEREST
    Private Shared Function calculatePastDueInterest(ByRef objinv As Invoice) As Double
        ' Loads the project's interest terms, rate and compound flag, then adds up the interest on
        ' each unpaid invoice that is older than the terms and stores the sum in objinv.interest.
        Dim ld_pastDueInterest As Double
        Dim ld_invoice_amount, ld_invoice_paid, ld_payments, ld_interest As Double
        Dim ldt_lastInvoice, ldt_invFrom, ldt_invoiceDate As Date
        Dim int_invTerms As Int16
        Dim ld_interestCompoundEXTRA As Double
        Dim ld_interestCompound As Double

        Try
            Dim ls_SQLQuery As String
            ' The project comes from Session("pid") here, while getUnpaidInvoices filters on
            ' objinv.project_id, so the two must name the same project.
            Dim ls_ProjectID As String = Replace(System.Web.HttpContext.Current.Session("pid").ToString, "'", "''")
            ls_SQLQuery = "SELECT description FROM value_lists_values WHERE vl_values_id = (SELECT TOP 1 interest_terms FROM project_bill WHERE project_id = '" & ls_ProjectID & "')"
            ' The terms are the description text of a value-list entry, so a description that is
            ' not a number gives 0 terms.
            ls_SQLQuery = gf_ExecuteQueryScalar(ls_SQLQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If Not IsNumeric(ls_SQLQuery) Then
                objinv.interestTerms = 0
            Else
                objinv.interestTerms = ls_SQLQuery
            End If

            ls_SQLQuery = "SELECT TOP 1 interest_rate FROM project_bill WHERE project_id = '" & ls_ProjectID & "'"
            ls_SQLQuery = gf_ExecuteQueryScalar(ls_SQLQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If Not IsNumeric(ls_SQLQuery) Then
                objinv.interestRate = 0
            Else
                objinv.interestRate = ls_SQLQuery
            End If

            ls_SQLQuery = "SELECT TOP 1 flag_compound_interest FROM project_bill WHERE project_id = '" & ls_ProjectID & "'"
            ls_SQLQuery = gf_ExecuteQueryScalar(ls_SQLQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The compound flag is set only when the value is numeric. Otherwise it keeps whatever
            ' the invoice already held.
            If IsNumeric(ls_SQLQuery) Then
                objinv.compoundInterest = ls_SQLQuery
            End If

        Catch ex As Exception
            ' If any of the three lookups throws, the function returns 0 without touching
            ' objinv.interest.
            calculatePastDueInterest = 0
            Exit Function
        End Try

        ' getUnpaidInvoices puts interestTerms into its query, so it has to run after the terms
        ' are loaded above.
        Dim lb_hasUnpaid As Boolean = getUnpaidInvoices(objinv) 'get all unpaid bills (sorted by date)
        ld_interest = 0

        ' The last invoice date stands in for unpaid rows that have no invoice_date of their own.
        ldt_lastInvoice = getLastInvoiceDate(objinv)
        If lb_hasUnpaid Then
            Dim dt As DataTable = objinv.dtUnpaidInvs
            For i As Integer = 0 To dt.Rows.Count - 1
                ld_invoice_amount = dt.Rows(i).Item("invoice_amount").ToString
                ld_invoice_paid = dt.Rows(i).Item("invoice_paid").ToString
                ' The outstanding amount is the billed amount minus what has been paid. For
                ' example, 1000 billed and 400 paid gives 600.
                ld_payments = ld_invoice_amount - ld_invoice_paid
                'IF AN OUTSTANDING INVOICE DOES HAVE AN INVOICE DATE
                If IsDate(dt.Rows(i).Item("invoice_date")) Then
                    ldt_invoiceDate = dt.Rows(i).Item("invoice_date")
                Else
                    ldt_invoiceDate = ldt_lastInvoice
                End If


                'ASSIGN TO TEMP OBJECTS BECAUSE ARITHMETIC OPERATIONS CANNOT BE DONE IN DATEDIFF OF VB.NET
                ldt_invFrom = ldt_invoiceDate
                ''# of days starting from the last issued invoice
                int_invTerms = DateDiff(DateInterval.Day, ldt_invFrom, objinv.invoice_date.Value)
                'at this point, ld_interest has only the value of the last
                'past due interest since this is the start of the loop
                ld_interestCompoundEXTRA = ld_interestCompoundEXTRA + ld_interest


                ' The day count runs from the unpaid invoice's date to the new invoice date. Only
                ' a positive count accrues interest, so an invoice dated on or after the new one
                ' adds nothing.
                If int_invTerms > 0 Then
                    ' Simple daily interest. For example, 600 outstanding at a rate of 12 for 30
                    ' days gives 600 × 0.12 / 365 × 30 ≈ 5.92.
                    ld_interest = ld_payments * (objinv.interestRate / 100) / 365 * int_invTerms
                    'If compoundInterest was set to true then compute for compound interest 
                    If Not objinv.compoundInterest = Nothing Then
                        ' With compounding on, ld_interest is reset to 0, so this invoice adds
                        ' nothing to the simple total. Its interest goes into ld_interestCompound
                        ' instead.
                        If CBool(objinv.compoundInterest) Then
                            'Interest_Calculation_Formula
                            '=Past_Due_Amount_Entered* power(1+(Interest_Rate/(365/Interest_Term)),(365/Interest_Term)*(Days_past_due/365))-Past_Due_Amount_Entered
                            ld_interest = 0
                            Dim TimeInYears As Double = int_invTerms / 365
                            Dim n As Double
                            ' There are 365 / terms compounding periods a year, so terms of 30
                            ' give about 12.17. Terms of 0 fall back to daily compounding (n =
                            ' 365).
                            If objinv.interestTerms <> 0 Then
                                n = 365 / objinv.interestTerms
                            Else
                                n = 365
                            End If
                            Dim r As Double = objinv.interestRate / 100
                            ' For example, 600 at 12% with terms of 30 for 30 days gives n × t =
                            ' (365/30) × (30/365) = 1. That yields 600 × (1 + 0.12/12.17) ≈
                            ' 605.92, so the interest is about 5.92.
                            Dim tempPostPrincipal As Double = ld_payments * (1 + (r / n)) ^ (n * TimeInYears)

                            tempPostPrincipal -= ld_payments

                            'ENDING PRINCIPAL MINUS PRINCIPAL
                            ld_interestCompound = ld_interestCompound + tempPostPrincipal
                        End If
                    End If


                    ld_pastDueInterest = ld_pastDueInterest + ld_interest   'loops through all unpaid bills.

                End If
            Next
            ' The two totals are added when either one is positive. The result becomes 0 only when
            ' neither is positive.
            If ld_pastDueInterest > 0 Or ld_interestCompound > 0 Then
                ld_pastDueInterest = ld_pastDueInterest + ld_interestCompound
            Else
                ld_pastDueInterest = 0
            End If

            ' When there are no unpaid invoices, this assignment is skipped and the function
            ' returns its default of 0.
            objinv.interest = ld_pastDueInterest
            calculatePastDueInterest = True
        End If
    End Function

    ''' <summary>
    ''' Loads the project's invoices that are not fully paid and whose remit date, or today when it
    ''' is NULL, falls more than interestTerms days before the new invoice date. For example, with
    ''' terms of 30 a remit date 40 days earlier is included. It returns True only when such rows
    ''' exist.
    ''' </summary>
    Private Shared Function getUnpaidInvoices(ByRef objinv As Invoice) As Boolean
        Dim strSQL As String
        Dim objSQL As New SQLNative
        Dim dt As New DataTable

        strSQL = "SELECT I.invoice_id, ISNULL(I.invoice_amount,0) AS invoice_amount, " &
        "ISNULL(I.invoice_paid,0) AS invoice_paid, I.invoice_date FROM invoice I WHERE " &
        "I.ol_client_id = " & objinv.ol_client_id & " AND I.project_id = '{" & objinv.project_id.ToString &
        "}' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) AND " &
        "DATEDIFF(DAY, ISNULL(I.remit_date, GETDATE()), '" & Replace(CStr(objinv.invoice_date), "'", "''") & "') > " &
        objinv.interestTerms
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                objinv.dtUnpaidInvs = dt
                Return True
            End If
        End If
        ' dtUnpaidInvs is cleared when there are no rows, so callers check the return value before
        ' reading the table.
        objinv.dtUnpaidInvs = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Adds the invoiced amounts of the slips listed in timeSQLQuery to timeTotal and
    ''' additionalTotal, then rounds the time totals and returns the same invoice object.
    ''' </summary>
    Private Shared Function getTotal_time(ByRef objInv As Invoice)
        Dim ldec_AdditionalTotal As Decimal = 0
        Dim strSQL As String
        Dim dt As New DataTable

        'COMPUTE FOR ADDITIONAL ADJUSTMENTS
        strSQL = "SELECT time_expense_id, invoiced_amount from time_expense " & _
        "where time_expense_id IN (" & objInv.timeSQLQuery & ")"

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        If Not dt Is Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ldec_AdditionalTotal += dt.Rows(i).Item("invoiced_amount")
            Next
        End If

        ' showTimeAdj "2" marks that additional time is present. calculateHourlyBasicSvcTotal
        ' writes "1" for basic time, so the last of the two to run decides the value.
        If ldec_AdditionalTotal > 0 Then
            objInv.showTimeAdj = "2"
            objInv.timeTotal += ldec_AdditionalTotal
            objInv.additionalTotal = ldec_AdditionalTotal
        End If

        'ADJUSTMENTS SUMMARY
        If Not IsNumeric(objInv.timeTaxTotal) Then
            objInv.timeTaxTotal = 0
        End If

        'rounding off the totals
        objInv.timeTotal = Decimal.Round(CDec(objInv.timeTotal), 2, MidpointRounding.AwayFromZero)
        ' Midpoints round away from zero, so 2.345 becomes 2.35 and not the banker's 2.34.
        objInv.timeTaxTotal = Decimal.Round(CDec(objInv.timeTaxTotal), 2, MidpointRounding.AwayFromZero)
        ' The total with tax is built from the two rounded figures, so it has at most two decimal
        ' places.
        objInv.timeTotal_withTax = objInv.timeTotal + objInv.timeTaxTotal
        Return objInv
    End Function

    ''' <summary>
    ''' Rewrites invoiced_amount on each selected slip. A no-charge status, or fixed-fee time, sets
    ''' it to 0. Otherwise an existing positive invoiced_amount is kept, or a positive total is
    ''' used, or else 0. For example, invoiced 0 with total 150 becomes 150.
    ''' </summary>
    Private Shared Function applyNoCharge(ByRef objinv As Invoice, Type As String, pQType As String, Optional isFixedFeeTime As Boolean = False) As Boolean
        Dim strSQL As String
        Dim objSQL As New SQLNative
        Dim dt As New DataTable

        'FOR TIME CHARGES
        strSQL = "SELECT time_expense_id, invoiced_amount, charge_status_id, total from time_expense " & _
        "where time_expense_id IN "
        ' Time with "Basic" uses the basic-service id list, any other time uses timeSQLQuery, and
        ' any Type other than "Time" uses the expense list.
        If Type = "Time" Then

            If pQType = "Basic" Then
                strSQL = strSQL & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
            Else
                strSQL = strSQL & "(" & objinv.timeSQLQuery & ")"
            End If
        Else
            strSQL = strSQL & "(" & objinv.expenseSQLQuery & ")"
        End If

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        If dt Is Nothing Then
            ' When the query gives no table, nothing is updated and False is returned.
            Return False
        End If

        For i As Integer = 0 To dt.Rows.Count - 1
            strSQL = "UPDATE time_expense SET invoiced_amount = "
            If dt.Rows(i).Item("charge_status_id") = 0 Or isFixedFeeTime = True Then ' indicates NO CHARGE
                strSQL = strSQL & "0"
            Else
                If IsNumeric(dt.Rows(i).Item("total") & "") = True Then
                    If IsNumeric(dt.Rows(i).Item("invoiced_amount")) = True AndAlso dt.Rows(i).Item("invoiced_amount") > 0 Then
                        strSQL = strSQL & CDbl(dt.Rows(i).Item("invoiced_amount"))
                    ElseIf dt.Rows(i).Item("total") > 0 Then
                        strSQL = strSQL & CDbl(dt.Rows(i).Item("total"))
                    Else
                        strSQL = strSQL & "0"
                    End If
                Else
                    strSQL = strSQL & "0"
                End If

            End If
            strSQL = strSQL & " " & "WHERE time_expense_id = '" & dt.Rows(i).Item("time_expense_id").ToString & "'"
            ' Each slip is updated by its own UPDATE statement, one row after another.
            objSQL.ExecuteSql(strSQL, False)
        Next
        Return True

    End Function


    ''' <summary>
    ''' Fills objinv.timeSQLQuery with the quoted ids of the project's billable time slips, sorted
    ''' by slip date. Other methods feed this list into their IN (...) filters.
    ''' </summary>
    Public Shared Sub getUnbilledTimeSlips(pProjectID As String, objinv As Invoice, ol_client_id As Integer, pSlipsReqApproval As Boolean, Optional pAdditOnly As Boolean = True)
        Dim strSQL As String
        Dim objSQL As New SQLNative
        Dim dt As New DataTable
        Dim ls_ProjectID As String = Replace(pProjectID, "'", "''")

        'TIME SQL QUERY (sql query of time slips for billing guaranteed)
        If objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE" Or pAdditOnly = True Then

            strSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C WHERE " & _
            "TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & ls_ProjectID & _
            "}' AND (TE.completion_image LIKE '%slip_complete%' " & _
            "OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " & _
            " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " & _
            " AND U.contact_id = C.contact_id AND TE.user_id = U.user_id AND TE.job_code_id IN (" & _
            "SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & ol_client_id & _
            " AND j.project_id = '{" & ls_ProjectID & "}' AND (j.flag_cap = 0 OR j.flag_cap IS NULL))"
        Else '***Generate SQL query based on scope
            strSQL = "SELECT TE.time_expense_id FROM time_expense TE WHERE " &
            "TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & ls_ProjectID &
            "}' AND (TE.completion_image LIKE '%slip_draft%' " &
            "OR TE.completion_image LIKE '%slip_approved%') " &
            " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " &
            " AND TE.job_code_id IN (SELECT DISTINCT PJC.project_job_code_id " &
            " FROM project_job_code PJC WHERE PJC.project_id = '{" & ls_ProjectID &
            "}' AND PJC.ol_client_id = " & ol_client_id &
            " AND (PJC.flag_cap = 0 OR PJC.flag_cap IS NULL)) AND TE.phase_id NOT IN " &
            "(SELECT DISTINCT PP.project_phase_id FROM project_phase PP WHERE PP.project_id = '{" & ls_ProjectID &
            "}' AND PP.ol_client_id = " & ol_client_id &
            " AND PP.flag_hourly_fee = 1) "

        End If


        'If the approval functionality status of time slips is on (true)
        If pSlipsReqApproval Then
            ' Extra conditions are appended to the WHERE clause here, so they must come before the
            ' ORDER BY added below.
            strSQL += " AND TE.flag_approved = 1 "
        End If

        'STILL TIME SQL QUERY
        'CUTOFF PERIOD
        If objinv.cutOffStart <> "" And objinv.cutOffEnd <> "" Then
            ' When both bounds are set, the range is inclusive at each end. Otherwise only the end
            ' date limits the slips.
            strSQL = strSQL & " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "' AND TE.slip_date >= '" & Replace(objinv.cutOffStart, "'", "''") & "'"
        Else
            strSQL = strSQL & " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "'"
        End If

        strSQL = strSQL & " ORDER BY TE.slip_date ASC "

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        ' The list is reset first, so a run that finds no slips leaves an empty string and not the
        ' ids from a previous run.
        objinv.timeSQLQuery = ""
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                For Each drow As DataRow In dt.Rows
                    objinv.timeSQLQuery += "'"
                    objinv.timeSQLQuery += drow.Item(0).ToString
                    objinv.timeSQLQuery += "'"
                    objinv.timeSQLQuery += ", "
                Next
            End If
        End If

        ' Cuts the string at its last comma, which drops the trailing ", ". For example, "'a',
        ' 'b', " becomes "'a', 'b'".
        If objinv.timeSQLQuery <> "" Then objinv.timeSQLQuery = objinv.timeSQLQuery.Remove(objinv.timeSQLQuery.LastIndexOf(","))

    End Sub

    ''' <summary>
    ''' Works out tax1 and tax2 for each basic-service slip through applyTax and adds the sums to
    ''' the invoice's basic-service tax fields. Both branches add the same per-row taxes.
    ''' </summary>
    Private Shared Function calculateHourlyBasicSvcTax(ByRef objinv As Invoice, ls_AdjustmentType As String, ls_AdjustmentBy As String, ld_AdjustmentValue As Double)
        Dim objSQL As New SQLNative
        Dim strSQLQuery As String
        Dim ldset_qry As New DataSet
        Dim ld_tax1, ld_tax2, ld_addTax1, ld_addTax2, ld_adjustment, ld_slipAddit As Double
        Dim k As Integer
        strSQLQuery = "SELECT time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, " &
                    "isnull(tax2,0) as tax2, isnull(markup,0) as markup, isnull(flag_tax1,0) as flag_tax1, isnull(flag_tax2,0) as flag_tax2 " &
                    "from time_expense where time_expense_id IN " & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
        ldset_qry = objSQL.ExecuteSqlDataSet(strSQLQuery)
        For k = 0 To ldset_qry.Tables(0).Rows.Count - 1
            ' applyTax writes each row's taxes into objinv.tax1 and tax2, so they are copied out
            ' at once, before the next row overwrites them.
            applyTax(ldset_qry.Tables(0).Rows(k), objinv)
            ld_tax1 = objinv.tax1
            ld_tax2 = objinv.tax2
            '-- ADJUSTMENTS
            If ls_AdjustmentType = 1 Then
                If ls_AdjustmentBy = 0 Then
                    ld_slipAddit += ldset_qry.Tables(0).Rows(0).Item("invoiced_amount") * ld_AdjustmentValue
                Else
                    ld_slipAddit += ld_AdjustmentValue
                End If
                ld_adjustment = ldset_qry.Tables(0).Rows(0).Item("invoiced_amount") + ld_slipAddit

                ld_addTax1 += ld_tax1
                ld_addTax2 += ld_tax2
            Else
                ld_addTax1 += ld_tax1
                ld_addTax2 += ld_tax2
            End If
        Next

        ' These fields are added to, not reset, so running this twice without clearing them counts
        ' the taxes twice.
        objinv.hourlyBasicSvcTax1 += ld_addTax1
        objinv.hourlyBasicSvcTax2 += ld_addTax2

        ' The total with tax includes the base amount only if calculateHourlyBasicSvcTotal has
        ' already filled hourlyBasicSvcTotal.
        objinv.hourlyBasicSvcTotal_withTax = objinv.hourlyBasicSvcTotal + objinv.hourlyBasicSvcTax1 + objinv.hourlyBasicSvcTax2

        Return True
    End Function

    ''' <summary>
    ''' Works out one row's taxes into objinv.tax1 and tax2. Time slips (type 1) are taxed on
    ''' invoiced_amount, and other slip types on invoiced_amount plus markup. For example, 200 at a
    ''' tax1 of 0.05 gives 10.
    ''' </summary>
    Private Shared Function applyTax(pRow As DataRow, ByRef objinv As Invoice) As Boolean

        ' Both are reset first, so a row with neither tax flag leaves them at 0.
        objinv.tax1 = 0
        objinv.tax2 = 0
        If pRow.Item("slip_type_id") = 1 Then
            iTotal = pRow.Item("invoiced_amount")
        Else
            iTotal = pRow.Item("invoiced_amount") + pRow.Item("markup")
        End If

        'CALCULATE TAX1 AND TAX2
        If pRow.Item("flag_tax1") > 0 Then
            objinv.tax1 = iTotal * pRow.Item("tax1")
        End If
        If pRow.Item("flag_tax2") > 0 Then
            objinv.tax2 = iTotal * pRow.Item("tax2")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Taxes only the slips with a positive invoiced_amount. Missing tax fields count as 0, and a
    ''' flag has to equal exactly 1, whereas applyTax accepts any positive flag. For example, 100
    ''' with tax1 0.07 gives 7.
    ''' </summary>
    Private Shared Function applyTax_time(ByRef objinv As Invoice, pQType As String) As Boolean
        Dim strSQL As String
        Dim objSQL As New SQLNative
        Dim dt As New DataTable
        Dim ld_tax1, ld_tax2, ld_total_tax1, ld_total_tax2 As Double

        'FOR TIME CHARGES
        strSQL = "SELECT time_expense_id, tax1, tax2, flag_tax1, flag_tax2, invoiced_amount from time_expense " & _
        "where time_expense_id IN "
        If pQType = "Basic" Then
            strSQL = strSQL & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
        Else
            strSQL = strSQL & "(" & objinv.timeSQLQuery & ")"
        End If
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        ' With no table, True is returned and the tax fields are left unchanged.
        If dt Is Nothing Then
            Return True
        End If
        For i As Integer = 0 To dt.Rows.Count - 1
            If IsNumeric(dt.Rows(i).Item("invoiced_amount")) = True AndAlso dt.Rows(i).Item("invoiced_amount") > 0 Then
                If IsNumeric(dt.Rows(i).Item("tax1") & "") = False Then dt.Rows(i).Item("tax1") = 0
                If IsNumeric(dt.Rows(i).Item("tax2") & "") = False Then dt.Rows(i).Item("tax2") = 0
                If IsNumeric(dt.Rows(i).Item("flag_tax1") & "") = False Then dt.Rows(i).Item("flag_tax1") = 0
                If IsNumeric(dt.Rows(i).Item("flag_tax2") & "") = False Then dt.Rows(i).Item("flag_tax2") = 0
                'CALCULATE TAX1 AND TAX2
                If dt.Rows(i).Item("flag_tax1") = 1 Then
                    ld_tax1 = dt.Rows(i).Item("invoiced_amount") * dt.Rows(i).Item("tax1")
                Else
                    ld_tax1 = 0
                End If
                If dt.Rows(i).Item("flag_tax2") = 1 Then
                    ld_tax2 = dt.Rows(i).Item("invoiced_amount") * dt.Rows(i).Item("tax2")
                Else
                    ld_tax2 = 0
                End If
                ld_total_tax1 += ld_tax1
                ld_total_tax2 += ld_tax2
            End If
        Next
        objinv.timeTax1 = ld_total_tax1
        objinv.timeTax2 = ld_total_tax2
        ' timeTax1 and timeTax2 keep only this call's figures, but timeTaxTotal adds to them. A
        ' Basic call followed by an additional call therefore totals both in timeTaxTotal.
        objinv.timeTaxTotal += objinv.timeTax1 + objinv.timeTax2
        Return True
    End Function

    ''' <summary>
    ''' Sums the invoiced amounts of the basic-service slips. The sum is added to
    ''' hourlyBasicSvcTotal and, when positive, to timeTotal as well.
    ''' </summary>
    Private Shared Function calculateHourlyBasicSvcTotal(ByRef objinv As Invoice) As Boolean
        Dim strSQL As String
        Dim objSQL As New SQLNative
        Dim dt As New DataTable
        iTotal = 0
        'COMPUTE FOR TOTAL OF "TIME"
        strSQL = "SELECT time_expense_id, invoiced_amount from time_expense " & _
        "where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"

        ' This query runs through SQLNative's own connection, not the session connection the other
        ' methods use.
        dt = objSQL.ExecuteSqlDatatable(strSQL)
        For i As Integer = 0 To dt.Rows.Count - 1
            iTotal += dt.Rows(i).Item("invoiced_amount")
        Next
        objinv.hourlyBasicSvcTotal += iTotal

        If iTotal > 0 Then
            objinv.showTimeAdj = "1"
            objinv.timeTotal += iTotal
        End If
        Return True

    End Function


    ''' <summary>
    ''' Returns the account_balance of the project's latest invoice by invoice_date. A value that is
    ''' not numeric, or any error, gives 0.
    ''' </summary>
    Private Shared Function ff_CalculatePreviousBalance(pProjectID As String) As Double
        Try
            Dim objSQL As New SQLNative
            Dim strTemp As String
            strSQL = "SELECT i.account_balance FROM invoice i WHERE i.invoice_id = " & "(SELECT TOP(1) ii.invoice_id FROM invoice ii WHERE ii.ol_client_id = 1 AND ii.project_id = '{" & Replace(pProjectID, "'", "''") & "}' ORDER BY ii.invoice_date DESC)"
            strTemp = objSQL.ExecuteScalar(strSQL)
            If Not IsNumeric(strTemp) Then strTemp = 0
            Return strTemp
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the project's adjustment_amount from project_bill, with 0 for a value that is not
    ''' numeric or on error. When both cap amounts are positive, it also halves
    ''' clc_total_adjustments.
    ''' </summary>
    Private Shared Function ff_SetAdjustmentTotals(ByRef objinv As Invoice, pProjectID As String, pAdjustmentType As String, pAdjustmentBy As String, pAdjustmentValue As Double) As Double
        Dim strTotal As String
        Try
            Dim objSQL As New SQLNative
            strSQL = "SELECT adjustment_amount FROM project_bill pb WHERE pb.ol_client_id = " & objinv.ol_client_id & " AND pb.project_id = '{" & Replace(pProjectID, "'", "''") & "}' "
            strTotal = objSQL.ExecuteScalar(strSQL)
            If Not IsNumeric(strTotal) Then strTotal = 0

            If objinv.cap_amount > 0 AndAlso objinv.no_cap_amount > 0 Then
                objinv.clc_total_adjustments = objinv.clc_total_adjustments / 2
            End If
            Return strTotal
        Catch ex As Exception
            Return 0
        End Try

    End Function

End Class

' Builds the figures for a new invoice from the database, using SQL text assembled by string
' concatenation and run through SQLNative. fp_SetBillDefaults loads the project's billing row into
' the shared dtBillDefaults table. getFixedFees reads that row for the tax method and rates, so
' fp_SetBillDefaults must run first. The three slip-selecting functions each overwrite the same
' ds_HourlyBasicSvc and hourlyBasicSvcSQLQuery on the Invoice, and setDraftStatus_time_expense
' with "Basic" then uses that id list to mark those slips as draft. completeNewInvoiceRecord turns
' totals already held on the Invoice into stored columns, saves the invoice and flags the project;
' each function except fp_SetBillDefaults reports failure by returning False instead of throwing.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Security
Imports System.Security.Permissions
Imports Jayrock.Json
Imports System.Data.SqlClient
Imports System.Data
Imports System.Collections.Generic
Imports System.Web.UI.WebControls.Expressions
Imports System.Linq
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Text.Encoding
Imports System.Xml.Linq
Imports System.Globalization

Partial Public Class Invoice

    ''' <summary>
    ''' Replaces the shared dtBillDefaults table with the project_bill rows for this client and
    ''' project. Only Rows(0) is read later. There is no Try block here, so a non-integer client id
    ''' (from IntegerText) or a query error reaches the caller.
    ''' </summary>
    Public Shared Sub fp_SetBillDefaults(ByVal ls_ProjectID As String, ByVal ol_client_id As String)
        Dim lsSQL As String
        Dim nativeSQL As New SQLNative
        lsSQL = "SELECT pb.invoice_method, pb.flag_cap, pb.hourly_cap_amount, pb.payment_terms, pb.invoice_summarize_by, pb.flag_compound_interest, "
        lsSQL += "pb.interest_terms, pb.interest_rate, pb.tax_rate1, pb.tax_rate2, pb.tax_method, pb.tax_rate_exp, pb.tax_rate_time, pb.flag_invoice_time, "
        lsSQL += "pb.invoice_time_method, pb.flag_invoice_time_showhrs, pb.flag_invoice_time_showrate, pb.flag_invoice_exp, pb.invoice_exp_method, "
        lsSQL += "pb.flag_invoice_exp_qtyrate, pb.invoice_report, pb.invoice_title, pb.invoice_message, pb.flag_invoice_msg_top, pb.adjustment_description, "
        lsSQL += "pb.adjustment_type, pb.adjustment_apply_to, pb.adjustment_amount, pb.adjustment_by, pb.flag_show_fee_calc, pb.show_optional_report, "
        lsSQL += "pb.flag_show_retainer, pb.flag_include_statement, pb.flag_invoice_msg_top FROM project_bill pb "
        ' The project id is compared as a braced GUID literal, so the caller passes the bare GUID
        ' text. QuoteText doubles any single quotes in it.
        lsSQL += "WHERE pb.ol_client_id = " & IntegerText(ol_client_id) & " AND pb.project_id = '{" & QuoteText(ls_ProjectID) & "}'"
        dtBillDefaults = nativeSQL.ExecuteSqlDataSet(lsSQL).Tables(0)
    End Sub

    ''' <summary>
    ''' Loads the fixed-fee phases shown on the invoice into ds_fixedFees and totals them on objInv.
    ''' It also adds tax per the project's tax method. Returns True on success, or False on any
    ''' exception. objInv is filled in place, and fixedFeeSQLQuery keeps the exact phase query that
    ''' was run.
    ''' </summary>
    Public Shared Function getFixedFees(ByRef objInv As Invoice, ByVal ls_ProjectID As String, ByVal ol_client_id As String) As Boolean
        Dim dr As SqlDataReader = Nothing
        Try
            Dim nativeSQL As New SQLNative
            Dim lsSQL As String

            ' Totals start at "0" so that a failure before the Compute calls leaves zeros rather
            ' than values from an earlier call.
            objInv.fixedFeeTotal = CStr(0)
            objInv.fixedFeeTotalBudget = CStr(0)
            objInv.fixedFeeTotalPrevious = CStr(0)
            objInv.fixedFeeTotalBill = CStr(0)
            objInv.fixedFeeTotalRemain = CStr(0)

            objInv.fixedFeeTotalBudgetPer = CStr(0)
            objInv.fixedFeeTotalPreviousPer = CStr(0)
            objInv.fixedFeeTotalBillPer = CStr(0)

            ' PreviousInvoicedPercent is the invoiced-to-budget ratio, guarded to 0 when the
            ' budget is not positive. For example, 2500 invoiced of a 10000 budget gives 0.25.
            lsSQL = "SELECT PP.project_phase_id,PP.clc_display_phasename as phase_name,PP.clc_budget_percent as clc_budget_percent, "
            lsSQL += " COALESCE(PP.clc_budget_fees_fixed,0) AS clc_budget_fees_fixed,CASE WHEN clc_budget_fees_fixed > 0 "
            lsSQL += " THEN PP.clc_invoiced_fees_fixed / PP.clc_budget_fees_fixed  ELSE 0   END  AS PreviousInvoicedPercent,"

            lsSQL += " COALESCE(PP.clc_invoiced_fees_fixed,0) AS PreviousInvoiced,PP.clc_invoice_bill_percent,"
            lsSQL += " COALESCE(PP.invoice_bill_fees,0) as clc_invoice_bill_fees,"
            lsSQL += " COALESCE(PP.clc_invoiced_fees_remaining,0) AS Remaining,"
            lsSQL += "  PP.project_id, PP.parent_id FROM project_phase PP  WHERE " & vbTab
            lsSQL += "  PP.ol_client_id = " & IntegerText(ol_client_id)
            lsSQL += "  AND  PP.project_id ='{" & QuoteText(ls_ProjectID) & "}'"
            lsSQL += "  AND (PP.flag_hourly_fee = 0 OR PP.flag_hourly_fee IS NULL) "

            ' These queries DO NOT include the HOURLY phases. This may need to change
            lsSQL += "  AND ((PP.flag_show_on_invoice = 1 AND (PP.parent_id IS NULL))"
            ' A child phase is included only when it is shown on the invoice and its parent is
            ' marked node_expanded_for_billing in the same project and client. Hourly-fee phases
            ' never appear in this set.
            lsSQL += "  OR (PP.flag_show_on_invoice = 1 AND PP.parent_id IS NOT NULL AND PP.parent_id IN "
            lsSQL += " (SELECT PP2.project_phase_id FROM project_phase PP2 "
            lsSQL += " WHERE PP2.node_expanded_for_billing = 1 and PP2.project_id = '{" & QuoteText(ls_ProjectID) & "}'"
            lsSQL += " AND PP2.ol_client_id = " & IntegerText(ol_client_id) & "))) ORDER BY PP.sort_order ASC "

            objInv.ds_fixedFees = nativeSQL.ExecuteSqlDataSet(lsSQL)

            objInv.fixedFeeSQLQuery = lsSQL

            ' Only rows with no parent_id are summed, so shown child phases are listed but not
            ' added on top of their parent. fixedFeeTotal and fixedFeeTotalBill are computed from
            ' the same column and so hold the same value.
            objInv.fixedFeeTotal = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL")
            objInv.fixedFeeTotalBudget = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_budget_fees_fixed)", "parent_id IS NULL")
            objInv.fixedFeeTotalPrevious = objInv.ds_fixedFees.Tables(0).Compute("SUM(PreviousInvoiced)", "parent_id IS NULL")
            objInv.fixedFeeTotalBill = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL")
            objInv.fixedFeeTotalRemain = objInv.ds_fixedFees.Tables(0).Compute("SUM(Remaining)", "parent_id IS NULL")

            ' The percentage sums cover every phase of the project, hourly and hidden ones
            ' included, unlike the row set above. An aggregate with no GROUP BY returns one row.
            lsSQL = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
            lsSQL += "As PrevInvdAmt FROM project_phase WHERE ol_client_id = " & IntegerText(ol_client_id) & " AND project_id = '{" & QuoteText(ls_ProjectID) & "}'"
            dr = nativeSQL.ExecuteSqlReader(lsSQL)
            If dr.HasRows Then
                dr.Read()
                objInv.fixedFeeTotalBudgetPer = dr.Item("BudPer")
                objInv.fixedFeeTotalPreviousPer = dr.Item("PrevInvdAmt")
                objInv.fixedFeeTotalBillPer = dr.Item("InvBillPer")
            End If

            ' Requires fp_SetBillDefaults to have filled dtBillDefaults for this project. If the
            ' table has no row, Rows(0) throws and the function returns False.
            objInv.projectTaxModel = dtBillDefaults.Rows(0).Item("tax_method")

            ' The rates are multiplied directly onto the fee total. With a total of 1000,
            ' tax_rate1 of 0.05 and tax_rate2 of 0.02, "flat_rate" gives 50 and 0, "two_rates"
            ' gives 50 and 20, and any other method gives 0 and 0.
            If objInv.projectTaxModel = "flat_rate" Then
                objInv.fixedFeeTax1 = objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item("tax_rate1")
                objInv.fixedFeeTax2 = CStr(0)
            ElseIf objInv.projectTaxModel = "two_rates" Then
                objInv.fixedFeeTax1 = objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item("tax_rate1")
                objInv.fixedFeeTax2 = objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item("tax_rate2")
            Else
                objInv.fixedFeeTax1 = CStr(0)
                objInv.fixedFeeTax2 = CStr(0)

            End If
            ' Continuing that example, "two_rates" gives a fixedFeeTotal_withTax of 1070.
            objInv.fixedFeeTotal_withTax = CStr(CDbl(objInv.fixedFeeTotal) + CDbl(objInv.fixedFeeTax1) + CDbl(objInv.fixedFeeTax2))
            dr.Close()
            getFixedFees = True
        Catch ex As Exception
            ' The reader is closed only if the second query got far enough to open it.
            If dr IsNot Nothing Then dr.Close()
            getFixedFees = False
        End Try
    End Function

    ''' <summary>
    ''' Marks time or expense slips as draft, shows the draft images and ties them to this invoice's
    ''' id and number. The slips are chosen by splicing an id list built earlier into an IN clause.
    ''' Returns False on any exception.
    ''' </summary>
    Public Shared Function setDraftStatus_time_expense(ByRef objInv As Invoice, ByVal Type As String, ByVal pQType As String) As Boolean
        Try
            Dim lsSQL As String
            lsSQL = "UPDATE time_expense SET completion_image= '../AO_Images/slip_draft.png', "
            lsSQL += "clc_completion_image = '../AO_Images/slip_draft_sm.png', invoice_id='" & QuoteText(objInv.invoice_id.ToString) _
                & "', clc_invoice_number = '" & QuoteText(objInv.invoice_number.ToString)
            lsSQL += "' WHERE time_expense.time_expense_id IN "
            ' Type "Time" with pQType "Basic" uses the list from whichever slip-selecting function
            ' below ran last. Other time calls use timeSQLQuery, and any other Type uses
            ' expenseSQLQuery.
            If Type = "Time" Then
                If pQType = "Basic" Then
                    lsSQL += "(" & objInv.hourlyBasicSvcSQLQuery & ")"
                Else
                    lsSQL += "(" & objInv.timeSQLQuery & ")"
                End If

            Else
                lsSQL += "(" & objInv.expenseSQLQuery & ")"
            End If
            Dim nativeSQL As New SQLNative
            nativeSQL.ExecuteSql(lsSQL, False)
            setDraftStatus_time_expense = True
        Catch ex As Exception
            setDraftStatus_time_expense = False
        End Try
    End Function


    ''' <summary>
    ''' Collects the ids of capped-job-code time slips on phases not flagged hourly. It stores them
    ''' in ds_HourlyBasicSvc and as a quoted, comma-separated list in hourlyBasicSvcSQLQuery.
    ''' Returns False on any exception.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal lb_SlipRequireApproval As Boolean, _
                              ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean
        '1 - time, 2 - expense
        Try
            Dim lsSQL As String
            ' A slip qualifies when its completion image names complete, approved or no-charge and
            ' its charge status is set and not -1. It must also be a time slip (slip_type_id 1)
            ' whose user joins to a contact, on a job code with flag_cap = 1.
            lsSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C, project_phase PP, project_job_code PJC WHERE TE.job_code_id = PJC.project_job_code_id AND PJC.flag_cap = 1 AND PP.project_phase_id = TE.phase_id AND TE.ol_client_id = " & IntegerText(ol_client_id) & " AND TE.project_id = '" & QuoteText(ls_ProjectID) & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " & _
                    " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " & _
                    " AND PP.flag_hourly_fee <> 1"
            If lb_SlipRequireApproval = True Then
                lsSQL += " AND TE.flag_approved = 1 "
            End If
            ' The start bound is applied only when both cut-off strings convert to dates.
            ' Otherwise only the inclusive end bound is used.
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                lsSQL += " AND TE.slip_date >= '" & QuoteText(ls_cutOffStart) & "' AND TE.slip_date <= '" & QuoteText(ls_cutOffEnd) & "'"
            Else
                lsSQL += " AND TE.slip_date <= '" & QuoteText(ls_cutOffEnd) & "'"
            End If
            lsSQL += " ORDER BY TE.phase_id asc, TE.job_code_id asc "

            Dim nativeSQL As New SQLNative
            objInv.ds_HourlyBasicSvc = nativeSQL.ExecuteSqlDataSet(lsSQL)

            ' The list is cleared first so that a call with no matching rows leaves an empty
            ' string rather than ids from an earlier call.
            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing Then
                    If .Tables(0).Rows.Count > 0 Then
                        ' Each id is wrapped in single quotes, ready for the IN clause in
                        ' setDraftStatus_time_expense.
                        For Each nRow As DataRow In .Tables(0).Rows
                            objInv.hourlyBasicSvcSQLQuery += "'"
                            objInv.hourlyBasicSvcSQLQuery += nRow(0).ToString
                            objInv.hourlyBasicSvcSQLQuery += "'"
                            objInv.hourlyBasicSvcSQLQuery += ", "
                        Next
                    End If
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                ' Cuts from the last comma onward. For ids A and B, "'A', 'B', " becomes "'A',
                ' 'B'".
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If
            getHourlyBasicSrvcs = True
        Catch ex As Exception
            getHourlyBasicSrvcs = False
        End Try
    End Function


    ''' <summary>
    ''' Same output as getHourlyBasicSrvcs, but without the phase join. Capped-job-code slips on any
    ''' phase qualify, hourly-flagged phases included, and rows are ordered by job code only.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs_hourly(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal lb_SlipRequireApproval As Boolean, _
                                  ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean
        '1 - time, 2 - expense
        Try
            Dim lsSQL As String
            ' The job code subquery takes the client id from objInv.ol_client_id, while the outer
            ' filter uses the ol_client_id parameter.
            lsSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C WHERE TE.ol_client_id = " & IntegerText(ol_client_id) & " AND TE.project_id = '" & QuoteText(ls_ProjectID) & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%' ) " & _
                "AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " & _
                " AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & objInv.ol_client_id & " AND j.project_id = '" & QuoteText(ls_ProjectID) & "' AND j.flag_cap = 1) "
            If lb_SlipRequireApproval = True Then
                lsSQL += " AND TE.flag_approved = 1 "
            End If
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                lsSQL += " AND TE.slip_date >= '" & QuoteText(ls_cutOffStart) & "' AND TE.slip_date <= '" & QuoteText(ls_cutOffEnd) & "' "
            Else
                lsSQL = lsSQL & " AND TE.slip_date <= '" & QuoteText(ls_cutOffEnd) & "'"
            End If
            lsSQL = lsSQL & " ORDER BY TE.job_code_id asc "

            Dim nativeSQL As New SQLNative
            objInv.ds_HourlyBasicSvc = nativeSQL.ExecuteSqlDataSet(lsSQL)

            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing Then
                    If .Tables(0).Rows.Count > 0 Then
                        For Each nRow As DataRow In .Tables(0).Rows
                            objInv.hourlyBasicSvcSQLQuery += "'"
                            objInv.hourlyBasicSvcSQLQuery += nRow(0).ToString
                            objInv.hourlyBasicSvcSQLQuery += "'"
                            objInv.hourlyBasicSvcSQLQuery += ", "
                        Next
                    End If
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If
            getHourlyBasicSrvcs_hourly = True
        Catch ex As Exception
            getHourlyBasicSrvcs_hourly = False
        End Try
    End Function

    ''' <summary>
    ''' Same output as getHourlyBasicSrvcs, but limited to capped-job-code slips on phases whose
    ''' flag_hourly_fee is 1, ordered by job code.
    ''' </summary>
    Public Shared Function getBasicSer_FixFee_HourlyPhases(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal lb_SlipRequireApproval As Boolean, _
                                  ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean
        '1 - time, 2 - expense
        Try
            Dim lsSQL As String
            ' The job code must satisfy both the flag_cap subquery and the phase's hourly flag.
            lsSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C, project_phase PP WHERE PP.project_phase_id = TE.phase_id AND TE.ol_client_id = " & IntegerText(ol_client_id) & " AND TE.project_id = '" & QuoteText(ls_ProjectID) & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%')" & _
                    " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " & _
               " AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & objInv.ol_client_id & " AND j.project_id = '" & QuoteText(ls_ProjectID) & "' AND j.flag_cap = 1)" & _
                    " AND PP.flag_hourly_fee =1"
            If lb_SlipRequireApproval = True Then
                lsSQL += " AND TE.flag_approved = 1 "
            End If
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                lsSQL += " AND TE.slip_date >= '" & QuoteText(ls_cutOffStart) & "' AND TE.slip_date <= '" & QuoteText(ls_cutOffEnd) & "' "
            Else
                lsSQL += " AND TE.slip_date <= '" & QuoteText(ls_cutOffEnd) & "'"
            End If
            lsSQL += " ORDER BY TE.job_code_id asc "

            Dim nativeSQL As New SQLNative
            objInv.ds_HourlyBasicSvc = nativeSQL.ExecuteSqlDataSet(lsSQL)

            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing Then
                    If .Tables(0).Rows.Count > 0 Then
                        For Each nRow As DataRow In .Tables(0).Rows
                            objInv.hourlyBasicSvcSQLQuery += "'"
                            objInv.hourlyBasicSvcSQLQuery += nRow(0).ToString
                            objInv.hourlyBasicSvcSQLQuery += "'"
                            objInv.hourlyBasicSvcSQLQuery += ", "
                        Next
                    End If
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If
            getBasicSer_FixFee_HourlyPhases = True
        Catch ex As Exception
            getBasicSer_FixFee_HourlyPhases = False
        End Try
    End Function

    ''' <summary>
    ''' Fills the stored invoice columns on objInv from totals computed earlier, saves it and flags
    ''' the project as having a draft invoice. Returns False if the invoice id already exists or if
    ''' any step throws.
    ''' </summary>
    Public Shared Function completeNewInvoiceRecord(ByVal ls_ProjectID As String, ByRef objInv As Invoice, ByVal ls_UserID As Guid) As Boolean
        Try

            Dim nativeSQL As New SQLNative
            Dim lsSQL As String
            lsSQL = "SELECT i.invoice_id FROM invoice i WHERE i.ol_client_id = " & objInv.ol_client_id _
            & " AND i.invoice_id = '" & QuoteText(objInv.invoice_id.ToString) & "' ORDER BY i.invoice_id "
            ' Concatenating with "" turns a Nothing scalar into an empty string. Any non-empty
            ' result means the id is already taken, and the function stops without saving.
            If Not nativeSQL.ExecuteScalar(lsSQL) & "" = String.Empty Then
                completeNewInvoiceRecord = False
                Exit Function
            End If
            Dim tmpNum As Double
            lsSQL = "SELECT contact_id, principle_id FROM PROJECT WHERE project_id='{" & QuoteText(ls_ProjectID) & "}'"
            Dim myDataReader2 As SqlDataReader = nativeSQL.ExecuteSqlReader(lsSQL)
            ' principle_id is copied only when non-blank, so a null in the project row leaves any
            ' value already on objInv.
            If myDataReader2.HasRows Then
                myDataReader2.Read()
                objInv.contact_id = myDataReader2.Item("contact_id")
                If Not myDataReader2.Item("principle_id").ToString = "" Then
                    objInv.principle_id = myDataReader2.Item("principle_id")
                End If
            End If
            myDataReader2.Close()
            objInv.create_date = DateTime.Now
            ' Throws if the session has no parseable "gs_user_id", which makes the function return
            ' False before anything is saved.
            objInv.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
            objInv.cutoff_date = gf_GetMeDate(objInv.cutOffEnd)

            '4/26/2013: The invoice is not final, so set that flag to 1 meaning - draft is present
            objInv.flag_draft = 1

            objInv.cap_amount = objInv.hourlyBasicSvcTotal + objInv.fixedFeeTotal - objInv.slipAdjustmentBasic  'hourlyBasicSvcTotal = slip cap amount
            objInv.account_balance = objInv.projectBalance
            objInv.credit_payment = objInv.credits + objInv.creditsForInvoice
            objInv.expense_amount = objInv.expenseTotal - objInv.expense_markup_amount
            objInv.interest = objInv.interest
            objInv.invoice_amount = objInv.total
            ' tmpNum is the balance carried in. Payments reduce it, so payments are held as
            ' negative amounts: a previous balance of 100 with payments of -300 gives -200, which
            ' is a credit.
            tmpNum = objInv.previousBalance + objInv.payments - objInv.refunds
            If tmpNum <= 0 Then
                ' With tmpNum -200, no credits or retainer and a total of 500, 500 > 200. "show"
                ' gives paid 200 and remaining 300, while "hide" gives paid 0 and remaining 500.
                If objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice > (tmpNum * -1) Then
                    If objInv.showRetainer = "show" Then
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice + tmpNum) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice + tmpNum
                    Else
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
                    End If

                Else
                    ' With tmpNum -200 and a total of 150, the carried credit covers the whole
                    ' invoice, so it is recorded as fully paid.
                    objInv.invoice_paid = objInv.total
                    objInv.invoice_remaining = CType(0, Double)
                    objInv.flag_fully_paid = 1
                End If
            Else
                ' With an amount still owed, only credits and retainer drawn for this invoice
                ' count as paid. Credits of -50 on a total of 500 give paid 50 and remaining 450.
                objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
            End If
            ' invoice_remaining is nullable and is rounded to cents away from zero, so 0.125
            ' becomes 0.13.
            If Not objInv.invoice_remaining Is Nothing Then objInv.invoice_remaining = Math.Round(objInv.invoice_remaining.Value, 2, MidpointRounding.AwayFromZero)
            ' Both Nothing and an empty message store an empty string.
            objInv.invoice_system_message = If(objInv.invoice_message = Nothing, "", objInv.invoice_message)
            objInv.modified_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
            objInv.modify_date = DateTime.Now
            objInv.no_cap_amount = objInv.additionalTotal - objInv.slipAdjustmentAdditional
            ' Sign is flipped so the stored amount is positive. Under "hide", retainer draws are
            ' taken out of payments: payments -300, retainerFromForInvoice -50 and retainerFrom
            ' -20 give 230, against 300 under "show".
            If objInv.showRetainer = "hide" Then
                objInv.payment_received = (objInv.payments - objInv.retainerFromForInvoice - objInv.retainerFrom) * -1
            Else
                objInv.payment_received = (objInv.payments) * -1
            End If
            objInv.previous_balance = objInv.previousBalance
            objInv.refund_amount = objInv.refunds
            objInv.remit_date = objInv.dueDate
            objInv.retainer_balance = objInv.retainerBalance
            ' Both retainer draws are combined and flipped to a positive amount.
            objInv.retainer_payment_from = (objInv.retainerFromForInvoice + objInv.retainerFrom) * -1
            objInv.retainer_payment_to = objInv.retainerTo
            objInv.retainer_refund = objInv.retainerRefund
            objInv.tax_amount1 = objInv.tax1Total
            objInv.tax_amount2 = objInv.tax2Total
            objInv.time_amount = objInv.timeTotal
            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                ' When additionalTotal and hourlyBasicSvcTotal are both positive, gf_CreateInvoice
                ' has halved timeAdjustment, so doubling it here counts the adjustment once, as the
                ' invoice total does. A time adjustment of 10 is held as 5 and gives 10 here.
                objInv.clc_total_adjustment = objInv.totalAdjustment + (objInv.timeAdjustment * 2) + objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                objInv.clc_total_adjustment = objInv.totalAdjustment + objInv.timeAdjustment + objInv.expenseAdjustment + objInv.slipAdjustment
            End If

            'Set default invoice override values (necessary for populating the actual fields with the new validation constraints on the database)
            objInv.expense_tax_percent = 0.0
            objInv.service_tax_percent = 0.0
            objInv.adjust_credit_payments = 0.0
            objInv.adjust_payments_received = 0.0
            objInv.adjust_previous_balance = 0.0
            objInv.adjust_refund_amount = 0.0
            objInv.adjust_total_charges = objInv.clc_total_adjustment

            ' The project flag and invoice options are written only after gf_Save returns. An
            ' exception from it skips both and returns False.
            objInv.gf_Save()

            ' Set the draft status on the project
            lsSQL = "UPDATE project SET clc_flag_draft_invoice_exists = 1 WHERE project_id='" & QuoteText(objInv.project_id.ToString) & "'"
            nativeSQL.ExecuteSql(lsSQL, False)

            ' 3/22/2013: Fill the InvoiceInAdvance and InvoiceWithPayment for the current invoice
            fp_FillInvoiceOptions(objInv.project_id.ToString, objInv.invoice_id.ToString, objInv.cutOffStart, objInv.cutOffEnd)
            completeNewInvoiceRecord = True
        Catch ex As Exception
            completeNewInvoiceRecord = False
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal: O'Neil becomes
    ''' O''Neil. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function QuoteText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Parses with the invariant culture, allowing surrounding spaces and a leading sign, and
    ''' returns the canonical digits: " 42" gives "42" and "-7" gives "-7". Any other text throws
    ''' FormatException, or OverflowException beyond the Long range.
    ''' </summary>
    Private Shared Function IntegerText(ByVal value As String) As String
        Return Long.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

End Class

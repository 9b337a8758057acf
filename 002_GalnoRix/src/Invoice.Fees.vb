Imports System.Data.SqlClient
Imports Jayrock.Json
Imports System.Web.HttpContext
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class Invoice


    ''' <summary>
    ''' Loads the billing settings of one project for one client. The project id is written inside
    ''' braces, so it must be bare GUID text without braces.
    ''' </summary>
    Public Shared Sub fp_SetBillDefaults(ls_ProjectID As String, _
                                         ol_client_id As String)
        Dim sqlSelect As String = ""
        Dim sqlClient As New SQLNative

        sqlSelect = "SELECT pb.invoice_method, pb.flag_cap, pb.hourly_cap_amount, pb.payment_terms, " & _
            "pb.invoice_summarize_by, pb.flag_compound_interest, "
        sqlSelect += "pb.interest_terms, pb.interest_rate, pb.tax_rate1, pb.tax_rate2, pb.tax_method, " & _
            "pb.tax_rate_exp, pb.tax_rate_time, pb.flag_invoice_time, "
        sqlSelect += "pb.invoice_time_method, pb.flag_invoice_time_showhrs, pb.flag_invoice_time_showrate, " & _
            "pb.flag_invoice_exp, pb.invoice_exp_method, "
        sqlSelect += "pb.flag_invoice_exp_qtyrate, pb.invoice_report, pb.invoice_title, pb.invoice_message, " & _
            "pb.flag_invoice_msg_top, pb.adjustment_description, "
        sqlSelect += "pb.adjustment_type, pb.adjustment_apply_to, pb.adjustment_amount, pb.adjustment_by, " & _
            "pb.flag_show_fee_calc, pb.show_optional_report, "
        sqlSelect += "pb.flag_show_retainer, pb.flag_include_statement, pb.flag_invoice_msg_top FROM project_bill pb "
        ' ToSqlInteger throws on a client id that is not an integer, and nothing in this sub
        ' catches the error.
        sqlSelect += "WHERE pb.ol_client_id = " & ToSqlInteger(ol_client_id) & " AND pb.project_id = '{" & QuoteSqlText(ls_ProjectID) & "}'"
        ' Replaces any table loaded earlier. If no row matches, the table is empty and the later
        ' Rows(0) read in getFixedFees throws, so that function returns False.
        dtBillDefaults = sqlClient.ExecuteSqlDataSet(sqlSelect).Tables(0)
    End Sub

    ''' <summary>
    ''' Fills objInv with the fixed-fee phases and their totals, percentages and taxes. Returns
    ''' False on any exception, which can leave some fields set and others still at zero.
    ''' </summary>
    Public Shared Function getFixedFees(ByRef objInv As Invoice, _
                                        ls_ProjectID As String, _
                                        ol_client_id As String) As Boolean
        Dim sqlSELECT As String = ""
        Dim dr As SqlDataReader

        Try
            Dim sqlClient As New SQLNative
            ' Zeroing first means a failed run leaves zeros rather than the totals of an earlier
            ' project.
            objInv.fixedFeeTotal = 0
            objInv.fixedFeeTotalBudget = 0
            objInv.fixedFeeTotalPrevious = 0
            objInv.fixedFeeTotalBill = 0
            objInv.fixedFeeTotalRemain = 0
            objInv.fixedFeeTotalBudgetPer = 0
            objInv.fixedFeeTotalPreviousPer = 0
            objInv.fixedFeeTotalBillPer = 0

            sqlSELECT = "SELECT PP.project_phase_id,PP.clc_display_phasename as phase_name,"
            sqlSELECT += "PP.clc_budget_percent as clc_budget_percent, "
            sqlSELECT += " COALESCE(PP.clc_budget_fees_fixed,0) AS clc_budget_fees_fixed,"
            ' The CASE avoids division by zero: a phase whose fixed budget is zero or NULL reports
            ' 0 as its previous invoiced percent.
            sqlSELECT += "CASE WHEN clc_budget_fees_fixed > 0 "
            sqlSELECT += " THEN PP.clc_invoiced_fees_fixed / PP.clc_budget_fees_fixed " & _
                " ELSE 0   END  AS PreviousInvoicedPercent,"
            sqlSELECT += " COALESCE(PP.clc_invoiced_fees_fixed,0) AS PreviousInvoiced,PP.clc_invoice_bill_percent,"
            sqlSELECT += " COALESCE(PP.invoice_bill_fees,0) as clc_invoice_bill_fees,"
            sqlSELECT += " COALESCE(PP.clc_invoiced_fees_remaining,0) AS Remaining,"
            sqlSELECT += "  PP.project_id, PP.parent_id FROM project_phase PP " & _
                " WHERE " & vbTab
            sqlSELECT += "  PP.ol_client_id = " & ToSqlInteger(ol_client_id)
            sqlSELECT += "  AND  PP.project_id ='{" & QuoteSqlText(ls_ProjectID) & "}'"
            ' Only phases without the hourly-fee flag are kept; NULL counts as not hourly here.
            sqlSELECT += "  AND (PP.flag_hourly_fee = 0 OR PP.flag_hourly_fee IS NULL) "
            ' Keeps visible top-level phases, plus visible child phases whose parent is marked
            ' expanded for billing in the same project and client.
            sqlSELECT += "  AND ((PP.flag_show_on_invoice = 1 AND (PP.parent_id IS NULL))"
            sqlSELECT += "  OR (PP.flag_show_on_invoice = 1 AND PP.parent_id IS NOT NULL AND " & _
                "PP.parent_id IN "
            sqlSELECT += " (SELECT PP2.project_phase_id FROM project_phase PP2 "
            sqlSELECT += " WHERE PP2.node_expanded_for_billing = 1 and PP2.project_id = '{" & QuoteSqlText(ls_ProjectID) & "}'"
            sqlSELECT += " AND PP2.ol_client_id = " & ToSqlInteger(ol_client_id) & "))) ORDER BY PP.sort_order ASC "
            objInv.ds_fixedFees = sqlClient.ExecuteSqlDataSet(sqlSELECT)
            objInv.fixedFeeSQLQuery = sqlSELECT

            ' Get Value for Fixed 'Total This Bill'
            objInv.fixedFeeTotal = CStr(objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL"))
            ' Each sum is filtered to parent_id IS NULL, so child rows returned for expanded
            ' parents appear in the data set but are left out of the totals. If no top-level row
            ' exists, SUM yields DBNull, CStr throws, and the function returns False.
            objInv.fixedFeeTotalBudget = CStr(objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_budget_fees_fixed)", "parent_id IS NULL"))
            objInv.fixedFeeTotalPrevious = CStr(objInv.ds_fixedFees.Tables(0).Compute("SUM(PreviousInvoiced)", "parent_id IS NULL"))
            objInv.fixedFeeTotalBill = CStr(objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL"))
            objInv.fixedFeeTotalRemain = CStr(objInv.ds_fixedFees.Tables(0).Compute("SUM(Remaining)", "parent_id IS NULL"))

            ' These percentage sums cover every phase of the project, without the hourly and
            ' visibility filters of the first query. For example, two phases with budget_percent
            ' 40 and 60 give BudPer 100.
            sqlSELECT = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL" & _
                "(invoice_bill_percent, 0)) As InvBillPer, SUM" & _
                "(ISNULL(clc_invoiced_percent,0)) "
            sqlSELECT += "As PrevInvdAmt FROM project_phase WHERE ol_client_id = " & _
                ToSqlInteger(ol_client_id) & " AND project_id = '{" & QuoteSqlText(ls_ProjectID) & "}'"
            dr = sqlClient.ExecuteSqlReader(sqlSELECT)

            ' An aggregate without GROUP BY returns one row even when there are no phases; in that
            ' case the values are DBNull and CStr throws into the Catch.
            If dr.HasRows Then
                dr.Read()
                objInv.fixedFeeTotalBudgetPer = CStr(dr.Item("BudPer"))
                objInv.fixedFeeTotalPreviousPer = CStr(dr.Item("PrevInvdAmt"))
                objInv.fixedFeeTotalBillPer = CStr(dr.Item("InvBillPer"))
            End If

            ' Needs the row loaded by fp_SetBillDefaults.
            objInv.projectTaxModel = CStr(dtBillDefaults.Rows(0).Item(
                                              "tax_method"))
            ' flat_rate applies tax_rate1 only, two_rates applies both rates to the same base, and
            ' any other method gives zero tax. For example, a total of 1000 with tax_rate1 0.05
            ' gives fixedFeeTax1 50.
            If (objInv.projectTaxModel = "flat_rate") Then
                objInv.fixedFeeTax1 = CStr(
                        objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item(
                            "tax_rate1"))
                objInv.fixedFeeTax2 = CStr(0)
            ElseIf (objInv.projectTaxModel = "two_rates") Then
                objInv.fixedFeeTax1 = CStr(
                        objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item(
                            "tax_rate1"))
                objInv.fixedFeeTax2 = CStr(
                        objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item(
                            "tax_rate2"))
            Else
                objInv.fixedFeeTax1 = CStr(0)
                objInv.fixedFeeTax2 = CStr(0)
            End If
            objInv.fixedFeeTotal_withTax = objInv.fixedFeeTotal + _
                objInv.fixedFeeTax1 + objInv.fixedFeeTax2

            dr.Close()
            Return True
        Catch ex As Exception
            ' dr is Nothing when the failure happens before the reader is opened, hence the check.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks time_expense rows as draft slips of this invoice and stamps them with the invoice id
    ''' and number. Type "Time" with pQType "Basic" uses hourlyBasicSvcSQLQuery; "Time" with any
    ''' other pQType uses timeSQLQuery; any other Type uses expenseSQLQuery.
    ''' </summary>
    Public Shared Function setDraftStatus_time_expense(ByRef objInv As Invoice, _
                                                       Type As String, _
                                                       pQType As String) As Boolean

        Dim sqlUpdate As String = ""

        Try
            sqlUpdate = "UPDATE time_expense SET completion_image= '../AO_Images/slip_draft.png', "
            sqlUpdate += "clc_completion_image = '../AO_Images/slip_draft_sm.png', invoice_id='" & objInv.invoice_id.ToString() & _
                "', clc_invoice_number = '" & QuoteSqlText(objInv.invoice_number.ToString())
            ' The stored text is placed inside IN (...), so it must be a subquery or a quoted id
            ' list. An empty list gives "IN ()", which the server rejects, so the method returns
            ' False.
            sqlUpdate += "' WHERE time_expense.time_expense_id IN "
            If (Type = "Time") Then
                If (pQType = "Basic") Then
                    sqlUpdate += "(" & objInv.hourlyBasicSvcSQLQuery & ")"
                Else
                    sqlUpdate += "(" & objInv.timeSQLQuery & ")"
                End If
            Else
                sqlUpdate += "(" & objInv.expenseSQLQuery & ")"
            End If
            Dim sqlClient As New SQLNative
            sqlClient.ExecuteSql(sqlUpdate, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selects completed, approved or no-charge time slips (slip_type_id 1) with a valid charge
    ''' status, on capped job codes, in phases not flagged hourly. The joins to user and contact
    ''' keep only slips whose user has a contact row.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs(ls_ProjectID As String, _
                                               ol_client_id As String, _
                                               lb_SlipRequireApproval As Boolean, _
                                               ls_cutOffStart As String, _
                                               ls_cutOffEnd As String, _
                                               ByRef objInv As Invoice) As Boolean
        Dim sqlSELECT As String = ""
        Dim sqlClient As SQLNative

        Dim row As DataRow
        Try
            ' PP.flag_hourly_fee <> 1 also drops phases where the flag is NULL, because comparing
            ' NULL yields no match.
            sqlSELECT = "SELECT TE.time_expense_id FROM time_expense TE, " & _
                "[user_table] U, contact C, project_phase PP, project_job_code PJC WHERE TE.job_code_id = " & _
                "PJC.project_job_code_id " & _
                "AND PJC.flag_cap = 1 AND PP.project_phase_id = TE.phase_id AND " & _
                "TE.ol_client_id = " & _
                ToSqlInteger(ol_client_id) & " AND TE.project_id = '" & QuoteSqlText(ls_ProjectID) & _
                "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " & _
                " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) " & _
                "AND TE.slip_type_id = 1 " & _
                "AND U.contact_id = C.contact_id AND " & _
                "TE.user_id = U.user_id  AND PP.flag_hourly_fee <> 1"
            If lb_SlipRequireApproval Then
                sqlSELECT &= " AND TE.flag_approved = 1 "
            End If
            ' The date range applies only when both cutoffs parse as dates; otherwise only the
            ' upper bound is added. For example, an empty start with a valid end keeps every slip
            ' up to the end date. And evaluates both calls, unlike AndAlso.
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                sqlSELECT = sqlSELECT & " AND TE.slip_date >= '" & QuoteSqlText(ls_cutOffStart) & "' AND TE.slip_date <= '" & QuoteSqlText(ls_cutOffEnd) & "'"
            Else
                sqlSELECT = sqlSELECT & " AND TE.slip_date <= '" & QuoteSqlText(ls_cutOffEnd) & "'"
            End If
            sqlSELECT += " ORDER BY TE.phase_id asc, TE.job_code_id asc "

            sqlClient = New SQLNative

            objInv.ds_HourlyBasicSvc = sqlClient.ExecuteSqlDataSet(sqlSELECT)

            ' Reset first so that a list from an earlier call is never carried over.
            objInv.hourlyBasicSvcSQLQuery = ""
            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    ' Builds a quoted id list for an IN clause: ids A and B give "'A', 'B', ", and
                    ' the Remove below cuts at the last comma to leave "'A', 'B'". No rows leaves
                    ' the string empty.
                    For Each row In .Tables(0).Rows
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= row(0).ToString()
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "
                    Next
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = _
                    objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same slip filters as getHourlyBasicSrvcs, but with no phase join, so slips count whatever
    ''' their phase's hourly flag. Capped job codes come from a subquery limited to this project,
    ''' and rows are ordered by job code only.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs_hourly(ls_ProjectID As String, _
                                               ol_client_id As String, _
                                               lb_SlipRequireApproval As Boolean, _
                                               ls_cutOffStart As String, _
                                               ls_cutOffEnd As String, _
                                               ByRef objInv As Invoice) As Boolean
        Dim sqlSELECT As String = ""
        Dim sqlClient As SQLNative

        Dim row As DataRow
        Try
            ' The subquery takes its client id from objInv.ol_client_id, not from the ol_client_id
            ' parameter.
            sqlSELECT = "SELECT TE.time_expense_id FROM time_expense TE, " & _
                "[user_table] U, contact C WHERE TE.ol_client_id = " & _
                ToSqlInteger(ol_client_id) & " AND TE.project_id = '" & QuoteSqlText(ls_ProjectID) & _
                "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%' )" & _
                " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) " & _
                "AND TE.slip_type_id = 1 " & _
                "AND U.contact_id = C.contact_id AND " & _
                "TE.user_id = U.user_id  AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & objInv.ol_client_id & " AND j.project_id = '" & QuoteSqlText(ls_ProjectID) & "' AND j.flag_cap = 1) "
            If lb_SlipRequireApproval Then
                sqlSELECT &= " AND TE.flag_approved = 1 "
            End If
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                sqlSELECT = sqlSELECT & " AND TE.slip_date >= '" & QuoteSqlText(ls_cutOffStart) & "' AND TE.slip_date <= '" & QuoteSqlText(ls_cutOffEnd) & "' "
            Else
                sqlSELECT = sqlSELECT & " AND TE.slip_date <= '" & QuoteSqlText(ls_cutOffEnd) & "'"
            End If
            sqlSELECT += " ORDER BY TE.job_code_id asc "

            sqlClient = New SQLNative

            objInv.ds_HourlyBasicSvc = sqlClient.ExecuteSqlDataSet(sqlSELECT)

            objInv.hourlyBasicSvcSQLQuery = ""
            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    For Each row In .Tables(0).Rows
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= row(0).ToString()
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "
                    Next
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = _
                    objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same filters as getHourlyBasicSrvcs_hourly, but joined to the phase and limited to phases
    ''' with flag_hourly_fee = 1.
    ''' </summary>
    Public Shared Function getBasicSer_FixFee_HourlyPhases(ls_ProjectID As String, _
                                               ol_client_id As String, _
                                               lb_SlipRequireApproval As Boolean, _
                                               ls_cutOffStart As String, _
                                               ls_cutOffEnd As String, _
                                               ByRef objInv As Invoice) As Boolean
        Dim sqlSELECT As String = ""
        Dim sqlClient As SQLNative

        Dim row As DataRow
        Try
            sqlSELECT = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C, project_phase PP WHERE PP.project_phase_id = TE.phase_id AND TE.ol_client_id = " & _
                ToSqlInteger(ol_client_id) & " AND TE.project_id = '" & QuoteSqlText(ls_ProjectID) & _
                "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) " & _
                "AND TE.slip_type_id = 1 " & _
                "AND U.contact_id = C.contact_id AND " & _
                "TE.user_id = U.user_id  AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & _
                objInv.ol_client_id & " AND j.project_id = '" & QuoteSqlText(ls_ProjectID) & "' AND j.flag_cap = 1) " & _
                "AND PP.flag_hourly_fee =1"
            If lb_SlipRequireApproval Then
                sqlSELECT &= " AND TE.flag_approved = 1 "
            End If
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                sqlSELECT = sqlSELECT & " AND TE.slip_date >= '" & QuoteSqlText(ls_cutOffStart) & "' AND TE.slip_date <= '" & QuoteSqlText(ls_cutOffEnd) & "' "
            Else
                sqlSELECT = sqlSELECT & " AND TE.slip_date <= '" & QuoteSqlText(ls_cutOffEnd) & "'"
            End If
            sqlSELECT += " ORDER BY TE.job_code_id asc "

            sqlClient = New SQLNative
            ' Overwrites the same ds_HourlyBasicSvc and id list that the other two methods fill.
            objInv.ds_HourlyBasicSvc = sqlClient.ExecuteSqlDataSet(sqlSELECT)

            objInv.hourlyBasicSvcSQLQuery = ""
            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    For Each row In .Tables(0).Rows
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= row(0).ToString()
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "
                    Next
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = _
                    objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves objInv as a new draft invoice. Returns False without changes if the invoice id already
    ''' exists, and False on any exception. After saving, it flags the project as having a draft and
    ''' then calls fp_FillInvoiceOptions.
    ''' </summary>
    Public Shared Function completeNewInvoiceRecord(ls_ProjectID As String, _
                                                    ByRef objInv As Invoice, _
                                                    ls_UserID As Guid) As Boolean
        Dim sqlSelect As String = ""
        Dim dr As SqlDataReader

        Try
            Dim sqlClient As New SQLNative
            sqlSelect = "SELECT i.invoice_id FROM invoice i WHERE i.ol_client_id = " & _
                objInv.ol_client_id & _
                " AND i.invoice_id = '" & objInv.invoice_id.ToString() & _
                "' ORDER BY i.invoice_id "
            ' Concatenating "" turns a Nothing scalar into an empty string, so any returned id
            ' means the record exists.
            If Not sqlClient.ExecuteScalar(sqlSelect) & "" = String.Empty Then
                Return False
            End If

            sqlSelect = "SELECT contact_id, principle_id FROM PROJECT WHERE project_id='{" & QuoteSqlText(ls_ProjectID) & "}'"
            ' Get Principal from project.
            dr = sqlClient.ExecuteSqlReader(sqlSelect)
            If dr.HasRows Then
                dr.Read()
                objInv.contact_id = dr.Item("contact_id")
                ' principle_id is set only when the project has one; otherwise objInv keeps its
                ' earlier value.
                If dr.Item("principle_id").ToString <> "" Then
                    objInv.principle_id = dr.Item("principle_id")
                End If
            End If
            dr.Close()

            '--------- invoice ----------'
            objInv.create_date = DateTime.Now
            ' The session value must parse as a GUID, or Guid.Parse throws and the method returns
            ' False.
            objInv.created_by_id = Guid.Parse(CStr(Current.Session.Item(
                                                       "gs_user_id")))
            objInv.cutoff_date = gf_GetMeDate(objInv.cutOffEnd)

            objInv.flag_draft = 1

            ' For example, basic hourly 500 plus fixed fees 1000 minus a basic slip adjustment of
            ' 100 gives a cap amount of 1400.
            objInv.cap_amount = objInv.hourlyBasicSvcTotal + objInv.fixedFeeTotal - _
                objInv.slipAdjustmentBasic

            objInv.account_balance = objInv.projectBalance

            objInv.credit_payment = objInv.credits + objInv.creditsForInvoice

            objInv.expense_amount = objInv.expenseTotal - objInv.expense_markup_amount

            objInv.interest = objInv.interest

            objInv.invoice_amount = objInv.total
            ' overpay at or below zero means payments and refunds leave a credit. For example,
            ' with previous balance 0, payments -200 and refunds 0, overpay is -200.
            Dim overpay = objInv.previousBalance + _
                    objInv.payments - _
                    objInv.refunds
            If overpay <= 0 Then
                ' With overpay -200, no credits or retainer, and total 500, the test 500 > 200
                ' holds. Showing the retainer gives paid 200 and remaining 300; hiding it gives
                ' paid 0 and remaining 500. With total 150 the test fails, the invoice counts as
                ' fully paid, and remaining is 0.
                If objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice > overpay * -1 Then
                    If objInv.showRetainer = "show" Then
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice + overpay) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice + overpay
                    Else
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
                    End If
                Else
                    objInv.invoice_paid = objInv.total
                    objInv.invoice_remaining = 0
                    objInv.flag_fully_paid = 1
                End If
            Else
                ' A positive overpay, meaning an amount still owed, counts only credits and
                ' retainer for this invoice as paid.
                objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
            End If

            If objInv.invoice_remaining IsNot Nothing Then
                ' Rounds to cents with halves away from zero, so 12.125 becomes 12.13.
                objInv.invoice_remaining = Math.Round(CDbl(objInv.invoice_remaining), 2, MidpointRounding.AwayFromZero)
            End If

            objInv.invoice_system_message = objInv.invoice_message & ""

            objInv.modified_by_id = Guid.Parse(CStr(Current.Session.Item(
                                                        "gs_user_id")))
            objInv.modify_date = DateTime.Now()
            objInv.no_cap_amount = objInv.additionalTotal - objInv.slipAdjustmentAdditional
            ' When the retainer is hidden, both retainer amounts are subtracted from payments
            ' before the sign is flipped.
            If objInv.showRetainer = "hide" Then
                objInv.payment_received = (objInv.payments - objInv.retainerFromForInvoice - objInv.retainerFrom) * -1
            Else
                objInv.payment_received = objInv.payments * -1
            End If
            objInv.previous_balance = objInv.previousBalance
            objInv.refund_amount = objInv.refunds
            objInv.remit_date = objInv.dueDate
            objInv.retainer_balance = objInv.retainerBalance
            objInv.retainer_payment_from = (objInv.retainerFromForInvoice + objInv.retainerFrom) * -1
            objInv.retainer_payment_to = objInv.retainerTo
            objInv.retainer_refund = objInv.retainerRefund
            objInv.tax_amount1 = objInv.tax1Total
            objInv.tax_amount2 = objInv.tax2Total
            objInv.time_amount = objInv.timeTotal
            ' When both the additional total and the basic hourly total are positive,
            ' timeAdjustment is counted twice. For example, total 10 and time 5 give 20 instead of
            ' 15.
            If ((objInv.additionalTotal > 0) And (objInv.hourlyBasicSvcTotal > 0)) Then
                objInv.clc_total_adjustment = objInv.totalAdjustment + objInv.timeAdjustment * 2 + _
                    objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                objInv.clc_total_adjustment = objInv.totalAdjustment + objInv.timeAdjustment + _
                    objInv.expenseAdjustment + objInv.slipAdjustment
            End If
            objInv.expense_tax_percent = 0
            objInv.service_tax_percent = 0

            objInv.adjust_credit_payments = 0
            objInv.adjust_payments_received = 0
            objInv.adjust_previous_balance = 0
            objInv.adjust_refund_amount = 0
            ' Only the total-charges adjustment carries a value; the other adjust_* fields start
            ' at zero.
            objInv.adjust_total_charges = objInv.clc_total_adjustment

            ' Saving comes before the project flag and the option fill; if gf_Save throws, neither
            ' of them runs.
            objInv.gf_Save()

            sqlSelect = "UPDATE project SET clc_flag_draft_invoice_exists = 1 WHERE project_id='" & _
                objInv.project_id.ToString() & "'"
            sqlClient.ExecuteSql(sqlSelect, False)

            fp_FillInvoiceOptions(objInv.project_id.ToString(), _
                                  objInv.invoice_id.ToString(), _
                                  objInv.cutOffStart, _
                                  objInv.cutOffEnd)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a '...' literal: it's becomes it''s.
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function QuoteSqlText(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Parses with the invariant culture, allowing surrounding spaces and a sign, and writes plain
    ''' digits back, so " 42 " becomes "42". Text such as "4a" throws FormatException, and values
    ''' outside the Long range throw OverflowException.
    ''' </summary>
    Private Shared Function ToSqlInteger(value As String) As String
        Return Long.Parse(value, Globalization.NumberStyles.Integer, _
                          Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class

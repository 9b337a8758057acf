' Builds the project billing options page: it rejects a request whose session no longer matches,
' then on first load fills the invoice templates, the phase budget grid, the job code grid, the
' dropdowns, control values and dates. It then shows or hides the draft invoice actions depending
' on whether the project has a draft. Every query is keyed on the project in Session("pid"). The
' phase table is kept in ViewState under "PhaseTable", and only its top-level rows are bound to
' the grid. Parent phases get totals rolled up from their direct children before binding.
Imports System.Data.SqlClient
Imports ArchiOffice.AOCulture
Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A Session("ID") that differs from the current session ID is treated as expired.
        ' Response.End stops the page, so nothing below runs for such a request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' Session("ProjectSec") is read by position. A "0" at index 70 or 77 clears the
            ' matching hidden flag, and any other value leaves that flag as it is.
            If Session("ProjectSec")(70) = "0" Then
                hdnoptNew.Value = "0"
            End If
            If Session("ProjectSec")(77) = "0" Then
                hdnPrintFinalizeInvoice.Value = "0"
            End If
            gp_FillTemplateDD(invoicetemplateLst)
            lf_fillprojectPhase()
            fp_FillDetailGrid()
            fp_FloodDD()
            fp_SetCtrlVals()
            fp_fillDates()
            ' Doubling single quotes lets the pid sit inside a SQL string literal. The same
            ' quoting is repeated in each query below.
            ViewState("pbID") = gf_ExecuteQueryScalar("SELECT project_bill_id from project_bill WHERE project_id = '" & Replace(Context.Session("pid") & "", "'", "''") & "'", Context.Session("cnGlobal"))
            hdnDraftExists.Value = Invoice.HasDraftInvoice(Guid.Parse(Session("pid")).ToString, "1")
            hdnHelper.Value = gf_ExecuteQueryScalar("SELECT project_type_display from project WHERE project_id = '" & Replace(Context.Session("pid") & "", "'", "''") & "'", Context.Session("cnGlobal"))
            ' Hiding happens only when a pid exists and the draft check gives zero or less. An
            ' empty pid falls to the Else branch, which shows the draft actions.
            If Session("pid") & "" <> "" AndAlso hdnDraftExists.Value <= 0 Then
                btnactionFinalize.Visible = False
                lnkViewDraft.Visible = False
                lnkDelDraft.Visible = False
                lnkFinalizeDraft.Visible = False
                lnkFinRetDraft.Visible = False
                lnkFinDraftAndPrint.Visible = False
                lnkFinRetDraftAndPrint.Visible = False

                If Request.QueryString("Mode") IsNot Nothing AndAlso Request.QueryString("Mode").ToString = "NEW" Then
                    hdnMode.Value = "NEW"
                End If
            Else
                ' The retention links depend on txtRetAvail as it stands after the fill calls
                ' above. A value of "25" shows them, while "0" or non-numeric text hides them.
                If IsNumeric(txtRetAvail.Text) AndAlso txtRetAvail.Text > 0 Then
                    lnkFinRetDraft.Visible = True
                    lnkFinRetDraftAndPrint.Visible = True
                Else
                    lnkFinRetDraft.Visible = False
                    lnkFinRetDraftAndPrint.Visible = False
                End If
                btnactionFinalize.Visible = True
                lnkViewDraft.Visible = True
                lnkDelDraft.Visible = True
                lnkFinalizeDraft.Visible = True
                lnkFinDraftAndPrint.Visible = True
            End If
            dollarPast.Text = "Past " & gf_getCurrencySymbol()
            dollarCurrent.Text = "Current " & gf_getCurrencySymbol()
            gf_SaveUserPageView(Me, SecModules.Projects, "ProjectBilling&BillingTab=OptionsBtn", Session("pid"))
        End If
        ' Sits outside the IsPostBack block, so it runs on every request, including postbacks.
        gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Keeps maxLength - 3 characters and appends " ...". For example, 20 characters with a limit
    ''' of 10 give 7 characters plus " ...", which is 11 characters. A limit below 3 makes Substring
    ''' throw.
    ''' </summary>
    Function TruncateString(strText As String, maxLength As Integer) As String
        If strText.Length > maxLength Then
            TruncateString = strText.Substring(0, maxLength - 3) & " ..."
        Else
            TruncateString = strText
        End If
    End Function
    Public Sub lf_fillprojectPhase()
        Try
            ' For each phase, the remaining fee is budget minus fees on finalized invoices minus
            ' invoice_bill_fees. For example, 1000 − 400 − 100 = 500. FeeExp sums time_expense
            ' totals for capped job codes, taking slip type 1 and reimbursable slip type 2.
            ' Percentages are 0 when the budget is 0 or null. Rows whose flag_hourly_fee is NULL
            ' also drop out, because NULL <> 1 is not true in SQL.
            Dim tbl As DataTable = project_phase.Get_Project_phases("SELECT ISNULL(pp.node_expanded_for_billing, 0) As node_expanded_for_billing, pp.node_has_children, pp.project_phase_id, pp.parent_id, pp.phase_name, pp.clc_budget_percent, ISNULL(pp.budget_fees_fixed,0) AS budget_fees_fixed, FeeExp, CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(IL.clc_invoiced_fees_fixed, 0)/budget_fees_fixed ELSE 0 END  As clc_invoiced_percent, IL.clc_invoiced_fees_fixed, pp.invoice_bill_percent, pp.invoice_bill_fees, " _
                & "ISNULL(pp.budget_fees_fixed, 0) - ISNULL(IL.clc_invoiced_fees_fixed, 0) - ISNULL(invoice_bill_fees, 0) " _
                & "As clc_invoiced_fees_remaining, pp.flag_show_on_invoice, ISNULL(te.FeeExp,0) As FeeExp, CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees_fixed ELSE 0 END As ActPerc, pp.sort_order From project_phase pp " _
                & "LEFT JOIN (SELECT SUM(ISNULL(total, 0)) As FeeExp, phase_id FROM time_expense INNER JOIN project_job_code ON project_job_code.project_job_code_id=time_expense.job_code_id WHERE isnull(project_job_code.flag_cap,0)=1 AND  ((slip_type_id = 1) OR (slip_type_id = 2 AND flag_reimbursable=1)) GROUP BY phase_id) te ON pp.project_phase_id=te.phase_id " _
                 & "LEFT JOIN (SELECT project_phase_id, SUM(ISNULL(amount,0)) As clc_invoiced_fees_fixed FROM invoice_lineitems inner join invoice I on I.invoice_id=invoice_lineitems.invoice_id where I.flag_finalized=1 GROUP BY project_phase_id) IL ON pp.project_phase_id = IL.project_phase_id Where project_id = '" & Replace(Session("pid") & "", "'", "''") & "' AND flag_hourly_fee <> 1 ORDER BY sort_order")
            If Not tbl Is Nothing Then
                For Each row As DataRow In tbl.Rows
                    ' A row counts as a parent when node_has_children is neither empty nor "0".
                    ' Its own FeeExp and invoiced amounts are replaced by the sums over rows whose
                    ' parent_id is its id. For example, children with FeeExp 300 and 200 under a
                    ' budget of 1000 give FeeExp 500 and ActPerc 0.5.
                    If row("node_has_children") & "" <> "" And row("node_has_children") & "" <> "0" Then
                        row("FeeExp") = tbl.Compute("SUM(FeeExp)", "parent_id = '" & row("project_phase_id").ToString & "'")
                        row("clc_invoiced_fees_fixed") = tbl.Compute("SUM(clc_invoiced_fees_fixed)", "parent_id = '" & row("project_phase_id").ToString & "'")
                        ' Compute yields DBNull when no child has a value, and IsNumeric rejects
                        ' DBNull. In that case the percentage keeps its SQL value.
                        If IsNumeric(row("budget_fees_fixed")) AndAlso row("budget_fees_fixed") <> 0 Then
                            If IsNumeric(row("FeeExp")) Then
                                row("ActPerc") = row("FeeExp") / row("budget_fees_fixed")
                            End If
                            If IsNumeric(row("clc_invoiced_fees_fixed")) Then
                                row("clc_invoiced_percent") = row("clc_invoiced_fees_fixed") / row("budget_fees_fixed")
                            End If
                        End If
                        ' The remaining amount is rebuilt from the rolled-up figures. Each
                        ' subtraction is skipped when its value is not numeric.
                        If IsNumeric(row("budget_fees_fixed")) Then
                            row("clc_invoiced_fees_remaining") = row("budget_fees_fixed")
                        End If
                        If IsNumeric(row("clc_invoiced_fees_fixed")) Then
                            row("clc_invoiced_fees_remaining") -= row("clc_invoiced_fees_fixed")
                        End If
                        If IsNumeric(row("invoice_bill_fees")) Then
                            row("clc_invoiced_fees_remaining") -= row("invoice_bill_fees")
                        End If
                    End If
                Next
                ' The full table, children included, is stored in ViewState for later requests.
                ' The grid receives only the rows that ff_GridSource returns for "parent_id IS
                ' NULL".
                ViewState.Add("PhaseTable", tbl)
                ProjectPhaseGrd.DataSource = ff_GridSource("parent_id IS NULL")
                ProjectPhaseGrd.DataBind()
            End If
        Catch ex As Exception
            ' Any failure while loading phases propagates to the caller with its original stack.
            Throw
        End Try
    End Sub
    Private Sub fp_FillDetailGrid()
        Try
            Dim tblJob As New DataTable
            ' CLng throws on a non-numeric client id. That error, like any query failure here, is
            ' swallowed by the empty Catch, which leaves the grid unbound. Only top-level job
            ' codes are listed.
            tblJob = gf_GetDataTable("SELECT p.project_job_code_id, job_code_name, ISNULL(tax_slipspecific_rate, 0) As tax_slipspecific_rate, ISNULL(tax_tworates_userate1, 0) As tax_tworates_userate1, ISNULL(tax_tworates_userate2, 0) As tax_tworates_userate2, ISNULL(flag_cap,0) As flag_cap FROM project_job_code p WHERE p.ol_client_id = " & CLng(Session("gs_ol_client")) & "  AND p.project_id = '" & Replace(Session("pid") & "", "'", "''") & "' AND p.parent_id IS NULL " _
                  & "ORDER BY p.sort_order Asc")
            gridDetails.DataSource = tblJob
            gridDetails.DataBind()
            ' On first load, fp_SetCtrlVals therefore runs twice: once here and once directly from
            ' Page_Load.
            fp_SetCtrlVals()
        Catch ex As Exception
            ''Do Nothing
        End Try
    End Sub
End Class

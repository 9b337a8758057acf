Imports System.Data.SqlClient
Imports Foresight.Billing.Server.DB
Imports Foresight.Billing.Server.DB.TypeHelper
Imports System.Web.UI.WebControls
Imports System.Math
Imports ArchiOffice.AOCulture

''' <summary>
''' Code-behind for the project billing summary page. It fills a phase grid and a job code grid,
''' each nested through child grids, puts column totals into label tooltips, and drives the draft
''' invoice actions: create, finalize and delete.
''' </summary>
Public Class ProjectSummary
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Parsed from Session("Pid") on first load only, so a value that is not a GUID throws there
    ''' and is caught by the Page_Load handler, skipping the rest of the first-load setup.
    ''' </summary>
    Private _projectId As Guid?
    'Phase Table
    Protected b_Percent As Decimal = 0
    ''' <summary>
    ''' The b_ fields hold budget totals that lf_fillPhaseTotal sums over top-level phase rows. They
    ''' are Protected so the page markup can read them. Like every total field here, they start at
    ''' zero on each request and are set only when lf_fillGrids runs.
    ''' </summary>
    Protected b_Hours As Decimal = 0
    Protected b_feeExp As Decimal = 0
    Protected b_HoursFee As Decimal = 0
    Protected b_budgetRate As Decimal = 0

    ''' <summary>
    ''' The a_ fields hold actual totals from the phase table. a_Percent stays 0 unless the combined
    ''' phase budget is positive.
    ''' </summary>
    Protected a_Percent As Decimal = 0
    Protected a_actRate As Decimal = 0
    Protected a_Hours As Decimal = 0
    Protected a_feeExp As Decimal = 0

    ''' <summary>
    ''' The i_ fields hold invoiced totals from the phase table. i_remain sums the per-phase InvRem
    ''' column.
    ''' </summary>
    Protected i_Percent As Decimal = 0
    Protected i_HoursFee As Decimal = 0
    Protected i_feeExp As Decimal = 0
    Protected i_remain As Decimal = 0


    'Job Code Table
    Protected jb_Hours As Decimal = 0
    ''' <summary>
    ''' The jb_ fields hold job code budget totals, set in lf_filljobTotal from the top-level rows
    ''' of the job code table.
    ''' </summary>
    Protected jb_feeExp As Decimal = 0
    Protected jb_brate As Decimal = 0
    Protected jb_HoursFee As Decimal = 0

    ''' <summary>
    ''' The ja_ fields hold job code actual totals. ja_Percent is ja_feeExp divided by jb_feeExp
    ''' when that budget is positive.
    ''' </summary>
    Protected ja_Percent As Decimal = 0
    Protected ja_Hours As Decimal = 0
    Protected ja_brate As Decimal = 0
    Protected ja_feeExp As Decimal = 0

    ''' <summary>
    ''' The ji_ fields hold job code invoiced totals. They are added to the phase invoiced totals to
    ''' form the grand totals.
    ''' </summary>
    Protected ji_Percent As Decimal = 0
    Protected ji_Fee As Decimal = 0
    Protected ji_remain As Decimal = 0

    ''' <summary>
    ''' Handles every request. On the first load it fills both grids, the currency labels, the
    ''' invoice link states and the cutoff dates. On a postback it runs fp_FinalizeDraft or
    ''' fp_deleteDraft when the posted event target names one of them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When Session("ID") no longer matches the current session id, the page writes the expiry
        ' message and ends the response, so none of the code below runs.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Hidden fields expose the product flavor and mode to the client-side script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' Grids, totals and link states are built only on the first load. Later postbacks rely
            ' on view state, or on handlers that call lf_fillGrids again.
            If Not Page.IsPostBack Then

                _projectId = New Guid(Session("Pid").ToString)

                ' The hidden client id is set only when the session holds a non-empty client id.
                If (Not Session("clientid").ToString = String.Empty) Then
                    hdnClientId.Value = Session("clientid").ToString
                End If

                billingclientTxt.Text = Session("clientname").ToString

                ' lf_fillGrids runs before the currency labels, but it does not depend on them.
                ' Its totals are formatted through gf_ApplyCurrencyFormat.
                lf_fillGrids()

                gf_AddSystemCurrencyInfo(Me)
                ' Unit labels combine the system currency symbol with an hours suffix, and several
                ' labels reuse one text.
                lblperhourtext.Text = gf_getCurrencySymbol() + "/Hours"
                jobCodeHourlyRadiotext.Text = lblperhourtext.Text

                dollarhours.Text = gf_getCurrencySymbol() + "/Hr"
                dollardhrdbudget.Text = dollarhours.Text
                dollarhoursbudgetAdd.Text = dollarhours.Text
                dollarActhours.Text = dollarhours.Text
                'Check If user has Create slip permissions
                If Session("ProjectSec")(70) = "0" Then
                    ' When the element at index 70 of Session("ProjectSec") is "0",
                    ' hdnCanCreateInv is set to "0" for the client side. Otherwise the hidden
                    ' field keeps its markup value.
                    hdnCanCreateInv.Value = "0"
                End If
                'Check if Project has a Draft invoice?
                If (Invoice.HasDraftInvoice(Guid.Parse(Session("pid")).ToString, "1") = 0) Then
                    'Allow User to Create an Invoice
                    lnkCreateInv.Visible = True
                    ' HasDraftInvoice returning 0 means the project has no draft. Only the create
                    ' link is shown and enabled, and the finalize and delete links stay hidden.
                    lnkDeleteDraft.Visible = False
                    lnkCreateInv.Disabled = False
                    lnkFinDraft.Visible = False
                Else
                    ' While a draft exists, creation is hidden and disabled. Only finalizing or
                    ' deleting the existing draft is offered.
                    lnkCreateInv.Visible = False
                    lnkDeleteDraft.Visible = True
                    lnkCreateInv.Disabled = True
                    lnkFinDraft.Visible = True
                End If

                'Check if User can see values
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") Then hdnviewslipvalue.Value = "false"
                ' The project display type is read with the session pid escaped by lf_SqlText, so
                ' a quote in the value cannot end the SQL literal.
                hdnHelper.Value = gf_ExecuteQueryScalar("SELECT project_type_display from project WHERE project_id = '" & lf_SqlText(Context.Session("pid")) & "'", Context.Session("cnGlobal"))
                'Get info on created and finalized invoices
                fp_fillDates()

                ' Records the view under the Projects module with the billing tab name attached to
                ' the page key.
                gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectBilling" & "&BillingTab=btnsummary", Session("pid"))
            ElseIf Request.Form(postEventSourceID).Trim = "fp_FinalizeDraft" Then
                ' The event target is read from the posted form field named by postEventSourceID.
                ' The exact strings "fp_FinalizeDraft" and "fp_deleteDraft" pick the matching
                ' method.
                fp_FinalizeDraft()
            ElseIf Request.Form(postEventSourceID).Trim = "fp_deleteDraft" Then
                fp_deleteDraft()
            End If

        Catch ex As Exception
            ' Any failure during setup is written to the page trace, and the page still renders
            ' with whatever was filled before the error.
            Me.Trace.IsEnabled = True
            Me.Trace.Write(ex.ToString)
        End Try
        ' Runs on every request, including postbacks and after a caught exception, so client-side
        ' date and currency formatting is always available.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Cuts text longer than maxLength to its first maxLength - 3 characters plus " ...", so the
    ''' result is one character longer than maxLength. For example, "ABCDEFGHIJ" with 8 gives "ABCDE
    ''' ...". A maxLength below 3 makes Substring throw, and so does a Nothing input. The row
    ''' handlers call TypeHelper.TruncateString, not this method.
    ''' </summary>
    Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            Return strText.Substring(0, maxLength - 3) + " ..."
        Else
            Return strText
        End If
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string. Doubling each single quote keeps the
    ''' value inside a quoted SQL literal, so "O'Brien" becomes "O''Brien".
    ''' </summary>
    Private Function lf_SqlText(ByVal value As Object) As String
        'Escape quotes of a value placed in a SQL literal
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs two queries, one for phases and one for job codes. Each table goes through its roll-up
    ''' method, which writes child sums into parent rows, and is then stored in view state. Only
    ''' top-level rows are bound here; the row handlers bind the children. The totals come last. The
    ''' phase totals must be set before lf_filljobTotal, because the grand totals add the phase
    ''' fields.
    ''' </summary>
    Private Sub lf_fillGrids()
        Dim tbl As DataTable
        ' For each phase, the te subquery sums this project's slips that are reimbursable or
        ' capped and not of type 2. Capped type 2 slips add 0 to FeeExp, and BasicHours counts
        ' only hours of slips that are not type 2. The IL subquery sums non-draft invoice lines
        ' for each phase. ActPerc and InvPerc divide by budget_fees_hourly for hourly phases and
        ' by budget_fees_fixed otherwise, giving 0 when the budget is not positive. For example,
        ' FeeExp 250 on a fixed budget of 1000 gives 0.25. InvFeeExp is filled only for fixed
        ' phases and InvHRFee only for hourly ones.
        tbl = gf_GetDataTable(
                 "SELECT pp.project_phase_id,pp.node_has_children,pp.parent_id," &
                  "pp.start_date,pp.end_date,pp.flag_hourly_fee,pp.clc_budget_percent," & _
                 "pp.budget_hours,BasicHours," &
                 "sort_order, ROUND(ISNULL(pp.clc_budget_percent, 0), 2) AS clc_budget_percent, ROUND(ISNULL(pp.budget_hours, 0), 2) As budget_hours, " _
                  & "pp.phase_name, pp.budget_rate, pp.budget_fees_fixed AS BudFeeExp, " _
                  & "pp.budget_fees_hourly As BudHourlyFee, " _
                  & "CASE WHEN pp.flag_hourly_fee = 1 " _
                  & "THEN (CASE WHEN ISNULL(budget_fees_hourly,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees_hourly ELSE 0 END)" _
                  & "ELSE (CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees_fixed ELSE 0 END) " _
                  & "END As ActPerc," _
                  & "ROUND(ISNULL(BasicHours, 0), 2) AS BasicHours, CASE WHEN ISNULL(BasicHours, 0) > 0 THEN ISNULL(te.FeeExp,0)/BasicHours ELSE 0 END As ActRate, " _
                  & "ISNULL(te.FeeExp,0) As ActFeeExp," _
                  & "CASE WHEN pp.flag_hourly_fee = 1 " _
                  & "THEN CASE WHEN ISNULL(budget_fees_hourly,0) > 0 THEN ISNULL(Invcd, 0)/budget_fees_hourly ELSE 0 END " _
                  & "ELSE CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(Invcd, 0)/budget_fees_fixed ELSE 0 END " _
                  & "END As InvPerc, " _
                  & "CASE WHEN pp.flag_hourly_fee = 1 THEN NULL ELSE Invcd END As InvFeeExp, " _
                  & "CASE WHEN pp.flag_hourly_fee = 1 THEN Invcd ELSE NULL END As InvHRFee, " _
                  & "CASE WHEN pp.flag_hourly_fee = 1  " _
                  & "THEN CASE WHEN ISNULL(pp.budget_fees_hourly, 0) <> 0 THEN ISNULL(budget_fees_hourly, 0)- ISNULL(Invcd, 0) ELSE 0 End " _
                  & "ELSE CASE WHEN ISNULL(budget_fees_fixed, 0) <> 0 THEN ISNULL(budget_fees_fixed, 0)- ISNULL(Invcd, 0) ELSE 0 End " _
                  & "END As InvRem " _
                  & "From project_phase pp LEFT JOIN " _
                  & "(SELECT SUM(CASE WHEN slip_type_id = 2 AND flag_cap = 0 " _
                  & "THEN 0 ELSE ISNULL(total, 0) END) As FeeExp, " _
                  & "SUM(CASE WHEN slip_type_id <> 2 THEN hours ELSE 0 END) As BasicHours, phase_id FROM " _
                  & "(SELECT * FROM time_expense WHERE project_id ='" & lf_SqlText(Session("pid")) & "') te " _
                  & "INNER JOIN project_job_code PJC ON te.job_code_id = PJC.project_job_code_id " _
                  & "WHERE ISNULL(flag_reimbursable, 0) = 1 OR (flag_cap =1 AND slip_type_id <> 2) " _
                  & "GROUP BY phase_id) te ON pp.project_phase_id=te.phase_id " _
                  & "LEFT JOIN (SELECT SUM(ISNULL(IL.amount, 0)) AS Invcd, IL.project_phase_id " _
                    & "FROM invoice_lineitems IL INNER JOIN invoice I ON I.invoice_id=IL.invoice_id " _
                    & "WHERE ISNULL(i.flag_draft, 0) <> 1 " _
                    & "GROUP BY IL.project_phase_id) IL ON pp.project_phase_id=IL.project_phase_id " _
                  & "Where project_id = '" & lf_SqlText(Session("pid")) & "' " _
                  & "ORDER BY sort_order")
        ' Roll-up must happen before the table is stored and totalled. lf_fillPhaseTotal sums only
        ' rows without a parent, so child phases count toward the totals only through the sums
        ' written into their ancestors here.
        Call fp_VerifyColSums(tbl)

        'Phase Table
        If Not tbl Is Nothing Then
            ' The stored table is what ff_GridSource filters when the row handlers bind child
            ' grids, so the key name must match option 0 there.
            ViewState.Add("PhaseTable", tbl)
            ' Only rows with no parent are bound to the outer grid. Each of their children is
            ' bound inside the parent row by the RowDataBound handlers.
            Me.grdprojectPhase.DataSource = ff_GridSource("parent_id IS NULL", 0)
            Me.grdprojectPhase.DataBind()
            'populate totals for phase table
            lf_fillPhaseTotal(tbl)
        End If

        'Additional Table
        tbl = gf_GetDataTable(
                 "SELECT project_job_code_id,node_has_children,parent_id,job_code_name," &
                 "budget_hours,clc_budget_hours,budget_rate,clc_budget_fees," &
                 "AddHours,FeeExp,InvFee,sort_order, " _
                  & " ISNULL(FeeExp, 0) As FeeExp, AddHours, CASE WHEN ISNULL(budget_fees,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees ELSE 0 END As ActPerc, " _
                       & "CASE WHEN ISNULL(AddHours, 0) > 0 THEN ISNULL(te.FeeExp,0)/AddHours ELSE 0 END As ActRate, InvFee, " _
                       & "CASE WHEN ISNULL(budget_fees,0) > 0 THEN ISNULL(InvFee, 0)/budget_fees ELSE 0 END As InvPct, " _
                       & "CASE WHEN ISNULL(budget_fees,0) <> 0 THEN ISNULL(budget_fees, 0) - ISNULL(InvFee, 0) ELSE 0 END As InvRem " _
                       & "FROM project_job_code PJC LEFT JOIN (SELECT job_code_id, SUM(ISNULL(total, 0)) As FeeExp, SUM(hours) As AddHours " _
                       & "FROM time_expense " _
                       & "WHERE slip_type_id = 1 OR (slip_type_id = 2 AND flag_reimbursable = 1) " _
                       & "GROUP BY job_code_id) TE ON PJC.project_job_code_id = TE.job_code_id " _
                       & "LEFT JOIN (SELECT job_code_id, SUM(ISNULL(total, 0)) As InvFee " _
                       & "FROM time_expense " _
                       & "WHERE completion_image = '../AO_Images/slip_billed.png' AND (slip_type_id = 1 OR " _
                       & "(slip_type_id = 2 AND flag_reimbursable = 1)) GROUP BY job_code_id) TEB ON PJC.project_job_code_id = TEB.job_code_id " _
                  & "Where project_id = '" & lf_SqlText(Session("pid")) & "' AND flag_cap = 0 " _
                  & "ORDER BY sort_order")
        ' The job code query above covers only codes with flag_cap = 0. FeeExp and AddHours sum
        ' slips of type 1 and reimbursable slips of type 2. InvFee sums the same kinds of slips
        ' whose completion_image is the billed image path. The percentages and InvRem are taken
        ' against budget_fees, with 0 when that budget is not positive. Roll-up then writes child
        ' sums into parent job codes.
        Call fp_VerifyColSumsAdditional(tbl)

        'Job Code Table
        If Not tbl Is Nothing Then
            ' Stored under the key that ff_GridSource reads when pOption is not 0.
            ViewState.Add("JobCodeTable", tbl)
            grdprojectjobcode.DataSource = ff_GridSource("parent_id IS NULL", 1)
            grdprojectjobcode.DataBind()
            'populate totals for JobCode Table
            lf_filljobTotal(tbl)
        End If


    End Sub

    ''' <summary>
    ''' Each total sums one column over rows whose parent_id is DBNull. lf_convertoDecimal turns
    ''' null cells into 0, so a sum over no rows or all-null cells gives 0. The results are shown as
    ''' tooltips: hours with N2 formatting and money through gf_ApplyCurrencyFormat with 2 decimals.
    ''' </summary>
    Private Sub lf_fillPhaseTotal(tbl As DataTable)
        b_Percent = Aggregate t In tbl.AsEnumerable
                    Where IsDBNull(t("parent_id"))
                    Into Sum(lf_convertoDecimal(t("clc_budget_percent")))

        b_Hours = Aggregate t In tbl.AsEnumerable
                  Where IsDBNull(t("parent_id"))
                  Into Sum(lf_convertoDecimal(t("budget_hours")))

        b_budgetRate = Aggregate t In tbl.AsEnumerable
                       Where IsDBNull(t("parent_id"))
                       Into Sum(lf_convertoDecimal(t("budget_rate")))

        ' b_feeExp accumulates the BudHourlyFee column, and b_HoursFee (below) accumulates
        ' BudFeeExp. The tooltips and grand totals use this same pairing.
        b_feeExp = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("BudHourlyFee")))

        b_HoursFee = Aggregate t In tbl.AsEnumerable
                     Where IsDBNull(t("parent_id"))
                     Into Sum(lf_convertoDecimal(t("BudFeeExp")))
        ' a_actRate is the plain sum of the per-phase ActRate values, not an hours-weighted
        ' average.
        a_actRate = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("ActRate")))


        a_Hours = Aggregate t In tbl.AsEnumerable
                    Where IsDBNull(t("parent_id"))
                    Into Sum(lf_convertoDecimal(t("BasicHours")))

        a_feeExp = Aggregate t In tbl.AsEnumerable
                     Where IsDBNull(t("parent_id"))
                     Into Sum(lf_convertoDecimal(t("ActFeeExp")))
        ' For example, BudHourlyFee totalling 600 and BudFeeExp totalling 400 give a budget of
        ' 1000, and a_feeExp of 250 then gives a_Percent 0.25. A budget of zero or less leaves
        ' a_Percent at 0 instead of dividing.
        If (b_feeExp + b_HoursFee) > 0 Then a_Percent = a_feeExp / (b_feeExp + b_HoursFee)

        'Invoice
        i_HoursFee = Aggregate t In tbl.AsEnumerable
                     Where IsDBNull(t("parent_id"))
                     Into Sum(lf_convertoDecimal(t("InvFeeExp")))

        ' i_feeExp takes the InvHRFee column (hourly phases), and i_HoursFee above takes InvFeeExp
        ' (fixed phases).
        i_feeExp = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("InvHRFee")))
        ' Sums InvFeeExp only over top-level phases whose flag_hourly_fee text is "0". Both
        ' conditions are evaluated because And does not short-circuit.
        Dim additionalInvFeeExp = Aggregate t In tbl.AsEnumerable
                       Where IsDBNull(t("parent_id")) And t("flag_hourly_fee").ToString() = "0"
                       Into Sum(lf_convertoDecimal(t("InvFeeExp")))
        i_remain = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("InvRem")))
        ' For example, i_feeExp 200 plus additionalInvFeeExp 300 over a budget of 1000 gives
        ' i_Percent 0.5. It stays 0 when the budget is not positive.
        If (b_feeExp + b_HoursFee) > 0 Then i_Percent = (i_feeExp + additionalInvFeeExp) / (b_feeExp + b_HoursFee)

        ' Totals are shown only as tooltips on the footer labels. The labels' own text is left as
        ' set elsewhere.
        Label2.ToolTip = b_Hours.ToString("N2")
        Label3.ToolTip = gf_ApplyCurrencyFormat(b_budgetRate.ToString, 2)
        lblbHrFees.ToolTip = gf_ApplyCurrencyFormat(b_HoursFee.ToString, 2)
        Label4.ToolTip = gf_ApplyCurrencyFormat(b_feeExp.ToString, 2)
        lblActHrs.ToolTip = a_Hours.ToString("N2")
        lblactRate.ToolTip = gf_ApplyCurrencyFormat(a_actRate.ToString, 2)
        lblAFeeExp.ToolTip = gf_ApplyCurrencyFormat(a_feeExp.ToString, 2)

        lblIhrsFee.ToolTip = gf_ApplyCurrencyFormat(i_HoursFee.ToString, 2)
        lblIfeeExp.ToolTip = gf_ApplyCurrencyFormat(i_feeExp.ToString, 2)
        lblremain.ToolTip = gf_ApplyCurrencyFormat(i_remain.ToString, 2)
    End Sub 'lf_fillPhaseTotal

    ''' <summary>
    ''' Same pattern as lf_fillPhaseTotal, applied to the job code table. It also writes the grand
    ''' totals, which add the phase fields. If the phase table was Nothing, those phase fields are
    ''' still 0 and the grand totals equal the job code totals.
    ''' </summary>
    Private Sub lf_filljobTotal(tbl As DataTable)
        ' Budget hours come from clc_budget_hours here, while the budget fee total uses
        ' clc_budget_fees.
        jb_Hours = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("clc_budget_hours")))

        jb_brate = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("budget_rate")))

        jb_feeExp = Aggregate t In tbl.AsEnumerable
                    Where IsDBNull(t("parent_id"))
                    Into Sum(lf_convertoDecimal(t("clc_budget_fees")))

        ja_Hours = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("AddHours")))

        ja_brate = Aggregate t In tbl.AsEnumerable
                   Where IsDBNull(t("parent_id"))
                   Into Sum(lf_convertoDecimal(t("ActRate")))

        ja_feeExp = Aggregate t In tbl.AsEnumerable
                    Where IsDBNull(t("parent_id"))
                    Into Sum(lf_convertoDecimal(t("FeeExp")))

        ' For example, ja_feeExp 150 over jb_feeExp 600 gives ja_Percent 0.25. A budget of zero or
        ' less leaves it at 0.
        If jb_feeExp > 0 Then ja_Percent = ja_feeExp / jb_feeExp

        'Invoice
        ji_Fee = Aggregate t In tbl.AsEnumerable
                 Where IsDBNull(t("parent_id"))
                 Into Sum(lf_convertoDecimal(t("InvFee")))
        ji_remain = Aggregate t In tbl.AsEnumerable
                    Where IsDBNull(t("parent_id"))
                    Into Sum(lf_convertoDecimal(t("InvRem")))
        ' Invoiced share of the job code budget, with the same guard against a budget that is not
        ' positive.
        If jb_feeExp > 0 Then ji_Percent = ji_Fee / jb_feeExp
        lbljbhours.ToolTip = jb_Hours.ToString("n2")
        lbljbudgetrate.ToolTip = gf_ApplyCurrencyFormat(jb_brate.ToString, 2)
        lbljb_feeexp.ToolTip = gf_ApplyCurrencyFormat(jb_feeExp.ToString, 2)

        lbljahours.ToolTip = ja_Hours.ToString("N2")
        lbljbAvgActaulRate.ToolTip = gf_ApplyCurrencyFormat(ja_brate.ToString, 2)
        lbljaFeeEXp.ToolTip = gf_ApplyCurrencyFormat(ja_feeExp.ToString, 2)

        lbljiFee.ToolTip = gf_ApplyCurrencyFormat(ji_Fee.ToString, 2)
        lbljiremain.ToolTip = gf_ApplyCurrencyFormat(ji_remain.ToString, 2)
        ' Grand hours, rates and fees add the phase and job code totals. lblGrandBHrFee and
        ' lblGrandInvHRFee show phase values only, because the job code table has no hourly fee
        ' split.
        lblGrandBHrs.ToolTip = (b_Hours + jb_Hours).ToString("n2")
        lblGrandBHourRate.ToolTip = gf_ApplyCurrencyFormat((b_budgetRate + jb_brate).ToString, 2)
        lblGrandBFeeExpFee.ToolTip = gf_ApplyCurrencyFormat((b_HoursFee + jb_feeExp).ToString, 2)
        lblGrandBHrFee.ToolTip = gf_ApplyCurrencyFormat((b_feeExp).ToString, 2)

        lblGrandAHrs.ToolTip = (a_Hours + ja_Hours).ToString("N2")
        lblGrandAHourRate.ToolTip = gf_ApplyCurrencyFormat((a_actRate + ja_brate).ToString, 2)
        lblGrandAFeeExp.ToolTip = gf_ApplyCurrencyFormat((a_feeExp + ja_feeExp).ToString, 2)

        lblGrandInvFeeExp.ToolTip = gf_ApplyCurrencyFormat((i_HoursFee + ji_Fee).ToString, 2)
        lblGrandInvHRFee.ToolTip = gf_ApplyCurrencyFormat(i_feeExp.ToString, 2)
        lblGrandRem.ToolTip = gf_ApplyCurrencyFormat((i_remain + ji_remain).ToString, 2)
    End Sub 'lf_filljobTotal

    ''' <summary>
    ''' DBNull.ToString gives an empty string, so null cells count as 0 in the aggregates. A Nothing
    ''' argument throws on ToString, and text that is not numeric makes Convert.ToDecimal throw
    ''' FormatException.
    ''' </summary>
    Private Function lf_convertoDecimal(ByVal fld As Object) As Decimal
        'Function to evaluate data to prevent error in aggregate
        If String.IsNullOrEmpty(fld.ToString) Then
            Return 0
        Else
            Return Convert.ToDecimal(fld)
        End If
    End Function
    Private Sub ProjectSummary_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub
    ''' <summary>
    ''' Shared RowDataBound handler for nested phase grids. The child grid id is built by adding 1
    ''' to the last character of the sender's id, so "grdprojectPhase1" looks for "grdprojectPhase2"
    ''' inside the row. Replace changes every occurrence of that character in the id.
    ''' </summary>
    Protected Sub ProjectPhaseGrdN_RowBound(sender As Object, e As GridViewRowEventArgs)
        Dim row As GridViewRow = e.Row
        If row.DataItem IsNot Nothing Then
            Dim grid As GridView
            Dim gridID As String = CType(sender, GridView).ID
            Dim lastchar As String = gridID.Substring(gridID.Length - 1, 1)
            gridID = gridID.Replace(lastchar, lastchar + 1)
            ' Concatenating with "" turns a DBNull flag into an empty string, so rows without the
            ' flag never bind a child grid.
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                grid = row.FindControl(gridID)
                ' Child rows are those whose parent_id equals this row's phase id, sorted by
                ' sort_order, taken from the table kept in view state.
                grid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'", 0)
                grid.DataBind()
            End If
            ' Each percent label loses its last two characters (the suffix). The rest is converted
            ' with CInt, which rounds halves to even, so Math.Round has no further effect. The
            ' value is passed to TypeHelper.TruncateString with 3 and True, and " %" is appended.
            ' For example, "37.6 %" becomes "38 %". Text of two characters or fewer is left alone.
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim lbl As Label = TryCast(e.Row.FindControl("lblBudPer"), Label)
                lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                lbl = TryCast(e.Row.FindControl("lblPrjActPct"), Label)
                lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                lbl = TryCast(e.Row.FindControl("lblInvPct"), Label)
                lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Handler for the outermost phase grid. It works like ProjectPhaseGrdN_RowBound, except the
    ''' child grid id is always grdprojectPhase1.
    ''' </summary>
    Private Sub grdprojectPhase_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles grdprojectPhase.RowDataBound
        Dim row As GridViewRow = e.Row
        If row.DataItem IsNot Nothing Then
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                Dim grid As GridView
                grid = row.FindControl("grdprojectPhase1")
                grid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'", 0)
                grid.DataBind()
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then
                ' Same percent reformatting as in the nested handler. A label text that CInt
                ' cannot read throws and stops binding of this row.
                Dim lbl As Label = TryCast(e.Row.FindControl("lblBudPer"), Label)
                lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                lbl = TryCast(e.Row.FindControl("lblPrjActPct"), Label)

                lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                lbl = TryCast(e.Row.FindControl("lblInvPct"), Label)

                lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a new table with the stored table's schema, filled with the rows matching pFilter in
    ''' sort_order order. pOption 0 reads PhaseTable; any other value reads JobCodeTable. The view
    ''' state entry must exist, which lf_fillGrids ensures only when its query returned a table. For
    ''' example, "parent_id IS NULL" returns the top-level rows.
    ''' </summary>
    Private Function ff_GridSource(pFilter As String, pOption As Int16) As DataTable
        Dim dtbl As New DataTable
        Dim rows() As DataRow
        If pOption = 0 Then
            dtbl = DirectCast(ViewState("PhaseTable"), DataTable).Clone
            rows = DirectCast(ViewState("PhaseTable"), DataTable).Select(pFilter, "sort_order")
        Else
            dtbl = DirectCast(ViewState("JobCodeTable"), DataTable).Clone
            rows = DirectCast(ViewState("JobCodeTable"), DataTable).Select(pFilter, "sort_order")
        End If

        For Each row As DataRow In rows
            ' ImportRow copies each row into the clone, so binding never touches the stored table.
            dtbl.ImportRow(row)
        Next row
        Return dtbl
    End Function

    ''' <summary>
    ''' Handler for the outermost job code grid. The child grid id is always grdprojectjobcode1.
    ''' Percent labels are reformatted only when their text contains "%", so other text passes
    ''' through unchanged.
    ''' </summary>
    Private Sub grdprojectjobcode_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles grdprojectjobcode.RowDataBound
        Dim row As GridViewRow = e.Row
        If row.DataItem IsNot Nothing Then
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                Dim grid As GridView
                grid = row.FindControl("grdprojectjobcode1")
                grid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'", 1)
                grid.DataBind()
            End If
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim lbl As Label = TryCast(e.Row.FindControl("lblJCActPercent"), Label)
                If lbl.Text.Contains("%") Then
                    lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)

                End If
                lbl = TryCast(e.Row.FindControl("lblInvPercent"), Label)
                If lbl.Text.Contains("%") Then
                    lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nested job code handler. It derives the next grid id the same way as
    ''' ProjectPhaseGrdN_RowBound, and filters children by project_job_code_id from the job code
    ''' table.
    ''' </summary>
    Protected Sub JobCodeGrdN_RowBound(sender As Object, e As GridViewRowEventArgs)
        Dim row As GridViewRow = e.Row
        If row.DataItem IsNot Nothing Then
            Dim grid As GridView
            Dim gridID As String = CType(sender, GridView).ID
            Dim lastchar As String = gridID.Substring(gridID.Length - 1, 1)
            gridID = gridID.Replace(lastchar, lastchar + 1)
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                grid = row.FindControl(gridID)
                grid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'", 1)
                grid.DataBind()
            End If
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim lbl As Label = TryCast(e.Row.FindControl("lblJCActPercent"), Label)
                If lbl.Text.Contains("%") Then
                    lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                End If
                lbl = TryCast(e.Row.FindControl("lblInvPercent"), Label)
                If lbl.Text.Contains("%") Then
                    lbl.Text = If(lbl.Text.Length > 2, TypeHelper.TruncateString(Math.Round(New Decimal(CInt(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString.Trim)), MidpointRounding.AwayFromZero), 3, True) + " %", lbl.Text)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' For each listed column, fp_CheckTableCalcs replaces parent values with the sum of their
    ''' children. The row loop then recomputes ActPerc for rows with children and InvPerc for every
    ''' row as ratios of the rolled-up amounts. Any exception is swallowed, leaving the table partly
    ''' updated.
    ''' </summary>
    Private Sub fp_VerifyColSums(ByRef _tbl As DataTable)
        ' ActPerc and InvPerc are first rolled up as sums. The loop below overwrites them with
        ' ratios only where the budget is numeric and nonzero, so a parent with zero budget keeps
        ' the summed child percentages. Budget columns are not rolled up.
        Dim sumCols() As String = {"BasicHours", "ActRate", "ActFeeExp", "InvFeeExp", "InvHRFee", "InvPerc", "ActPerc", "InvRem"}
        Try
            For Each _col As String In sumCols
                Call fp_CheckTableCalcs(_tbl, _col)
            Next
            For Each _row As DataRow In _tbl.Rows
                If _row("node_has_children").ToString = "1" Then
                    ' Hourly phases are measured against BudHourlyFee and all others against
                    ' BudFeeExp, matching the choice made in the phase query.
                    Dim budCol As String = If(_row("flag_hourly_fee").ToString = "1", "BudHourlyFee", "BudFeeExp")
                    If IsNumeric(_row(budCol).ToString) And IsNumeric(_row("ActFeeExp").ToString) Then
                        ' For example, a rolled-up ActFeeExp of 300 on a BudFeeExp of 1200 gives
                        ' ActPerc 0.25.
                        If CDbl(_row(budCol).ToString) <> 0 Then _row("ActPerc") = _row("ActFeeExp") / _row(budCol)
                    End If
                End If
                'fee calcs
                If _row("flag_hourly_fee").ToString = "1" Then
                    ' The invoiced share uses InvHRFee for hourly phases and InvFeeExp for fixed
                    ' ones. Both sides must be numeric, which DBNull text is not.
                    If IsNumeric(_row("BudHourlyFee").ToString) And IsNumeric(_row("InvHRFee").ToString) Then
                        If CDbl(_row("BudHourlyFee").ToString) <> 0 Then _row("InvPerc") = _row("InvHRFee") / _row("BudHourlyFee")
                    End If
                Else
                    If IsNumeric(_row("BudFeeExp").ToString) And IsNumeric(_row("InvFeeExp").ToString) Then
                        If CDbl(_row("BudFeeExp").ToString) <> 0 Then _row("InvPerc") = _row("InvFeeExp") / _row("BudFeeExp")
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Job code version of the roll-up. It also rolls up clc_budget_fees, but the ratios divide by
    ''' budget_fees, which is not rolled up. Exceptions are swallowed as in the phase version.
    ''' </summary>
    Private Sub fp_VerifyColSumsAdditional(ByRef _tbl As DataTable)
        Dim sumCols() As String = {"AddHours", "ActRate", "FeeExp", "clc_budget_fees", "InvFee", "InvPct", "ActPerc", "InvRem"}
        Try
            For Each _col As String In sumCols
                Call fp_CheckTableCalcs(_tbl, _col, True)
            Next
            For Each _row As DataRow In _tbl.Rows
                If _row("node_has_children").ToString = "1" Then
                    If IsNumeric(_row("budget_fees").ToString) And IsNumeric(_row("clc_budget_fees").ToString) Then
                        ' For a parent job code, ActPerc becomes the rolled-up FeeExp over the
                        ' row's own budget_fees. For example, 200 over 800 gives 0.25.
                        If CDbl(_row("budget_fees").ToString) <> 0 Then _row("ActPerc") = _row("FeeExp") / _row("budget_fees")
                    End If
                End If
                If IsNumeric(_row("budget_fees").ToString) And IsNumeric(_row("InvFee").ToString) Then
                    ' InvPct is recomputed for every row whose budget_fees is numeric and nonzero.
                    If CDbl(_row("budget_fees").ToString) <> 0 Then _row("InvPct") = _row("InvFee") / _row("budget_fees")
                End If

            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Takes leaf rows that have a parent. For each distinct parent, it sums the column over all
    ''' rows naming that parent and writes the sum into the parent row, matched by
    ''' project_job_code_id when isAdditional is set and by project_phase_id otherwise.
    ''' fp_UpdateParents then carries sums further up. For example, children of 100 and 50 give
    ''' their parent 150.
    ''' </summary>
    Private Sub fp_CheckTableCalcs(ByRef _tbl As DataTable, sColName As String, Optional isAdditional As Boolean = False)
        Dim aParents As New List(Of String)
        Dim _sum As String
        Try
            ' Leaves are rows whose node_has_children is null or 0. Top-level leaves have a null
            ' parent_id, and a comparison with null is never true in a DataTable filter, so they
            ' are excluded.
            Dim _rows() As DataRow = _tbl.Select("(node_has_children IS NULL OR node_has_children = 0) AND (parent_id IS NOT NULL OR parent_id <> '')")
            If _rows.Length > 0 Then
                For Each _row As DataRow In _rows
                    ' aParents keeps each parent from being summed more than once when it has
                    ' several leaves.
                    If Not aParents.Contains(_row("parent_id").ToString) Then
                        aParents.Add(_row("parent_id").ToString)
                        _sum = _tbl.Compute("SUM(" & sColName & ")", "parent_id='" & _row("parent_id").ToString & "'").ToString
                        ' Compute returns DBNull when every child value is null, and its empty
                        ' text fails IsNumeric, so the parent keeps its own value. A sum is
                        ' written as text and converted by the column's type.
                        If IsNumeric(_sum) Then
                            If isAdditional Then
                                ' Select(...)(0) needs the parent row to be present in the table.
                                ' If it is missing, the IndexOutOfRange is caught below and ends
                                ' the roll-up for this column.
                                _tbl.Select("project_job_code_id='" & _row("parent_id").ToString & "'")(0)(sColName) = _sum
                            Else
                                _tbl.Select("project_phase_id='" & _row("parent_id").ToString & "'")(0)(sColName) = _sum
                            End If
                        End If
                    End If
                Next
                If isAdditional Then
                    Call fp_UpdateParents(_tbl, aParents, sColName, True)
                Else
                    Call fp_UpdateParents(_tbl, aParents, sColName)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Moves sums up one tier per call. For each row id, it finds that row, then a row sharing its
    ''' parent_id, whose parent_id is the grandparent. It sums the grandparent's children into the
    ''' grandparent and recurses with the grandparents it collected. For example, with a grandchild
    ''' under a child under a phase, fp_CheckTableCalcs fills the child and this fills the phase.
    ''' </summary>
    Private Sub fp_UpdateParents(ByRef _tbl As DataTable, pParents As List(Of String), sColName As String, Optional isAdditional As Boolean = False)
        Dim aParents As New List(Of String)
        Dim _sum As String
        Dim curTier() As DataRow
        Dim parentTier() As DataRow
        Dim parentRow As DataRow
        Try
            For _i As Integer = 0 To pParents.Count - 1
                If isAdditional Then
                    curTier = _tbl.Select("project_job_code_id = '" & pParents(_i) & "'")
                Else
                    curTier = _tbl.Select("project_phase_id = '" & pParents(_i) & "'")
                End If
                ' parentTier holds the rows sharing the current row's parent_id. For a top-level
                ' row that text is empty, and no row with a null parent_id matches "parent_id =
                ' ''", so the chain stops there.
                parentTier = If(curTier.Length > 0, _tbl.Select("parent_id = '" & curTier(0)("parent_id").ToString & "'"), New DataRow() {})
                If parentTier.Length > 0 Then
                    parentRow = parentTier(0)
                    If Not aParents.Contains(parentRow("parent_id").ToString) Then
                        aParents.Add(parentRow("parent_id").ToString)
                        ' The grandparent's total is taken over all its direct children, so
                        ' siblings summed in earlier steps are included.
                        _sum = _tbl.Compute("SUM(" & sColName & ")", "parent_id='" & parentRow("parent_id").ToString & "'").ToString
                        If IsNumeric(_sum) Then
                            If isAdditional Then
                                _tbl.Select("project_job_code_id='" & parentRow("parent_id").ToString & "'")(0)(sColName) = _sum
                            Else
                                _tbl.Select("project_phase_id='" & parentRow("parent_id").ToString & "'")(0)(sColName) = _sum
                            End If
                        End If
                    End If
                End If
            Next
            ' Recursion ends once a tier produces no new grandparents, which happens after the
            ' top-level rows are reached.
            If aParents.Count > 0 Then
                If isAdditional Then
                    Call fp_UpdateParents(_tbl, aParents, sColName, True)
                Else
                    Call fp_UpdateParents(_tbl, aParents, sColName)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Prints the "Project Summary" report with the trimmed project id as its only parameter. An
    ''' empty return from PrintReport counts as success. If the session then holds the report
    ''' document under "ReportDocument_Project Summary", a script opens the report center in a new
    ''' window with the URL-encoded session key.
    ''' </summary>
    Private Sub rptProjectSummary_Click(sender As Object, e As EventArgs) Handles rptProjectSummary.Click

        Try
            Dim reportName As String = "Project Summary"
            Dim params(0) As String
            Dim sessionName = "ReportDocument_" & reportName
            params(0) = Session("pid").ToString.TrimEnd
            Dim CellValue As String
            If report.PrintReport(reportName, 0, CellValue, Nothing, Nothing, params, False, Nothing, "") = String.Empty Then
                If Not (Session(sessionName) Is Nothing) Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" + Server.UrlEncode(sessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
            ' Refills the grids and totals, because on postbacks the total fields start at zero
            ' and only lf_fillGrids sets them.
            lf_fillGrids()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves the posted invoice and cutoff dates as settings, reloads them into the text boxes, and
    ''' asks Invoice.gf_GenerateInvoice for a draft. The results "4" to "7" show a dialog through
    ''' the client-side sDialog value and keep the create link. Any other non-empty result is
    ''' treated as the new invoice id, and an empty result changes nothing.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnContinue.Click
        Try
            gf_WriteSettings("", "INVOICEDATE", gf_ConvertToSystemDate(hdninvoicedate.Value))
            gf_WriteSettings("", "CUTOFENDDATE", gf_ConvertToSystemDate(hdncutofenddate.Value))
            ' A blank start date is stored as blank rather than passed through date conversion,
            ' which would fail on empty text.
            If (hdncutofstartdate.Value <> "") Then
                gf_WriteSettings("", "CUTOFSTARTDATE", gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If
            ' fp_fillDates runs first so the text boxes read below hold the values just saved, in
            ' the culture's date format.
            Call fp_fillDates()
            Dim cutofstartdate As Date
            Dim cutofendnewdate As Date
            Dim invoiceid As String
            If (cutofstartdateTxt.Text <> "") Then
                cutofstartdate = gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            Else
                ' A blank start falls back to the fixed earliest date given here, and a blank end
                ' (below) falls back to today.
                cutofstartdate = "01/01/2000"
            End If
            If (cutofenddateTxt.Text <> "") Then
                cutofendnewdate = gf_ConvertToSystemDate(cutofenddateTxt.Text)
            Else
                cutofendnewdate = Today.Date
            End If
            ' hdnPermitted must hold text that Convert.ToBoolean accepts ("True" or "False").
            ' Other text throws and ends in the error alert.
            invoiceid = Invoice.gf_GenerateInvoice(Session("Pid").ToString, Me, gf_ConvertToSystemDate(hdninvoicedate.Value), cutofstartdate, cutofendnewdate, False, True, Convert.ToBoolean(hdnPermitted.Value), hdnCustInvNo.Value)
            Select Case invoiceid
                Case "4" ' The user does not have permissions to add phases to invoice.
                    ' Each refusal code sets sDialog for the page script, restores the create-only
                    ' link state, and exits before the dates are refreshed.
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                    lnkDeleteDraft.Visible = False
                    lnkFinDraft.Visible = False
                    lnkCreateInv.Visible = True
                    Exit Sub
                Case "5" ' The user does not have permissions to remove phases from Invoice.
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                    lnkDeleteDraft.Visible = False
                    lnkFinDraft.Visible = False
                    lnkCreateInv.Visible = True
                    Exit Sub
                Case "6" ' The selected entries include phases with unsaved entries (New, Edited or Deleted).
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                    lnkDeleteDraft.Visible = False
                    lnkFinDraft.Visible = False
                    lnkCreateInv.Visible = True
                    Exit Sub
                Case "7" 'no selected entries for invoice.
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                    lnkDeleteDraft.Visible = False
                    lnkFinDraft.Visible = False
                    lnkCreateInv.Visible = True
                    Exit Sub
                Case Is <> ""
                    ' On success the custom invoice number is cleared, the draft links replace the
                    ' create link, and the invoice is previewed. hdnPermitted returns to "False",
                    ' so the next request starts without that permission flag unless the page sets
                    ' it again.
                    hdnCustInvNo.Value = ""
                    lnkCreateInv.Visible = False
                    lnkDeleteDraft.Visible = True
                    lnkFinDraft.Visible = True
                    Invoice.gf_PreviewInvoice(invoiceid, False, "", False, False)
                    hdnChkPreview.Value = ""
                    hdnPermitted.Value = "False"
            End Select

            Call fp_fillDates()
        Catch ex As Exception
            ' The failure is traced and an alert is registered. Link visibility keeps whatever
            ' state it had before the error.
            Me.Trace.Write(ex.ToString)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "InvErr", "alert('The invoice could not be created.');", True)
        End Try
    End Sub 'btnGenerateInvoice_Click
    ''' <summary>
    ''' The value passed as invoiceid is the project id from Session("pid"), normalized through
    ''' Guid.Parse. On success, the project's retainer and balance figures are read back and saved
    ''' with Update_project for the returned project row and for the session project. The client
    ''' billing color is refreshed and the create link returns. On failure, the draft links stay.
    ''' The dates are reloaded either way.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean

        Dim invoiceid As String = System.Guid.Parse(Session("pid")).ToString
        Dim errmsg As String = ""
        If Invoice.finalizeInvoice(invoiceid, errmsg) = True Then
            ' update the retainer balance
            Dim tblproj = New DataTable
            tblproj = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString), 1, Session("pid").ToString)
            ' Balances are copied only when the lookup returned at least one row. Decimal.Parse
            ' throws if a balance cell holds no number.
            If Not tblproj Is Nothing AndAlso tblproj.Rows.Count > 0 Then
                Dim obj As Project = New Project
                obj.clc_project_retainer_balance = Decimal.Parse(tblproj.Rows(0)("clc_project_retainer_balance"))
                obj.clc_t_project_balance = Decimal.Parse(tblproj.Rows(0)("clc_t_project_balance"))
                obj.Update_project(Guid.Parse(tblproj.Rows(0)("project_id").ToString), False)
                obj.Update_project(Guid.Parse(Session("pid")), False)
            End If

            ' update once the invoice is finalized.
            Contact.gf_BillingColor(Session("clientid").ToString)
            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False
        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True
        End If

        Call fp_fillDates()
    End Function
    ''' <summary>
    ''' Finds a draft invoice for the project and deletes the first one returned. dlt_result starts
    ''' as True, so when no draft exists the links still return to the create-only state. The reader
    ''' is closed in Finally, and other errors are swallowed.
    ''' </summary>
    Private Sub fp_deleteDraft()
        Dim _SQL As String
        Dim _cmd As SQLNative
        Dim myReader As SqlDataReader
        Dim dlt_result As Boolean
        _cmd = New SQLNative
        dlt_result = True
        Dim invoiceid As String

        Try
            _SQL = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & lf_SqlText(Session("pid")) & "' AND flag_draft = 1"
            myReader = _cmd.ExecuteSqlReader(_SQL)

            If (myReader.HasRows) Then

                myReader.Read()
                ' Only the first returned row is used. Its invoice_id, together with the project
                ' and the session's gs_ol_client value, is passed to Invoice.deleteAnyInvoice.
                invoiceid = myReader.Item(0).ToString
                dlt_result = Invoice.deleteAnyInvoice(invoiceid, Session("pid").ToString, Session("gs_ol_client").ToString, True)
            End If
            If (dlt_result = True) Then

                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If
            Call fp_fillDates()
        Catch ex As Exception

        Finally
            myReader.Close()

        End Try
    End Sub 'Private fp_deleteDraft 
    ''' <summary>
    ''' Reads the three stored dates, formats them with the culture date format, and writes each to
    ''' both its hidden field and its text box, so the client script and the server read the same
    ''' values. Every invoice action calls it to keep the dates in step with the settings.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim invoicedate As String
        Dim cutofendnewdate As String
        Dim cutofstartdate As String
        invoicedate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "INVOICEDATE", "", "String"))
        cutofendnewdate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFENDDATE", "", "String"))
        cutofstartdate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFSTARTDATE", "", "String"))
        hdncutofenddate.Value = cutofendnewdate
        hdninvoicedate.Value = invoicedate
        invoicedateTxt.Text = invoicedate
        cutofenddateTxt.Text = cutofendnewdate
        hdncutofstartdate.Value = cutofstartdate
        cutofstartdateTxt.Text = cutofstartdate
    End Sub
End Class 'ProjectSummary

' Shows one project's performance: a header with the project number, name and billing client, two
' tree-shaped grids with hours, cost, billed and remaining amounts, and a profit summary in
' accrued or cash mode. On the first load only, Page_Load fills the header, loads dtBasic (phases,
' timed through capped job codes) and dtAddl (uncapped job codes), rolls leaf figures up into
' parent rows and binds the top-level rows. The RowDataBound handlers then bind each parent row's
' nested grid from those same in-memory tables through ff_GridSource. Every query is built as text
' with Session("pid") quoted by lf_SqlText and runs on the SqlConnection held in
' Session("cnGlobal"). The radio buttons rerun only the summary, and refresh records the chosen
' mode in Session("radioAccured").
Imports System.Web
Imports System.Web.UI.WebControls

Public Class ProjectPerformance
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Per-request tables with one row per phase (dtBasic) or job code (dtAddl). They are filled
    ''' only on the first load, and ff_GridSource and the row handlers read them during the DataBind
    ''' calls of that same request.
    ''' </summary>
    Dim dtBasic As New DataTable
    Dim dtAddl As New DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session's stored ID no longer matches the current session, the timeout message
        ' is written and the response ends here, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        hdnAOMode.Value = Session("Mode")
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The tables and grids are built only here, so dtBasic and dtAddl stay empty on postbacks.
        If Not Page.IsPostBack Then
            ' With no stored choice, accrued mode (1) is the default.
            If Session("radioAccured") Is Nothing Then Session("radioAccured") = 1
            fp_FillQuickViewData()
            fp_BindBasicQVGrid()
            fp_BindAddlQVGrid()

            ' Must come after the grids are bound. It picks the summary mode from the radio
            ' button's state, not from the session value set above.
            refresh()

        End If

    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, and each single quote is doubled so the
    ''' value can sit inside a quoted SQL literal: O'Brien becomes O''Brien.
    ''' </summary>
    Private Function lf_SqlText(ByVal value As Object) As String
        Return CStr(value & "").Replace("'", "''")
    End Function

    Private Sub fp_FillQuickViewData()
        Dim strInput As String
        Dim tblQuickview As New DataTable
        ' The left join keeps the project row even when it has no billing contact, in which case
        ' contact_name and contact_id come back null.
        strInput = "SELECT p.project_number,p.project_name,c.contact_id,c.contact_name " &
            "FROM project p " &
            "LEFT JOIN contact c ON p.contact_id=c.contact_id " &
            "WHERE p.project_id='" &
            lf_SqlText(Session.Item("pid").ToString) & "';"

        tblQuickview = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInput)

        ' With no matching project, the header controls keep whatever they already hold.
        If tblQuickview.Rows.Count > 0 Then
            txtProjNo.Text = CStr(tblQuickview.Rows(0)("project_number"))
            txtProjName.Text = CStr(tblQuickview.Rows(0)("project_name"))
            txtBillingClient.Text = If(Not IsDBNull(tblQuickview.Rows(0)("contact_name")), tblQuickview.Rows(0)("contact_name"), "")
            ' The link changes the location of the window two frames up. A null contact_id becomes
            ' an empty ContactId.
            lnkBillingClient.Attributes.Add("onclick", "javascript: parent.parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" + tblQuickview.Rows(0)("contact_id").ToString() + "'; return false;")
        End If
    End Sub

    ''' <summary>
    ''' Loads per-phase figures into dtBasic, fills the basic totals, replaces each parent phase's
    ''' figures with sums over its leaf phases, and binds the top-level phases.
    ''' </summary>
    Private Sub fp_BindBasicQVGrid()
        'BasicServices
        Dim sqlStr As String = "WITH FindParent ([project_phase_id], [parent_id], pid) AS " +
                "( SELECT a.[project_phase_id], a.[parent_id], a.[project_phase_id] as pid " +
                "FROM project_phase a LEFT JOIN project_phase b" & vbTab & "ON a.project_phase_id=b.parent_id " +
                "UNION ALL " +
                "SELECT c.[project_phase_id], c.[parent_id], pid " +
                "FROM project_phase AS c INNER JOIN FindParent AS d ON c.[project_phase_id] = d.[parent_id] ) " +
                "SELECT * " +
                "FROM FindParent INNER JOIN ( SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([aHours]),0),0) AS TotalHours, " +
                "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, " +
                "Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  " +
                "CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, " +
                "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  " +
                "CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE " +
                "CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining FROM Project_Phase P "
        ' Time counts only job codes with Flag_Cap=1 and entries whose completion_image does not
        ' contain INCOMPLETE in any letter case. aHours keeps only slip type 1, while Hours sums
        ' every slip type.
        sqlStr += "LEFT JOIN  (SELECT phase_id, SUm(cost_rate* hours) as CostAmt,Sum(TE.hours) as hours, SUM(CASE WHEN slip_type_id = 1 THEN hours ELSE 0 END) as aHours FROM (SELECT  hours,job_code_id,phase_id,completion_image,cost_rate,slip_type_id   " +
                "FROM Time_Expense WHERE Project_ID = '" & lf_SqlText(Session.Item("pid")) & "') TE INNER JOIN "
        sqlStr += "Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1 " +
                " AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE ON TE.Phase_id=P.Project_Phase_ID "
        ' Only non-draft invoices count. Joining line items repeats each phase row once per line
        ' item, so per-phase values are taken with MAX while invoice amounts are added with SUM.
        sqlStr += "LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID " +
                "WHERE  P.project_id = '" & lf_SqlText(Session.Item("pid")) & "' "
        sqlStr += "GROUP BY P.Project_ID,P.Project_phase_id) E ON FindParent.pid= E.Project_phase_id  Where FindParent.Parent_id is not null"

        ' Used only for the parent roll-up below, where each row pairs a phase's figures with one
        ' link of its ancestor chain.
        Dim dtTE As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlStr)

        ' Same per-phase figures without the hierarchy, one row per phase. Here TotalHours comes
        ' from slip type 1 hours. OverBudgetedHours is 0 without a budget, else hours over budget
        ' floored at 0: 130 hours on a 100-hour budget gives 30, and 80 hours gives 0. Remaining
        ' is the hourly or fixed fee budget, chosen by Flag_hourly_fee, minus billed, or 0 with no
        ' budget: 5000 - 3200 = 1800.
        sqlStr = "SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([Hours]),0),0) AS TotalHours, " +
                "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, " +
                "Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  " +
                "CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, " +
                "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, " +
                "CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE " +
                "CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining "
        sqlStr += "FROM Project_Phase P LEFT JOIN  (SELECT phase_id, SUM(cost_rate* hours) as CostAmt,Sum(CASE WHEN slip_type_id = 1 THEN [hours] ELSE 0 END) as hours FROM (SELECT phase_id,hours,cost_rate,Job_code_id,completion_image,slip_type_id " +
                " FROM Time_Expense  WHERE project_id ='" & lf_SqlText(Session.Item("pid")) & "') TE "
        sqlStr += "INNER JOIN Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1 " +
                " AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE "
        sqlStr += "ON TE.Phase_id=P.Project_Phase_ID LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID "
        sqlStr += "WHERE P.project_id = '" & lf_SqlText(Session.Item("pid")) & "' GROUP BY P.Project_ID,P.Project_phase_id"
        sqlStr += " ORDER BY MAX(P.sort_order)"
        dtBasic = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlStr)

        ' Totals read leaf rows only, so the parent rows rewritten below neither change them nor
        ' get counted twice.
        lf_fillBasicServices(dtBasic, True)
        Dim drTEParent() As DataRow = dtBasic.Select("node_has_children=1")
        For i As Integer = 0 To drTEParent.Length - 1
            ' Compute returns DBNull when no leaf matches. Appending "" and applying Val turns
            ' that into 0.
            drTEParent(i)("clc_qv_cost") = Val(dtTE.Compute("SUM(clc_qv_cost)", "parent_id='" & drTEParent(i)("project_phase_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("clc_qv_billed") = Val(dtTE.Compute("SUM(clc_qv_billed)", "parent_id='" & drTEParent(i)("project_phase_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("clc_qv_remaining") = Val(dtTE.Compute("SUM(clc_qv_remaining)", "parent_id='" & drTEParent(i)("project_phase_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("TotalHours") = Val(dtTE.Compute("SUM(TotalHours)", "parent_id='" & drTEParent(i)("project_phase_id").ToString() & "'  AND node_has_children=0") & "")
            drTEParent(i)("BudgetedHours") = Val(dtTE.Compute("SUM(BudgetedHours)", "parent_id='" & drTEParent(i)("project_phase_id").ToString() & "'  AND node_has_children=0") & "")
            ' Recomputed from the rolled-up totals (children with 120 hours on 100 budgeted give
            ' 20). When not over budget, the row keeps the value it had from SQL.
            If (drTEParent(i)("TotalHours") - drTEParent(i)("BudgetedHours")) > 0 Then
                drTEParent(i)("OverBudgetedHours") = drTEParent(i)("TotalHours") - drTEParent(i)("BudgetedHours")
            End If
        Next
        ' Only top-level rows go to the outer grid, and each parent row's children are bound as
        ' that row is bound.
        gridBasicServices.DataSource = Me.ff_GridSource(True, "parent_id IS NULL")
        gridBasicServices.DataBind()
    End Sub
    ''' <summary>
    ''' Does for uncapped job codes (Flag_Cap=0) what fp_BindBasicQVGrid does for phases, filling
    ''' dtAddl and the additional-services grid.
    ''' </summary>
    Private Sub fp_BindAddlQVGrid()
        'Additional,Expense
        Dim sqlStr As String = "WITH FindParent ([project_Job_Code_id], [parent_id], pid) AS " +
                " ( SELECT a.[project_Job_Code_id], a.[parent_id], a.[project_Job_Code_id] as pid" +
                " FROM project_job_code a LEFT JOIN project_job_code b" & vbTab & "ON a.[project_Job_Code_id]=b.parent_id" +
                " UNION ALL" +
                "  SELECT c.[project_Job_Code_id], c.[parent_id], pid" +
                " FROM project_job_code AS c INNER JOIN FindParent AS d ON c.[project_Job_Code_id] = d.[parent_id] )" +
                " SELECT *" +
                " FROM FindParent   INNER JOIN (SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours," +
                "  MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, " +
                " ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE " +
                " CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, " +
                " SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, " +
                " CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining " +
                "  FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID AND TE.Slip_type_ID=1 LEFT JOIN (Select Project_JobCode_ID,SUM(Amount) as Amount " +
                " FROM Invoice_lineitems  Group By Project_jobcode_id) I  ON I.Project_JobCode_ID=P.Project_Job_Code_ID  WHERE P.Flag_Cap = 0 AND "
        sqlStr += "  P.project_id = '" & lf_SqlText(Session.Item("pid")) & "' GROUP BY P.Project_ID, P.Project_Job_Code_ID) Q"
        sqlStr = sqlStr + "  ON Q.project_job_code_id=FindParent.pid  WHERE FindParent.parent_id is not null"

        Dim dtTE As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlStr)

        ' Invoice amounts are pre-summed per job code in a subquery, so MAX(I.Amount) is that job
        ' code's whole billed amount, while hours and Hours*Cost_Rate are summed over the joined
        ' time slips. Unlike the phase query, this time is not filtered on completion_image.
        sqlStr = "SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours, MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,"
        sqlStr = sqlStr + "MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE "
        sqlStr = sqlStr + "CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sqlStr = sqlStr + "SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining  "
        sqlStr = sqlStr + "FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID AND TE.Slip_type_ID=1 LEFT JOIN "
        sqlStr = sqlStr + "(Select Project_JobCode_ID,SUM(Amount) as Amount FROM Invoice_lineitems  Group By Project_jobcode_id) I "
        sqlStr = sqlStr + " ON I.Project_JobCode_ID=P.Project_Job_Code_ID "
        ' Slip type 1 is matched in the join, so job codes with no slip of that type still
        ' appear, with zero hours.
        sqlStr += " WHERE P.Flag_Cap = 0 AND P.project_id = '" & lf_SqlText(Session.Item("pid")) & "' GROUP BY P.Project_ID, P.Project_Job_Code_ID "
        dtAddl = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlStr)

        ' Sums leaf rows only, as for the basic grid.
        lf_fillBasicServices(dtAddl, False)
        Dim drTEParent() As DataRow = dtAddl.Select("node_has_children=1")
        For i As Integer = 0 To drTEParent.Length - 1
            drTEParent(i)("clc_qv_cost") = Val(dtTE.Compute("SUM(clc_qv_cost)", "parent_id='" & drTEParent(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("clc_qv_billed") = Val(dtTE.Compute("SUM(clc_qv_billed)", "parent_id='" & drTEParent(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("clc_qv_remaining") = Val(dtTE.Compute("SUM(clc_qv_remaining)", "parent_id='" & drTEParent(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("TotalHours") = Val(dtTE.Compute("SUM(TotalHours)", "parent_id='" & drTEParent(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drTEParent(i)("BudgetedHours") = Val(dtTE.Compute("SUM(BudgetedHours)", "parent_id='" & drTEParent(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            ' Unlike the phase roll-up, the children's own OverBudgetedHours are added together:
            ' children over by 5 and 0 give the parent 5, even if their combined hours are within
            ' the combined budget.
            drTEParent(i)("OverBudgetedHours") = Val(dtTE.Compute("SUM(OverBudgetedHours)", "parent_id='" & drTEParent(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")

        Next
        gridAdditionalServices.DataSource = Me.ff_GridSource(False, "parent_id IS NULL")
        gridAdditionalServices.DataBind()

    End Sub

    ''' <summary>
    ''' serviceType True fills the basic labels, False the additional ones. Each label gets a sum
    ''' over leaf rows (node_has_children=0), and an empty table gives 0.
    ''' </summary>
    Public Sub lf_fillBasicServices(ByVal _tbl As DataTable, ByVal serviceType As Boolean)
        If serviceType Then
            lblBCostToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblBBilledToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblBTotalBilled.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        Else
            ' These labels receive the same cost, billed and remaining sums as the basic branch,
            ' in that order.
            lblATotTotalHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblATotBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblATotOverBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        End If


    End Sub

    ''' <summary>
    ''' Copies the rows of dtBasic or dtAddl that match a DataTable.Select filter into a new table
    ''' with the same columns, so binding a grid never touches the source tables.
    ''' </summary>
    Private Function ff_GridSource(ByVal pIsBasic As Boolean, ByVal pFilter As String) As DataTable

        Dim dtNew As New DataTable
        Dim drTemp() As DataRow
        Dim dr As DataRow

        If pIsBasic Then
            ' Clone copies only the schema. The rows are imported one by one below.
            dtNew = dtBasic.Clone
            drTemp = dtBasic.Select(pFilter)
        Else
            dtNew = dtAddl.Clone
            drTemp = dtAddl.Select(pFilter)

        End If

        For Each dr In drTemp
            dtNew.ImportRow(dr)
        Next

        Return dtNew

    End Function

    ''' <summary>
    ''' Binds the grid one level deeper for a phase row that has children. The sender's ID must end
    ''' in a digit, and the nested grid's ID is that ID with the digit raised by one.
    ''' </summary>
    Public Sub gridBasicServicesN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)

        If e.Row.DataItem IsNot Nothing Then

            Dim iGridID As String = DirectCast(sender, GridView).ID
            ' For "gridBasicServices1" the suffix is "1", and Replace yields "gridBasicServices2".
            ' Replace changes every occurrence of that digit in the ID, not just the last one.
            Dim iSuffix As String = iGridID.Substring(iGridID.Length - 1, 1)
            iGridID = iGridID.Replace(iSuffix, CDbl(iSuffix) + 1)

            ' Header and footer rows have no DataItem and are skipped above. Only rows marked as
            ' having children have a nested grid to fill.
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                Dim iGrid As GridView = CType(e.Row.FindControl(iGridID), GridView)
                iGrid.DataSource = Me.ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'")
                iGrid.DataBind()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as gridBasicServicesN_RowBound, but for job-code rows, filtering dtAddl by
    ''' project_job_code_id.
    ''' </summary>
    Public Sub gridAddlServicesN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)

        If e.Row.DataItem IsNot Nothing Then

            Dim iGridID As String = DirectCast(sender, GridView).ID
            Dim iSuffix As String = iGridID.Substring(iGridID.Length - 1, 1)
            iGridID = iGridID.Replace(iSuffix, CDbl(iSuffix) + 1)

            If e.Row.DataItem("node_has_children") & "" = "1" Then
                Dim iGrid As GridView = CType(e.Row.FindControl(iGridID), GridView)
                iGrid.DataSource = Me.ff_GridSource(False, "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString() & "'")
                iGrid.DataBind()
            End If
        End If

    End Sub

    ''' <summary>
    ''' DBNull and empty strings both give an empty ToString, so a missing sum or scalar becomes
    ''' Nothing, which as a Decimal is 0.
    ''' </summary>
    Private Function lf_convertoDecimal(fld As Object) As Decimal
        If String.IsNullOrEmpty(fld.ToString) Then
            Return Nothing
        Else
            Return Convert.ToDecimal(fld)
        End If
    End Function

    ''' <summary>
    ''' Applies currency formatting to the totals and summary amounts just before rendering.
    ''' txtProfitability is left out because it holds a percentage.
    ''' </summary>
    Private Sub ProjectPerformance_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, lblBBilledToDate, lblBCostToDate, lblBTotalBilled, lblATotBudHours, lblATotOverBudHours, lblATotTotalHours, txtTotalCostToDate, txtNetBillPlusMarkup, txtTotalAccuredProfit)
    End Sub

    ''' <summary>
    ''' Picks accrued or cash figures from the accrued radio button and stores the mode as 1 or 0 in
    ''' Session("radioAccured").
    ''' </summary>
    Private Sub refresh()

        If radioAccured.Checked Then

            fp_AccruedCalculations()
            Session("radioAccured") = 1
            Return
        End If
        fp_CashCalculations()
        Session("radioAccured") = 0

    End Sub

    ''' <summary>
    ''' Accrued mode: net billing is every invoice's amount minus both taxes, cost is rate times
    ''' hours of time entries not marked incomplete, profit is billing minus cost, and profitability
    ''' is 1 - cost / billing.
    ''' </summary>
    Private Sub fp_AccruedCalculations()

        Dim strSQL As String
        Dim dTotCostToDate As Double = 0
        Dim dTotAccuredProfit As Double

        Dim s = 1

        Dim sign = 1

        Dim isDivideByZero As Boolean = False
        Dim BillinPlusMarkup As Double
        Dim TotCostToDate As Double
        Dim dProfitability As Double
        Dim ds As DataTable

        ' No draft or job-code filter is applied here. An empty result gives a null sum, which is
        ' handled as 0 below.
        strSQL = "SELECT SUM(ISNULL(invoice_amount,0)) - SUM(ISNULL(tax_amount1, 0))- SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = '" & lf_SqlText(Session.Item("pid")) & "'"
        ds = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)

        If ds.Rows.Count > 0 AndAlso Not ds.Rows(0)("NetAccurued") Is DBNull.Value Then
            BillinPlusMarkup = ds.Rows(0)("NetAccurued")
        Else
            BillinPlusMarkup = 0
        End If

        strSQL = "select SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = '" & lf_SqlText(Session.Item("pid")) & "' AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%'"
        ds = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        If ds.Rows.Count > 0 AndAlso Not ds.Rows(0)(0) Is DBNull.Value Then
            TotCostToDate = ds.Rows(0)(0)
        Else
            TotCostToDate = 0
        End If

        ' For example, 10000 billed and 7500 cost give a profit of 2500.
        dTotAccuredProfit = BillinPlusMarkup - TotCostToDate

        If dTotAccuredProfit < 0 Then
            s = -1
        Else
            s = 1
        End If

        'Check for divide by zero
        If BillinPlusMarkup = 0 Then
            ' With no net billing, dProfitability keeps its default of 0, so 0% is shown.
            isDivideByZero = True
        Else
            If Not isDivideByZero Then

                ' With the numbers above, 1 - 7500 / 10000 = 0.25, shown as 25%.
                dProfitability = 1 - (TotCostToDate / BillinPlusMarkup)

                If (Not dProfitability) Then
                    sign = 1
                Else
                    isDivideByZero = False
                End If

            End If

        End If
        ' Math.Round without a mode rounds midpoints to the nearest even digit.
        txtTotalCostToDate.Text = Math.Round(TotCostToDate, 2)
        txtNetBillPlusMarkup.Text = Math.Round(BillinPlusMarkup, 2)
        txtTotalAccuredProfit.Text = Math.Round(dTotAccuredProfit, 2)
        txtProfitability.Text = Math.Round(dProfitability * 100, 2)
        txtProfitability.Text += "%"

    End Sub

    ''' <summary>
    ''' Cash mode: takes payments received instead of invoiced amounts, and subtracts the invoices'
    ''' total tax both from the profit and from the base of the profitability ratio.
    ''' </summary>
    Private Sub fp_CashCalculations()
        Dim strSQL As String
        Dim s As Double

        Dim isDivideByZero As Boolean = False
        Dim BillinPlusMarkup As Double
        Dim TotCostToDate As Double
        Dim dTotAccuredProfit As Double
        Dim dProfitability As Double
        Dim ds As DataTable
        Dim totPayment As Decimal

        ' Same cost-to-date query as accrued mode.
        strSQL = "SELECT SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = '" & lf_SqlText(Session.Item("pid")) & "' AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%'"
        ds = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)

        If ds.Rows.Count > 0 AndAlso Not ds.Rows(0)(0) Is DBNull.Value Then
            TotCostToDate = ds.Rows(0)(0)
        Else
            TotCostToDate = 0
        End If

        ' Payments and overpayments add, refunds subtract, and retainer items add only when the
        ' parent transaction is flagged as paid from retainer and the item is not a retainer
        ' refund. Other types give NULL, which SUM ignores. Each amount is rounded to 2 places
        ' before summing, and only rows with ol_client_id = 1 count.
        strSQL = " SELECT SUM ( ROUND( CASE WHEN T.trans_type = 'Payment' THEN T.amount WHEN T.trans_type = 'Overpayment' THEN T.amount WHEN T.trans_type = 'Refund' THEN T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1 " +
                 " AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL END ,2)) AS 'Payment' FROM  [transaction_items] T LEFT JOIN [transaction_table] t1 " +
                 "ON t.trans_id = t1.trans_id WHERE T.project_id = '" & lf_SqlText(Session.Item("pid").ToString()) & "' AND T.ol_client_id = 1 ;"

        ds = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        strSQL = "SELECT  SUM(ISNULL(tax_amount1, 0))+ SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = '" & lf_SqlText(Session.Item("pid")) & "'"
        ' This value is the invoices' total tax; appending "" makes a null result empty, which
        ' converts to 0.
        totPayment = lf_convertoDecimal(gf_ExecuteQueryScalar(strSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "")

        If ds.Rows.Count > 0 AndAlso Not ds.Rows(0)(0) Is DBNull.Value Then
            BillinPlusMarkup = ds.Rows(0)(0)
        Else
            BillinPlusMarkup = 0
        End If

        ' s flips the sign of profitability when net payments are negative.
        If BillinPlusMarkup < 0 Then
            s = -1
        Else
            s = 1
        End If

        ' For example, 11000 paid, 1000 tax and 7500 cost give a profit of 2500.
        dTotAccuredProfit = (BillinPlusMarkup - TotCostToDate - totPayment)

        'Check for divide by zero
        If BillinPlusMarkup = 0 Then
            ' With no payments, the ratio is set to 1 so the subtraction below gives 0%, and s is
            ' not applied.
            dProfitability = 1
            isDivideByZero = True
        Else
            ' With the numbers above, 7500 / (11000 - 1000) = 0.75, which becomes 25% after the
            ' next step.
            dProfitability = (TotCostToDate / (BillinPlusMarkup - totPayment))
        End If

        dProfitability = 1 - dProfitability

        If Not isDivideByZero Then
            dProfitability *= s
        Else
            isDivideByZero = False
        End If

        txtTotalCostToDate.Text = Math.Round(TotCostToDate, 2)
        txtNetBillPlusMarkup.Text = Math.Round(BillinPlusMarkup, 2)
        txtTotalAccuredProfit.Text = Math.Round(dTotAccuredProfit, 2)
        txtProfitability.Text = Math.Round(dProfitability * 100, 2)
        txtProfitability.Text += "%"


    End Sub

    ''' <summary>
    ''' Handles both radio buttons. Only the summary figures are recomputed, and the grids are not
    ''' rebound here.
    ''' </summary>
    Protected Sub radioAccured_CheckedChanged(sender As Object, e As EventArgs) Handles radioAccured.CheckedChanged, radioCash.CheckedChanged
        refresh()
    End Sub

    ''' <summary>
    ''' Fills the first nested level: the child grid in a parent phase row has the fixed ID
    ''' gridBasicServices1, and deeper levels are handled by gridBasicServicesN_RowBound.
    ''' </summary>
    Private Sub gridBasicServices_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridBasicServices.RowDataBound
        If e.Row.DataItem Is Nothing Then Exit Sub
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim gridDetail As GridView = CType(e.Row.FindControl("gridBasicServices1"), GridView)
            gridDetail.DataSource = Me.ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'")
            gridDetail.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Same first-level nesting for job codes, using the child grid gridAdditionalServices1 and
    ''' filtering by project_job_code_id.
    ''' </summary>
    Private Sub gridAdditionalServices_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridAdditionalServices.RowDataBound
        If e.Row.DataItem Is Nothing Then Exit Sub
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim gridDetail As GridView = CType(e.Row.FindControl("gridAdditionalServices1"), GridView)
            gridDetail.DataSource = Me.ff_GridSource(False, "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString() & "'")
            gridDetail.DataBind()
        End If
    End Sub
End Class

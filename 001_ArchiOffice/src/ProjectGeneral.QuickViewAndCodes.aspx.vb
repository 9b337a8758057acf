' Builds the project performance quick view: two grids of phase and job-code figures for hours,
' cost, billed and remaining amounts, plus totals labels, header details and cached code lists.
' Each grid binder runs a per-item query into a class-level table (dtBasic or dtAddl) and fills
' the totals labels from its leaf rows. It then overwrites each parent row with sums from a
' second, ancestor-chain query, and ff_GridSource copies only the top-level rows to the grid.
' Every project query is scoped by Session("pid") and runs on the connection in
' Session("cnGlobal"); several loaders swallow exceptions.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web


Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil; concatenating with an empty string turns Nothing into an empty string
    ''' first.
    ''' </summary>
    Private Function lf_SqlQuote(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

    'Project Quick view
    Private Sub fp_BindBasicQVGrid()
        ' The recursive CTE starts a row for every phase, carrying that phase's id as pid, then
        ' climbs parent links. FindParent therefore pairs each starting phase with itself and
        ' every ancestor, all tagged with the same pid.
        Dim _sql As String = "WITH FindParent ([project_phase_id], [parent_id], pid) AS "
        _sql = _sql & "( SELECT a.[project_phase_id], a.[parent_id], a.[project_phase_id] as pid "
        _sql = _sql & "FROM project_phase a LEFT JOIN project_phase b	ON a.project_phase_id=b.parent_id "
        _sql = _sql & "UNION ALL "
        _sql = _sql & "SELECT c.[project_phase_id], c.[parent_id], pid "
        _sql = _sql & "FROM project_phase AS c INNER JOIN FindParent AS d ON c.[project_phase_id] = d.[parent_id] ) "
        _sql = _sql & "SELECT * "
        ' Joining E on pid copies a phase's own figures onto every row of its ancestor chain. The
        ' later Compute calls can then filter on parent_id to collect figures from descendants.
        _sql = _sql & "FROM FindParent INNER JOIN ( SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([aHours]),0),0) AS TotalHours, "
        _sql = _sql & "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, "
        _sql = _sql & "Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  "
        ' Over-budget hours are zero when no budget is set, otherwise hours minus budget floored
        ' at zero. Example: 130 hours against 100 budgeted gives 30; 90 against 100 gives 0.
        _sql = _sql & "CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        ' Remaining fee uses the hourly budget when Flag_hourly_fee is 1 and the fixed budget
        ' otherwise. It is zero when that budget is zero, else budget minus billed. Example: fixed
        ' 5000 with 3200 billed gives 1800.
        _sql = _sql & "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  "
        _sql = _sql & "CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE "
        _sql = _sql & "CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining FROM Project_Phase P "

        ' Time figures are pre-aggregated to one row per phase, so the several invoice line rows
        ' joined per phase do not multiply them when read back with MAX, while SUM(I.Amount) adds
        ' those lines. Only job codes with Flag_Cap 1 count here.
        _sql += "LEFT JOIN  (SELECT phase_id, SUm(cost_rate* hours) as CostAmt,Sum(TE.hours) as hours, SUM(CASE WHEN slip_type_id = 1 THEN hours ELSE 0 END) as aHours FROM (SELECT  hours,job_code_id,phase_id,completion_image,cost_rate,slip_type_id   FROM Time_Expense WHERE Project_ID = '" & lf_SqlQuote(Session("pid")) & "') TE INNER JOIN "
        _sql += "Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1  AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE ON TE.Phase_id=P.Project_Phase_ID "
        ' Only invoices whose flag_draft is 0 or null contribute billed amounts.
        _sql += "LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID WHERE  P.project_id = '" & lf_SqlQuote(Session("pid")) & "' "
        ' Rows whose chain has reached a top-level phase are dropped, because a null parent_id
        ' could not match any parent filter.
        _sql += "GROUP BY P.Project_ID,P.Project_phase_id) E ON FindParent.pid= E.Project_phase_id  Where FindParent.Parent_id is not null"
        Dim _dtCostAmt As DataTable
        _dtCostAmt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
        ' Per-phase figures for the project, ordered by sort_order, become dtBasic. Parent rows
        ' are corrected by the loop below.
        _sql = "SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([Hours]),0),0) AS TotalHours, "
        _sql += "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, "
        _sql += "Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        _sql += "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, "
        _sql += "CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining "
        _sql += "FROM Project_Phase P LEFT JOIN  (SELECT phase_id, SUM(cost_rate* hours) as CostAmt,Sum(CASE WHEN slip_type_id = 1 THEN [hours] ELSE 0 END) as hours FROM (SELECT phase_id,hours,cost_rate,Job_code_id,completion_image,slip_type_id  FROM Time_Expense  WHERE project_id ='" & lf_SqlQuote(Session("pid")) & "') TE "
        _sql += "INNER JOIN Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1  AND completion_image NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE "
        _sql += "ON TE.Phase_id=P.Project_Phase_ID LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID "
        _sql += "WHERE P.project_id = '" & lf_SqlQuote(Session("pid")) & "' GROUP BY P.Project_ID,P.Project_phase_id"
        _sql = _sql & " ORDER BY MAX(P.sort_order)"
        dtBasic = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
        ' The labels sum only leaf rows, so the parent rewrites below cannot change them.
        Call lf_fillBasicServices(dtBasic, True)

        ' Each parent phase gets totals from dtCostAmt rows filtered by its id. Val of the Compute
        ' result concatenated with an empty string gives 0 when no row matches and Compute returns
        ' DBNull.
        Dim rowList() As DataRow = dtBasic.Select("node_has_children=1")
        For i As Integer = 0 To rowList.Length - 1
            ' Cost and billed sum every matching row, whereas remaining and hours below sum only
            ' leaf rows.
            rowList(i)("clc_qv_cost") = Val(_dtCostAmt.Compute("SUM(clc_qv_cost)", "parent_id='" & rowList(i)("project_phase_id").ToString & "'") & "")
            rowList(i)("clc_qv_billed") = Val(_dtCostAmt.Compute("SUM(clc_qv_billed)", "parent_id='" & rowList(i)("project_phase_id").ToString & "'") & "")
            rowList(i)("clc_qv_remaining") = Val(_dtCostAmt.Compute("SUM(clc_qv_remaining)", "parent_id='" & rowList(i)("project_phase_id").ToString & "' AND node_has_children=0") & "")

            rowList(i)("TotalHours") = Val(_dtCostAmt.Compute("SUM(TotalHours)", "parent_id='" & rowList(i)("project_phase_id").ToString & "'  AND node_has_children=0") & "")
            rowList(i)("BudgetedHours") = Val(_dtCostAmt.Compute("SUM(BudgetedHours)", "parent_id='" & rowList(i)("project_phase_id").ToString & "'  AND node_has_children=0") & "")
            ' Over-budget is recomputed only when positive. Example: 120 total against 100
            ' budgeted sets 20; otherwise the query's value stays.
            If rowList(i)("TotalHours") - rowList(i)("BudgetedHours") > 0 Then
                rowList(i)("OverBudgetedHours") = rowList(i)("TotalHours") - rowList(i)("BudgetedHours")
            End If
        Next
        gridBasicServices.DataSource = ff_GridSource(True, "parent_id IS NULL")
        gridBasicServices.DataBind()
    End Sub

    ''' <summary>
    ''' The flag picks the label set: True fills the basic-service labels and False the
    ''' additional-service ones. Each label gets one of three leaf-row sums.
    ''' </summary>
    Sub lf_fillBasicServices(ByVal _tbl As DataTable, ByVal serviceType As Boolean)
        If serviceType = True Then
            lblBCostToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblBBilledToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblBTotalBilled.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        Else
            lblATotTotalHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblATotBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblATotOverBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        End If
    End Sub
    ''' <summary>
    ''' Compute over no matching rows returns DBNull, whose text is empty, so such totals show 0
    ''' instead of failing conversion.
    ''' </summary>
    Private Function lf_convertoDecimal(ByVal fld) As Decimal
        If String.IsNullOrEmpty(fld.ToString) Then
            lf_convertoDecimal = 0
        Else
            lf_convertoDecimal = Convert.ToDecimal(fld)
        End If
    End Function

    ''' <summary>
    ''' Same two-query scheme as the phase grid, but over job codes with Flag_Cap 0 and their parent
    ''' links.
    ''' </summary>
    Private Sub fp_BindAddlQVGrid()
        Dim _sql As String = "WITH FindParent ([project_Job_Code_id], [parent_id], pid) AS "
        _sql += " ( SELECT a.[project_Job_Code_id], a.[parent_id], a.[project_Job_Code_id] as pid"
        _sql += " FROM project_job_code a LEFT JOIN project_job_code b	ON a.[project_Job_Code_id]=b.parent_id"
        _sql += " UNION ALL"
        _sql += "  SELECT c.[project_Job_Code_id], c.[parent_id], pid"
        _sql += " FROM project_job_code AS c INNER JOIN FindParent AS d ON c.[project_Job_Code_id] = d.[parent_id] )"
        _sql += " SELECT *"
        _sql += " FROM FindParent   INNER JOIN (SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours,"
        _sql += "  MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, "
        ' Unlike the phase query, over-budget here is zero when there are no hours, not when there
        ' is no budget.
        _sql += " ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE "
        _sql += " CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        _sql += " SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, "
        _sql += " CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining "
        ' Invoice amounts are pre-summed per job code, so MAX(I.Amount) reads that one total. Time
        ' entries join row by row and are added with SUM.
        _sql += "  FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID LEFT JOIN (Select Project_JobCode_ID,SUM(Amount) as Amount "
        _sql += " FROM Invoice_lineitems  Group By Project_jobcode_id) I  ON I.Project_JobCode_ID=P.Project_Job_Code_ID  WHERE P.Flag_Cap = 0 AND "
        _sql += "  P.project_id = '" & lf_SqlQuote(Session("pid")) & "' GROUP BY P.Project_ID, P.Project_Job_Code_ID) Q"
        _sql += "  ON Q.project_job_code_id=FindParent.pid  WHERE FindParent.parent_id is not null"
        Dim dtAddlCostAmount As DataTable
        dtAddlCostAmount = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
        _sql = "SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours, MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,"
        _sql += "MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        _sql += "SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining  "
        _sql += "FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID AND TE.Slip_type_ID=1 LEFT JOIN "
        _sql += "(Select Project_JobCode_ID,SUM(Amount) as Amount FROM Invoice_lineitems  Group By Project_jobcode_id) I "
        _sql += " ON I.Project_JobCode_ID=P.Project_Job_Code_ID "
        ' Slip type 1 is matched in the join, so job codes with no time entry of that type still
        ' appear, with zero hours.
        _sql += " WHERE P.Flag_Cap = 0 AND P.project_id = '" & lf_SqlQuote(Session("pid")) & "' GROUP BY P.Project_ID, P.Project_Job_Code_ID "
        ' Per-job-code figures become dtAddl, which ff_GridSource reads.
        dtAddl = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
        Call lf_fillBasicServices(dtAddl, False)

        ' Each parent job code takes every figure, over-budget included, as a sum over its leaf
        ' descendants. Example: children 5 and 0 hours over budget give the parent 5, even if
        ' another child is 10 under.
        Dim rowList() As DataRow = dtAddl.Select("node_has_children=1")
        For i As Integer = 0 To rowList.Length - 1
            rowList(i)("clc_qv_cost") = Val(dtAddlCostAmount.Compute("SUM(clc_qv_cost)", "parent_id='" & rowList(i)("project_job_code_id").ToString & "' AND node_has_children=0") & "")
            rowList(i)("clc_qv_billed") = Val(dtAddlCostAmount.Compute("SUM(clc_qv_billed)", "parent_id='" & rowList(i)("project_job_code_id").ToString & "' AND node_has_children=0") & "")
            rowList(i)("clc_qv_remaining") = Val(dtAddlCostAmount.Compute("SUM(clc_qv_remaining)", "parent_id='" & rowList(i)("project_job_code_id").ToString & "' AND node_has_children=0") & "")
            rowList(i)("TotalHours") = Val(dtAddlCostAmount.Compute("SUM(TotalHours)", "parent_id='" & rowList(i)("project_job_code_id").ToString & "' AND node_has_children=0") & "")
            rowList(i)("BudgetedHours") = Val(dtAddlCostAmount.Compute("SUM(BudgetedHours)", "parent_id='" & rowList(i)("project_job_code_id").ToString & "' AND node_has_children=0") & "")
            rowList(i)("OverBudgetedHours") = Val(dtAddlCostAmount.Compute("SUM(OverBudgetedHours)", "parent_id='" & rowList(i)("project_job_code_id").ToString & "' AND node_has_children=0") & "")
        Next
        gridAdditionalServices.DataSource = ff_GridSource(False, "parent_id IS NULL")
        gridAdditionalServices.DataBind()
    End Sub

    ''' <summary>
    ''' Clone copies only the schema, and ImportRow copies each selected row with its values. The
    ''' returned table holds just the rows matching the filter, while dtBasic and dtAddl keep the
    ''' full set.
    ''' </summary>
    Private Function ff_GridSource(ByVal pIsBasic As Boolean, ByVal pFilter As String) As DataTable
        Dim dtSource As New DataTable
        Dim drSelectedRows() As DataRow
        If pIsBasic = True Then
            dtSource = dtBasic.Clone
            drSelectedRows = dtBasic.Select(pFilter)
        Else
            dtSource = dtAddl.Clone
            drSelectedRows = dtAddl.Select(pFilter)
        End If
        For Each dr As DataRow In drSelectedRows
            dtSource.ImportRow(dr)
        Next
        Return dtSource
    End Function

    Private Sub _showHidePanels()
        ' A non-empty posted panel name is saved to session, and the session value is then copied
        ' back. So the posted choice wins, and otherwise the last saved panel is restored.
        If hdnPanelToShow.Value <> String.Empty Then Session("_currwindowGeneral") = hdnPanelToShow.Value 'Stores the current window
        If Session("_currwindowGeneral") IsNot Nothing Then hdnPanelToShow.Value = Session("_currwindowGeneral") 'Bring the panel from the current window


        ' An unrecognised or empty panel name falls back to the Info caption.
        Select Case hdnPanelToShow.Value
            Case "pnlInfo" : lblcurrentform.InnerHtml = "Info"
            Case "pnlMisc" : lblcurrentform.InnerHtml = "Misc"
            Case "pnlData" : lblcurrentform.InnerHtml = "Data"
            Case "pnlCharts" : lblcurrentform.InnerHtml = "Charts"
            Case "pnlSF330" : lblcurrentform.InnerHtml = "SF330"
            Case "pnlQuickview" : lblcurrentform.InnerHtml = "Performance"
            Case Else : lblcurrentform.InnerHtml = "Info"
        End Select
    End Sub

    ''' <summary>
    ''' Loads the header fields for the current project, with the left join keeping projects that
    ''' have no billing contact.
    ''' </summary>
    Private Sub fp_FillQuickViewData()
        Dim _sql As String = "SELECT p.project_number,p.project_name,c.contact_id,c.contact_name FROM project p LEFT JOIN contact c ON p.contact_id=c.contact_id WHERE p.project_id='" & lf_SqlQuote(Session("pid").ToString) & "';"
        Dim _dt As New DataTable
        _dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
        If _dt.Rows.Count > 0 Then
            txtProjNo.Text = _dt.Rows(0)("project_number")
            txtProjName.Text = _dt.Rows(0)("project_name")
            ' A missing contact name shows as an empty box rather than failing the assignment.
            txtBillingClient.Text = If(IsDBNull(_dt.Rows(0)("contact_name")) = False, _dt.Rows(0)("contact_name"), "")
            ' The link script moves the parent window to the contact edit page for this contact.
            ' Returning false stops the link's own postback.
            lnkBillingClient.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & _dt.Rows(0)("contact_id").ToString & "'; return false;")
        End If
    End Sub

    ''' <summary>
    ''' Caches four value lists in session, each as a single ID column of the form text, " |. ",
    ''' then the list value id, so the id can be split off the display text.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Try
            Session("Project_Function_Code") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [code]+': '+[description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=15;")
            Session("Project_Profile_Code") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [code]+': '+[description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=16;")
            Session("Project_Contacts") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=5;")

            Session("Project_Milestones") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=6;")

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_bindGridFunctionCode()
        Try
            Dim _pid As String = Session("pid").ToString
            ' Lists the project's function codes as "code: description", limited to value-list
            ' entries with vl_id 15 and to rows with a function code set.
            Dim _sql As String = "SELECT PFC.project_function_code_id,VLV.code +': '+ VLV.[description]as [description],VLV.vl_values_id FROM value_lists_values VLV INNER JOIN project_function_codes PFC"
            _sql = _sql & " ON PFC.function_code_id = VLV.vl_values_id WHERE VLV.vl_id='15' AND PFC.function_code_id IS NOT NULL"
            _sql = _sql & " AND PFC.project_id="
            _sql = _sql & "'" & lf_SqlQuote(_pid) & "' ;"
            gridFunctionCodes.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
            gridFunctionCodes.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_bindGridProfileCode()
        Try
            Dim _pid As String = Session("pid").ToString
            ' Unlike the function-code query, no vl_id filter is applied; the join on
            ' profile_code_id alone picks the list entries.
            Dim _sql As String = "SELECT PFC.project_profile_code_id,VLV.code +': '+ VLV.[description]as [description],VLV.vl_values_id FROM value_lists_values VLV INNER JOIN project_profile_code PFC"
            _sql = _sql & " ON PFC.profile_code_id = VLV.vl_values_id WHERE PFC.profile_code_id IS NOT NULL"
            _sql = _sql & " AND PFC.project_id="
            _sql = _sql & "'" & lf_SqlQuote(_pid) & "';"
            gridProfileCodes.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
            gridProfileCodes.DataBind()
        Catch ex As Exception
        End Try
    End Sub


#Region " calendar "

    Private Sub fp_fillDropDown()
        Try
            Dim _sql As String
            'contact Role type
            Dim _dt As New DataTable
            _sql = "SELECT description,vl_values_id FROM value_lists_values WHERE vl_id=5 "
            _dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
            ' A blank row with Guid.Empty as its id is put first so the dropdown offers an empty
            ' choice. Index 1 is vl_values_id and index 0 is description, by the select order.
            Dim _dr As DataRow = _dt.NewRow
            _dr(1) = Guid.Empty
            _dr(0) = ""
            _dt.Rows.InsertAt(_dr, 0)
            ' Kept in view state so it survives postbacks without querying again.
            ViewState("ContactRoleDataTable") = _dt

            'Event Status
            Dim _event_status As String() = New String() {" ", "Pending", "Achieved"}
            ' The first status is a single space, giving a blank first choice.
            ViewState("Event_staus") = _event_status
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class

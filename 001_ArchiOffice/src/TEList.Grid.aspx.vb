Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web

Partial Public Class TEList
    Inherits System.Web.UI.Page

#Region " Variables "



#End Region

#Region " Controls "

#End Region

#Region "SearchFunctionality"

    '----------------------------------------------------------------------------------------
    ' * Procedure:  BindGrid(findall, issorting)
    ' * Purpose:    Shows the amount of records on screen
    ' * Input:      findall: Search all criteria
    '              issorting: if has to be sorted
    '              pFind: If find icon in grid was clicked
    ' * Output:     None
    '----------------------------------------------------------------------------------------
    Private Sub BindGrid(Optional ByVal findall As Boolean = False, Optional ByVal issorting As Boolean = False,
                         Optional ByVal pFind As Boolean = False)
        Try
            ' The page size is taken from the rows dropdown's selected value and is also passed to
            ' every gf_BindGrid call below, so changing the dropdown
            ' (ddlrowsno_SelectedIndexChanged) and rebinding is enough to resize the grid.
            gridTE.PageSize = ddlrowsno.SelectedItem.Value
            ' The three mode flags are kept in hidden fields so that later postbacks, such as the
            ' delete and page-size handlers, can call BindGrid again in the same mode;
            ' lf_SetGlobalTEInfo and CalculateTotals also read hdnButtonFindAllValue.
            hdnButtonFindAllValue.Value = findall
            hdnButtonFindValue.Value = pFind
            hdnSortingValue.Value = issorting

            Dim sSQL As String = ""
            ' ANDCON marks where the WHERE clause goes, and each branch below replaces it with a
            ' filter or a blank. For slip_type_id 2, job_code_name comes from account_code and
            ' slip_type is 'Expense'; every other type is 'Time' and takes project_job_code. A
            ' null completion_image falls back to the incomplete-slip image.
            sSQL = "SELECT t.time_expense_id,t.invoice_id,t.invoiced_amount,t.description, t.slip_date," &
                   "t.charge_status_id,t.slip_type_id," &
                   " Project.project_number as clc_project_number, Project.project_name as clc_project_name, project_phase.phase_name as clc_display_phasename, " &
                   " CASE WHEN t.slip_type_id = 2 THEN account_code.Name ELSE project_job_code.job_code_name END as job_code_name," &
                   "case when project_task.task  is null then '' else project_task.task +'/' end +isnull(t.description,'') as clc_display_taskname ," &
                   " CASE WHEN t.slip_type_id = 2 THEN 'Expense' ELSE 'Time' END As slip_type, " &
                   " t.project_id,t.phase_id,t.job_code_id,t.task_id,t.user_id, " &
                   " t.hours, t.bill_rate, t.total, u.clc_user_name As UserName, isnull(t.completion_image, '../AO_Images/slip_incomplete.png') " &
                   " As clc_completion_image, '../TimeExpense/TimeAndExpense.aspx?id=' + " &
                   " convert(varchar(40), time_expense_id) As postbackURL, u.initials FROM " &
                   " time_expense t Left JOIN user_table u ON t.user_id = u.user_id left JOIN project_job_code " &
                   " ON t.job_code_id = project_job_code.project_job_code_id " &
                   " left join Project  " &
                   " on Project.project_id=t.project_id left join account_code on t.account_code_id=account_code.account_code_id left join project_phase on project_phase.project_phase_id=t.phase_id left join project_task on project_task.project_task_id=t.task_id  " &
                   " ANDCON "

            ' OrderBy is set by fp_getGridSortOrder, which gives "project_number ASC" when the
            ' user has no saved setting. Because it is appended after ANDCON, any filter put in
            ' place of ANDCON always comes before the sort.
            sSQL += " ORDER BY  " & ViewState.Item("OrderBy") & ""

            ' This invoice block is not part of the branch chain below, so one of those branches
            ' still runs afterwards. Since ANDCON is already replaced here, a later branch that
            ' replaces it leaves the invoice filter in place. Flag C keeps job codes whose
            ' flag_cap contains 1, N those containing 0, and R non-reimbursable expense slips.
            ' Quotes in invid are doubled.
            If Not Request.QueryString("requestFromInvoice") Is Nothing Then
                If Request.QueryString("flag") = "C" Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE project_job_code.flag_cap like '%1%' AND t.invoice_id='" & Request.QueryString("invid").Trim().Replace("'", "''") & "'")

                ElseIf Request.QueryString("flag") = "N" Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE project_job_code.flag_cap like '%0%' AND t.invoice_id='" & Request.QueryString("invid").Trim().Replace("'", "''") & "'")

                ElseIf Request.QueryString("flag") = "R" Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE slip_type_id=2 AND t.flag_reimbursable=0 AND t.invoice_id='" & Request.QueryString("invid").Trim().Replace("'", "''") & "'")
                ElseIf Not Request.QueryString("invid") Is Nothing Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE t.invoice_id='" & Request.QueryString("invid").Trim().Replace("'", "''") & "'")
                End If

                Call Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)

            End If
            If Session.Item("slipsid") IsNot Nothing Then
                If Session.Item("slipsid").ToString() = "''" Then
                    Session.Item("slipsid") = "'" & Guid.Empty.ToString() & "'"
                End If
            End If

            ' Find-all limits the query to the current user's slips unless the user has both the
            ' view_all and view_hours_all rights. Lacking either one is enough to apply the
            ' restriction.
            If findall = True Then
                If Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_all") OrElse Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_hours_all") Then
                    sSQL = sSQL.Replace("ANDCON", " Where t.user_id='" & Session("gs_user_id").ToString() & "'")

                Else
                    sSQL = sSQL.Replace("ANDCON", " ")
                End If

                ' The SQL is passed upper-cased, and the start index falls back to 1 when
                ' ViewState holds none.
                Call OptimizedGridLoading(gridTE, CInt(hdnPageSize.Value), sSQL.ToUpper(),
                                          If(Not Me.ViewState.Item("startIndex") = Nothing, Me.ViewState.Item("startIndex"), 1),
                                          hdnSelectedPage,
                                          hdnTotalRecords,
                                          Me.ViewState.Item("CreateOrLoadPage"), 10)
                ' Leaving the flag as Nothing sends the count section below to its last branch,
                ' which stores the SQL text without ORDER BY instead of a row count.
                Me.ViewState.Item("TotalRecordsFromDataTable") = Nothing
            ElseIf Me.Page.Request.QueryString("requestFromSearch") IsNot Nothing AndAlso
                    issorting = False And
                    pFind = False And
                  String.IsNullOrEmpty(Session.Item("IsUpdateSplitSlip")) Then

                ' Unlike the other calls, this one passes no SQL and False as the fourth argument.
                ' It runs only on a plain load from search: not sorting, not a quick find and with
                ' no split-slip update pending.
                Call Search.gf_BindGrid(Me, gridTE, "time_expense", False, String.Empty, gridTE.PageSize)
                ' The flag tells the count code below and lf_SetGlobalTEInfo that the grid holds a
                ' DataTable, so totals can be taken from its rows.
                Me.ViewState.Item("TotalRecordsFromDataTable") = True
            ElseIf Session.Item("slipsid") IsNot Nothing OrElse issorting = True Then
                ' Session slipsid is used directly as a comma-separated list of quoted ids, for
                ' example "'id1','id2'". When it is empty, no filter is applied. This branch is
                ' also taken when sorting without a slip list.
                Dim slips As String = Session.Item("slipsid")
                If Not String.IsNullOrEmpty(slips) Then
                    slips = " WHERE  time_expense_id in ( " & slips & ")"
                    sSQL = sSQL.Replace("ANDCON", slips)
                Else
                    sSQL = sSQL.Replace("ANDCON", " ")
                End If

                Call Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
                Me.ViewState.Item("TotalRecordsFromDataTable") = True
            ElseIf Session.Item("TeFilerBY") IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(Session.Item("TeFilerBY").ToString().Trim()) OrElse
                issorting = True Then
                Dim filterBy As String
                filterBy = Session.Item("TeFilerBY")
                If Not String.IsNullOrEmpty(filterBy) AndAlso
                    Not String.IsNullOrWhiteSpace(filterBy) Then

                    ' Sorting is already caught by the branch above, so this branch runs only for
                    ' a non-blank stored filter. Every "WHERE" is removed and Time_Expense. is
                    ' rewritten to the t alias. For example, "WHERE Time_Expense.user_id='x'"
                    ' becomes " WHERE   t.user_id='x'".
                    filterBy = filterBy.Replace("WHERE", "").Trim()
                    filterBy = filterBy.Replace("Time_Expense.", "t.").Trim()
                    filterBy = " WHERE   " & filterBy & ""
                    sSQL = sSQL.Replace("ANDCON", filterBy)

                    Call Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)


                Else
                    sSQL = sSQL.Replace("ANDCON", " ")

                    Call Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)

                End If
                Me.ViewState.Item("TotalRecordsFromDataTable") = True

            ElseIf pFind = True Then
                ' Quick search builds its own query from gs_SQL and gs_JoinSQL rather than sSQL,
                ' so neither the ANDCON filter nor OrderBy applies. The text typed in txtFind is
                ' matched against these columns.
                Dim searchFields() As String = {"Project.project_number", "Project.project_name", "project_phase.phase_name", "time_expense.clc_slip_code", "job_code_name", "project_task.task", "user_table.clc_user_name"}
                gridTE.DataSource() = gf_QuickSearchTable((gs_SQL + " time_expense " + gs_JoinSQL), " time_expense", searchFields, txtFind.Text.Trim)
                gridTE.DataBind()
                Me.ViewState.Item("TotalRecordsFromDataTable") = True
            Else

                ' The default view uses the same own-slips rule as find-all but binds through
                ' gf_BindGrid, so the grid holds a DataTable.
                If Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_all") OrElse Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_hours_all") Then
                    sSQL = sSQL.Replace("ANDCON", " Where t.user_id='" & Session("gs_user_id").ToString() & "'")

                Else
                    sSQL = sSQL.Replace("ANDCON", " ")
                End If
                Call Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
                Me.ViewState.Item("TotalRecordsFromDataTable") = True
            End If
            ViewState("sSQL") = sSQL

            ' In the first two branches the hidden field holds the bound table's row count.
            ' Otherwise it holds the query cut just before " ORDER ", which is also kept in
            ' Session ShowTotalRecordsSQL. Both forms are URL-encoded for the client.
            If Me.Page.Request.QueryString("requestFromSearch") IsNot Nothing AndAlso
                 issorting = False And
                 pFind = False And
                String.IsNullOrEmpty(Session.Item("IsUpdateSplitSlip")) AndAlso
                Not Me.ViewState.Item("TotalRecordsFromDataTable") = Nothing Then

                hdnShowTotalRecordsSQL.Value = CType(gridTE.DataSource(), DataTable).Rows.Count
                hdnShowTotalRecordsSQL.Value = HttpUtility.UrlEncode(hdnShowTotalRecordsSQL.Value)
            ElseIf Me.ViewState.Item("TotalRecordsFromDataTable") = True Then
                hdnShowTotalRecordsSQL.Value = CType(gridTE.DataSource(), DataTable).Rows.Count
                hdnShowTotalRecordsSQL.Value = HttpUtility.UrlEncode(hdnShowTotalRecordsSQL.Value)
            Else
                ' For example, "... WHERE t.user_id='u' ORDER BY project_number ASC" is stored as
                ' "... WHERE t.user_id='u'", since the search is made on the upper-cased copy but
                ' the cut is taken from sSQL itself.
                hdnShowTotalRecordsSQL.Value = sSQL.Substring(0, sSQL.ToUpper().IndexOf(" ORDER "))
                Session("ShowTotalRecordsSQL") = hdnShowTotalRecordsSQL.Value
                hdnShowTotalRecordsSQL.Value = HttpUtility.UrlEncode(hdnShowTotalRecordsSQL.Value)
            End If
            ' hndslipCount is read by fp_SetGridTotalRecords. It is 0 whenever the rows were not
            ' counted from a DataTable, as in find-all.
            hndslipCount.Value = If(Me.ViewState.Item("TotalRecordsFromDataTable") = True, CType(gridTE.DataSource(), DataTable).Rows.Count, 0)


            ' The bound table is shared through TEDataSource and Session TESource. It feeds the
            ' totals in lf_SetGlobalTEInfo and the session slip ids set from its time_expense_id
            ' column.
            Me.TEDataSource = CType(gridTE.DataSource(), DataTable)
            Session.Item("TESource") = TEDataSource
            lf_SetGlobalTEInfo(TEDataSource)
            Time_Expense.gf_SetSessionSlipsID(Me, TEDataSource, "time_expense_id", False, Nothing, Nothing)

            fp_SetGridTotalRecords()
        Catch ex As Exception
            ' Any failure while building or binding shows one generic alert, and the hidden fields
            ' and totals keep whatever values were set before the error.
            ClientScript.RegisterStartupScript(Me.GetType(), "BindGridError", "alert('Unable to load the time and expense slips. Please try again.');", True)
        Finally
            ' The flag is cleared on every exit, so it cannot carry into the next BindGrid call.
            ' lf_SetGlobalTEInfo reads it before this point.
            ViewState.Item("TotalRecordsFromDataTable") = Nothing
        End Try
    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' The three totals are reset to zero before anything else. For a non-empty table, the project,
    ''' user and phase fields are set from its rows. For a null or empty table, only hdnPhaseID
    ''' changes, to "MoreThanOne".
    ''' </summary>
    Public Sub lf_SetGlobalTEInfo(ByVal source As DataTable)

        time_agg_time_hours = New Decimal?(Decimal.Zero)

        time_agg_time_total = New Decimal?(Decimal.Zero)
        time_agg_exp_total = New Decimal?(Decimal.Zero)


        If source IsNot Nothing AndAlso source.Rows.Count > 0 Then

            Try

                Me.TEDataSource = source

                Dim slips As String = String.Join(",", source.AsEnumerable().Select(Function(row) ("'" & row.Item("time_expense_id").ToString() & "'")).ToArray())
                Dim projectIDList As List(Of Object)
                Dim phaseIDList As List(Of Object)
                Dim userIDList As List(Of Object)


                ' Totals are summed from the bound rows only when the page came from search
                ' without find-all, or a real session slip list is present, and the grid was bound
                ' as a DataTable. Every other case runs the database sums in CalculateTotals.
                If (Page.Request.QueryString("requestFromSearch") IsNot Nothing AndAlso
                    Not CType(hdnButtonFindAllValue.Value, Boolean)) OrElse
                   (Session.Item("slipsid") IsNot Nothing _
                    AndAlso Not Session.Item("slipsid").ToString().Contains(Guid.Empty.ToString())) Then
                    If ViewState.Item("TotalRecordsFromDataTable") = True Then


                        ' Select checks first that a row matches, because Compute over no rows
                        ' returns DBNull. DataTable comparisons ignore case by default, so 'time'
                        ' matches the 'Time' value from the query, and the expense sum covers
                        ' every other slip type.
                        time_agg_time_hours = New Decimal?(If(source.Select("hours IS NOT NULL AND slip_type = 'time'").Length > 0,
                                               Decimal.Parse(source.Compute("SUM(hours)", "hours IS NOT NULL AND slip_type = 'time'")),
                                                   Decimal.Zero))

                        time_agg_time_total = New Decimal?(If(source.Select("total IS NOT NULL AND slip_type = 'time'").Length > 0,
                                               Decimal.Parse(source.Compute("SUM(total)", "total IS NOT NULL AND slip_type = 'time'")),
                                                   Decimal.Zero))

                        time_agg_exp_total = New Decimal?(If(source.Select("total IS NOT NULL AND slip_type <> 'time'").Length > 0,
                                               Decimal.Parse(source.Compute("SUM(total)", "total IS NOT NULL AND slip_type <> 'time'")),
                                                   Decimal.Zero))
                    Else
                        CalculateTotals()
                    End If

                Else
                    CalculateTotals()
                End If

                ' A null id gives an empty string from ToString and is skipped. For example,
                ' project ids A, A, B and one null give two distinct ids, so hdnProjectID becomes
                ' "MoreThanOne".
                projectIDList = (From row In source.AsEnumerable() Where row.Item("project_id").ToString() <> String.Empty).Select(Function(row) (row.Item("project_id"))).Distinct().ToList()

                phaseIDList = (From row In source.AsEnumerable() Where row.Item("phase_id").ToString() <> String.Empty).Select(Function(row) (row.Item("phase_id"))).Distinct().ToList()

                userIDList = (From row In source.AsEnumerable() Where row.Item("user_id").ToString() <> String.Empty).Select(Function(row) (row.Item("user_id"))).Distinct().ToList()

                Session.Item("SLISPIDLIST") = slips

                If projectIDList IsNot Nothing Then
                    If projectIDList.Count > 1 Then
                        Me.hdnProjectID.Value = "MoreThanOne"
                    ElseIf projectIDList.Count = 1 Then
                        Me.hdnProjectID.Value = projectIDList(0).ToString()
                    Else
                        Me.hdnProjectID.Value = ""
                    End If
                Else
                    Me.hdnProjectID.Value = ""
                End If
                If userIDList IsNot Nothing Then
                    If userIDList.Count > 1 Then
                        Me.hdnGridUserCount.Value = "MoreThanOne"
                    ElseIf userIDList.Count = 1 Then
                        Me.hdnGridUserCount.Value = userIDList(0).ToString()
                    Else
                        Me.hdnGridUserCount.Value = ""
                    End If
                Else
                    Me.hdnGridUserCount.Value = ""
                End If


                If phaseIDList IsNot Nothing Then
                    If phaseIDList.Count > 1 Then
                        Me.hdnPhaseID.Value = "MoreThanOne"
                    ElseIf phaseIDList.Count = 1 Then
                        Me.hdnPhaseID.Value = phaseIDList(0).ToString()
                        ' newPhaseID is updated only when exactly one phase is present; otherwise
                        ' it keeps its earlier value.
                        Me.newPhaseID.Value = hdnPhaseID.Value
                    Else
                        Me.hdnPhaseID.Value = ""
                    End If
                Else
                    Me.hdnPhaseID.Value = ""
                End If
            Catch ex As Exception
                ' An error here marks the phase as "MoreThanOne" and leaves the project and user
                ' fields as they were set before the error.
                hdnPhaseID.Value = "MoreThanOne"
            End Try


        Else
            hdnPhaseID.Value = "MoreThanOne"

        End If

    End Sub

    '----------------------------------------------------------------------------------------
    ' * Procedure:  CalculateTotals
    ' * Purpose:    Calculates the time hours, time total and expense total
    ' * Input:      None
    '----------------------------------------------------------------------------------------
    Public Sub CalculateTotals()
        ' Time hours and time totals come from one query over slip type 1, and the expense total
        ' from a scalar query over type 2. Each value is rounded to 3 places away from zero.
        time_agg_time_hours = New Decimal?(Decimal.Zero)

        time_agg_time_total = New Decimal?(Decimal.Zero)
        time_agg_exp_total = New Decimal?(Decimal.Zero)


        Dim localSQL As String
        Dim whereSQL As String
        Dim resultTable As DataTable


        localSQL = "SELECT isnull(Sum(isnull(Hours,0)),0) as time_agg_time_hours," &
                   "Sum(isnull(total,0)) as time_agg_time_total " &
                   " FROM Time_Expense LEFT JOIN User_Table ON Time_Expense.user_id = User_Table.user_id" &
                   " LEFT JOIN project_phase pp ON time_expense.phase_id = pp.project_phase_id" &
                   " LEFT JOIN project_job_code pjc ON time_expense.job_code_id = pjc.project_job_code_id" &
                   " LEFT JOIN project_task pt ON time_expense.task_id = pt.project_task_id" &
                   " LEFT JOIN project p ON p.project_id = time_expense.project_id "

        ' Find-all combines a slip-type clause with the own-slips clause. Otherwise the stored
        ' TeFilerBY filter is used as it is, since these queries name Time_Expense without the t
        ' alias.
        If CType(hdnButtonFindAllValue.Value, Boolean) Then
            whereSQL = " WHERE SLIP_TYPE_ID = 1 " & lf_OwnSlipsFilter()
        Else
            whereSQL = Session("TeFilerBY")
        End If

        ' If the filter does not name SLIP_TYPE_ID, type 1 is enforced. An empty filter gives "
        ' WHERE SLIP_TYPE_ID = 1  AND SLIP_TYPE_ID = 1", and "WHERE x=1" gives "WHERE x=1 AND
        ' SLIP_TYPE_ID = 1". A filter that already names the slip type is used unchanged.
        If (whereSQL & "").ToUpper().IndexOf("SLIP_TYPE_ID") = -1 Then
            localSQL = localSQL & If(String.IsNullOrWhiteSpace(whereSQL), " WHERE SLIP_TYPE_ID = 1 ", whereSQL) & " AND SLIP_TYPE_ID = 1"
        Else
            localSQL &= whereSQL

        End If

        resultTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), localSQL)


        If CType(hdnButtonFindAllValue.Value, Boolean) Then
            whereSQL = " WHERE SLIP_TYPE_ID = 2 " & lf_OwnSlipsFilter()
        Else
            whereSQL = Session("TeFilerBY")
        End If

        localSQL = "SELECT isnull(Sum(isnull(total,0)),0) as time_agg_exp_total " &
                   " FROM Time_Expense LEFT JOIN User_Table ON Time_Expense.user_id = User_Table.user_id" &
                   " LEFT JOIN project_phase pp ON time_expense.phase_id = pp.project_phase_id" &
                   " LEFT JOIN project_job_code pjc ON time_expense.job_code_id = pjc.project_job_code_id" &
                   " LEFT JOIN project_task pt ON time_expense.task_id = pt.project_task_id" &
                   " LEFT JOIN project p ON p.project_id = time_expense.project_id "

        If (whereSQL & "").ToUpper().IndexOf("SLIP_TYPE_ID") = -1 Then
            localSQL = localSQL & If(String.IsNullOrWhiteSpace(whereSQL), " WHERE SLIP_TYPE_ID = 2 ", whereSQL) & " AND SLIP_TYPE_ID = 2"
        Else
            localSQL &= whereSQL

        End If

        ' For example, a scalar of 12.34567 is rounded to 12.346.
        time_agg_exp_total = New Decimal?(CDec(gf_ExecuteQueryScalar(localSQL, CType(Session("cnGlobal"), SqlConnection))))
        time_agg_exp_total = Math.Round(Convert.ToDecimal(time_agg_exp_total), 3, System.MidpointRounding.AwayFromZero)
        ' Only the exact text SLIP_TYPE_ID=1, without spaces, forces the expense total to 0. The
        ' find-all clause " WHERE SLIP_TYPE_ID = 2 " never matches this test.
        If whereSQL <> Nothing AndAlso
            whereSQL.ToUpper.Contains("SLIP_TYPE_ID=1") Then
            time_agg_exp_total = Decimal.Zero
        End If

        ' If reading or converting the time values fails, the hours and time total stay at the
        ' zero set at the start.
        If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then
            Try

                time_agg_time_hours = New Decimal?(Math.Round(Convert.ToDecimal(resultTable.Rows(0).Item("time_agg_time_hours")), 3, System.MidpointRounding.AwayFromZero))
                time_agg_time_total = New Decimal?(Math.Round(Convert.ToDecimal(resultTable.Rows(0).Item("time_agg_time_total")), 3, System.MidpointRounding.AwayFromZero))

            Catch ex As Exception

            End Try
        End If

        If whereSQL <> Nothing AndAlso
           whereSQL.ToUpper.Contains("SLIP_TYPE_ID=2") Then
            time_agg_time_hours = Decimal.Zero
            time_agg_time_total = Decimal.Zero
        End If

    End Sub

    ''' <summary>
    ''' The Time_Expense. prefix matches the unaliased table in CalculateTotals. The clause begins
    ''' with AND, so it must follow an existing WHERE.
    ''' </summary>
    Private Function lf_OwnSlipsFilter() As String
        If Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_all") OrElse Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_hours_all") Then
            Return " AND Time_Expense.user_id='" & Session("gs_user_id").ToString() & "' "
        End If
        Return ""
    End Function

#End Region

#Region "Events"

    ''' <summary>
    ''' BindGrid is called with all defaults here, unlike the delete and page-size handlers that
    ''' pass the hidden-field modes. A page change from find-all or quick-find therefore rebinds
    ''' through the later branches.
    ''' </summary>
    Private Sub gridTE_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles gridTE.PageIndexChanging
        gridTE.PageIndex = e.NewPageIndex
        BindGrid()
    End Sub

    ''' <summary>
    ''' Header cells are matched to columns by index. Each column with header text gets "Sort by"
    ''' plus that text, except a header reading Ext in any case, which gets "Sort By Extended
    ''' Price".
    ''' </summary>
    Protected Sub gridTE_ItemDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridTE.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then


            Dim c As Integer
            Dim sortTip As String
            For c = 0 To gridTE.Columns.Count - 1 Step 1
                If Not String.IsNullOrEmpty(gridTE.Columns(c).HeaderText) Then
                    If "Ext".ToUpper = gridTE.Columns(c).HeaderText.ToUpper() Then
                        sortTip = "Sort By Extended Price"

                    Else
                        sortTip = "Sort by " & gridTE.Columns(c).HeaderText

                    End If
                    e.Row.Cells(c).ToolTip = sortTip
                End If
            Next
        End If
        Dim pname As String = String.Empty
        Dim number As String = String.Empty
        If e.Row.RowType = DataControlRowType.DataRow Then
            pname = CType(e.Row.FindControl("lblpname"), Label).Text
            number = CType(e.Row.FindControl("lblpnum"), Label).Text
            ' Users without the view_values right have the bill rate and extended total labels
            ' hidden with display:none on each data row.
            If Not security.gf_GetOneSecurity(security.SecModules.TimeExpense, "view_values") Then
                CType(e.Row.FindControl("lbllbillrate"), Label).Style.Add("display", "none")
                CType(e.Row.FindControl("lbllexttotal"), Label).Style.Add("display", "none")
            End If

        End If
    End Sub

#End Region
End Class

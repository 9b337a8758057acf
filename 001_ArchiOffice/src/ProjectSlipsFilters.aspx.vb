Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

''' <summary>
''' Lists one project's time slips or expense slips in one of two DataGrids, filtered by
''' query-string values, a date range, cap-flag radio buttons and two status dropdowns. Page_Load
''' checks the session, restores the date range from Session, fills the dropdowns, loads the saved
''' sort order and then calls bindBottomGrid. Each filter, paging and sort handler calls
''' bindBottomGrid again, and it rebuilds the whole SQL string on every call. bindBottomGrid also
''' writes the date range and a list of the shown slip ids back into Session. The sort handlers keep
''' the ORDER BY text in ViewState and save it per user, fp_getGridSortOrder reads it back on first
''' load, and fp_GetSortClause checks it against the grid's columns before it is used.
''' </summary>
Public Class ProjectSlipsFilters
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' TimeTotal receives the time-slip value sum from SlipTimeFooterTotals; As New Single starts
    ''' both fields at 0.
    ''' </summary>
    Dim TimeHrs, TimeTotal As New Single
    ''' <summary>
    ''' ExpTotal receives the expense value sum from SlipExpenseFooterTotals.
    ''' </summary>
    Dim ExpHrs, ExpTotal As New Single
    ''' <summary>
    ''' Runs on every request; it binds the grid on first load and on a "RefreshGrid" postback, and
    ''' other postbacks rebind through their own control handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ''-- Check for Session Variables
        If Session("ID") <> Session.SessionID Then
            ' The session ID saved at login no longer matches the current one, so the timeout
            ' message is written and Response.End stops the request; nothing below runs.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Client script can read the product flavor and mode from these hidden fields; they are
        ' registered on postbacks too.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then

            ' Restores the date range that bindBottomGrid last stored in Session, so the filter
            ' carries over between visits to the page.
            If Session("dtfrom") IsNot Nothing Then
                drsslip_date.FromDate = CDate(Session("dtfrom"))
            End If
            If Session("dtto") IsNot Nothing Then
                drsslip_date.ToDate = CDate(Session("dtto"))
            End If
            ' The dropdowns must hold their items before bindBottomGrid reads ddlStatus and
            ' ddInvStatus.
            Fill_dropdownList()

            ' Load the Grid sort order for Employee time and expense grid
            Me.fp_getGridSortOrder(Me.gridDetails, "ProjectTimeSortOrder")
            ' The saved sort clauses must be in ViewState before the first bind, because
            ' bindBottomGrid builds its ORDER BY from sortTEBy or sortELBy.
            Me.fp_getGridSortOrder(Me.gridExpense, "ProjectExpenseSortOrder")
            ' The first bind runs before the date textboxes are filled below.
            Me.bindBottomGrid()
            If Not Session("dtfrom") Is Nothing Then
                ' The textboxes get the session dates in the user's date format, using
                ' gf_ApplyDateFormat.
                CType(drsslip_date.FindControl("txtfromdate"), TextBox).Text = gf_ApplyDateFormat(Session("dtfrom"))
            End If
            If Not Session("dtto") Is Nothing Then
                CType(drsslip_date.FindControl("txttodate"), TextBox).Text = gf_ApplyDateFormat(Session("dtto"))
            End If
            If Session("EmpName") IsNot Nothing Then
                Me.lbldisplayEmpName.Text = Session("EmpName")
            End If
        ElseIf Page.Request.Params.Get(postEventSourceID) = "RefreshGrid" Then
            ' A client-side postback whose event target is "RefreshGrid" forces a rebind without
            ' going through a control's change event.
            Me.bindBottomGrid()
        End If
        drsslip_date.PostBackRequired = True
        AOCulture.gf_AddDateFormatInfo(Me)
        ' Without the view_values right, the hidden field is set to "false" so client script can
        ' act on it.
        If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_values") Then
            hdnviewslipvalue.Value = "false"
        End If
    End Sub
    ''' <summary>
    ''' Builds the slip query from every filter control, runs it on the session connection, binds
    ''' the matching grid and stores the shown slip ids in Session("slipsid"). The sort order comes
    ''' from ViewState, not from the sortexpression argument.
    ''' </summary>
    Protected Sub bindBottomGrid(Optional sortexpression As String = "")
        Try
            ' Both grids take their page size from the rows-per-page dropdown, so the size holds
            ' when the slip type changes.
            Me.gridDetails.PageSize = ddlrowsno.SelectedValue
            Me.gridExpense.PageSize = ddlrowsno.SelectedValue
            Dim uid As String = String.Empty
            Dim nid As String = String.Empty
            Dim pid As String = String.Empty
            Dim phaseId As String = String.Empty
            Dim iSlipType As Int32  '-- 1 for Time , 2 for Expense 
            ' The project id comes only from Session; if it is missing, ToString throws and the
            ' outer Catch shows the alert.
            pid = Session("pid").ToString()
            If Not Request.QueryString("uid") Is Nothing AndAlso Not Request.QueryString("uid").ToString() = "" Then
                ' Single quotes are doubled so the value can sit inside a quoted SQL literal. uid
                ' filters by user for time slips and by account code for expense slips.
                uid = Request.QueryString("uid").ToString().Replace("'", "''")
            End If
            If Not Request.QueryString("parentID") Is Nothing AndAlso Not Request.QueryString("parentID").ToString() = "" Then
                nid = Request.QueryString("parentID").ToString().Replace("'", "''")
            End If
            If Not Request.QueryString("Pid") Is Nothing AndAlso Not Request.QueryString("Pid").ToString() = "" Then
                ' The phase id also fills the phase-name label, which uses a separate scalar
                ' query.
                phaseId = Request.QueryString("Pid").ToString().Replace("'", "''")
                Me.lbldisplayPhaseName.Text = gf_ExecuteQueryScalar("select phase_name from project_phase where project_phase_id='" & Request.QueryString("Pid").ToString().Replace("'", "''") & "';", Session("cnGlobal"))
            End If
            ' "T" gives time slips (1) and "E" gives expense slips (2), and with no stype at all
            ' the default is time. An empty or other stype leaves iSlipType at 0, and every later
            ' If then takes the expense branch.
            If Request.QueryString("stype") IsNot Nothing Then
                If Request.QueryString("stype").ToString() = "" Then
                Else
                    If Request.QueryString("stype").ToString = "T" Then
                        Me.ViewState("Slip_type") = "T"
                        iSlipType = 1
                    End If
                    If Request.QueryString("stype").ToString = "E" Then
                        Me.ViewState("Slip_type") = "E"
                        iSlipType = 2
                    End If
                End If
            Else
                iSlipType = 1
            End If
            Dim sSql As String = ""
            If iSlipType = 1 Then
                ' The time query joins user_table for the user name and shows the task name as
                ' description, falling back to T.description when the task name is null or empty.
                sSql = "SELECT T.time_expense_id, T.slip_date, T.hours, T.total, T.user_id, U.clc_user_name, T.clc_display_phasename, T.clc_display_jobcodename, "
                sSql &= " CASE WHEN ISNULL(T.clc_display_taskname, '') = '' THEN T.description ELSE T.clc_display_taskname END As description,T.Completion_Image,pjc.flag_cap FROM time_expense T"
                sSql &= " LEFT OUTER JOIN user_table U "
                sSql &= " on U.[user_id]=T.user_id"


            Else
                ' The expense query joins account_code to get the account name for each slip.
                sSql = "SELECT T.time_expense_id,A.name, T.slip_date as slip_date,T.hours,T.total,T.user_id,T.account_code_id,T.clc_slip_code,T.clc_display_phasename,T.clc_display_jobcodename,T.description,T.clc_display_taskname,T.Completion_Image FROM time_expense T"
                sSql &= " LEFT OUTER JOIN account_code A "
                sSql &= " on T.account_code_id=A.account_code_id"
            End If
            ' Both slip types join project_job_code so the flag_cap filter below can apply, and
            ' every query is limited to the session's project.
            sSql &= " LEFT OUTER JOIN project_job_code pjc"
            sSql &= " ON T.job_code_id = pjc.project_job_code_id"
            sSql &= " where T.project_id= "
            sSql &= "'" & pid & "'"

            ' In VB, comparing a String with Nothing treats Nothing as an empty string, so this is
            ' True only when uid is non-empty.
            If uid <> Nothing = True Then
                If iSlipType = 1 Then
                    sSql &= " AND U.user_id= "
                    sSql &= "'" & uid & "'"
                End If
                If iSlipType = 2 Then
                    sSql &= " AND A.account_code_id= "
                    sSql &= "'" & uid & "'"
                End If
            End If

            ' parentID wins over Pid: with parentID set, every phase whose parent_id matches is
            ' included; otherwise one phase is matched.
            If nid <> Nothing = True Then
                sSql &= " AND T.phase_id  in( select project_phase.project_phase_id from project_phase where parent_id= "
                sSql &= "'" & nid & "') "
            ElseIf phaseId <> Nothing = True Then
                sSql &= " AND T.phase_id= "
                sSql &= "'" & phaseId & "'"
            End If
            ' radBasic keeps cap-flag 1 rows and radAdditional keeps 0. With radBoth checked,
            ' neither condition is added.
            If radBasic.Checked = True Then
                sSql &= " AND	pjc.flag_cap =1"
            End If
            If radAdditional.Checked = True Then
                sSql &= " AND pjc.flag_cap = 0"
            End If
            ' Both bounds give BETWEEN, one bound gives >= or <=. Each bound used is saved to
            ' Session for the next visit. For example, from 1 Mar with no end adds "slip_date >=
            ' '<from>'" and stores only dtfrom.
            If Not IsNothing(drsslip_date.FromDate) AndAlso Not IsNothing(drsslip_date.ToDate) Then
                ' The nullable date's Value is converted to a String by VB's implicit conversion
                ' before it is put into the SQL.
                Dim sfrom As String = drsslip_date.FromDate.Value
                Dim sTo As String = drsslip_date.ToDate.Value
                sSql = sSql & " AND T.slip_date BETWEEN '" & sfrom & "' AND '" & sTo & "'"
                Session("dtfrom") = sfrom
                Session("dtto") = sTo
            ElseIf Not IsNothing(drsslip_date.FromDate) Then
                Dim sfrom As String = drsslip_date.FromDate.Value
                sSql = sSql & " AND T.slip_date >= '" & sfrom & "'"
                Session("dtfrom") = sfrom
            ElseIf Not IsNothing(drsslip_date.ToDate) Then
                Dim sTo As String = drsslip_date.ToDate.Value
                sSql = sSql & " AND T.slip_date <= '" & sTo & "'"
                Session("dtto") = sTo
            End If
            ' A bound the user cleared is also removed from Session, so Page_Load will not restore
            ' it.
            If Not drsslip_date.FromDate.HasValue Then
                Session("dtfrom") = Nothing
            End If
            If Not drsslip_date.ToDate.HasValue Then
                Session("dtto") = Nothing
            End If
            ' Completion states are matched by the slip's completion image path, and charge states
            ' by charge_status_id 1, 0 or -1. When an invoice status is also chosen, each branch
            ' opens a parenthesis that the invoice block below closes with an OR term.
            If Not ddlStatus.Text = "" Then

                Select Case ddlStatus.Text
                    Case "Incomplete"
                        If Not Me.ddInvStatus.Text = "" Then
                            ' For example, Incomplete plus Draft gives "AND ( image = incomplete
                            ' OR image = draft )", so slips in either state are listed.
                            sSql = sSql & "AND ( T.completion_image = '../AO_Images/slip_incomplete.png'"
                        Else
                            sSql = sSql & "AND T.completion_image = '../AO_Images/slip_incomplete.png'"
                        End If

                    Case "Complete"
                        If Not Me.ddInvStatus.Text = "" Then
                            sSql = sSql & "AND ( T.completion_image = '../AO_Images/slip_complete.png'"
                        Else
                            sSql = sSql & "AND T.completion_image = '../AO_Images/slip_complete.png'"
                        End If
                    Case "Approved"
                        If Not Me.ddInvStatus.Text = "" Then
                            sSql = sSql & "AND ( T.completion_image = '../AO_Images/slip_approved.png'"
                        Else
                            sSql = sSql & "AND T.completion_image = '../AO_Images/slip_approved.png'"
                        End If
                    Case "Charge"
                        If Not Me.ddInvStatus.Text = "" Then
                            sSql = sSql & "AND ( T.charge_status_id = 1"
                        Else
                            sSql = sSql & "AND T.charge_status_id = 1"
                        End If

                    Case "NoCharge"
                        If Not Me.ddInvStatus.Text = "" Then
                            sSql = sSql & "AND ( T.charge_status_id = 0"
                        Else
                            sSql = sSql & "AND T.charge_status_id = 0"
                        End If

                    Case "Hold"
                        If Not Me.ddInvStatus.Text = "" Then
                            sSql = sSql & "AND ( T.charge_status_id = -1"
                        Else
                            sSql = sSql & "AND T.charge_status_id = -1"
                        End If

                    Case "UnApproved"
                        ' UnApproved matches slips whose image is complete or nocharge. It opens
                        ' the parenthesis only when the query string has requiresApproval=checked
                        ' and an invoice status is chosen.
                        If Request.QueryString("requiresApproval") = "checked" And Not Me.ddInvStatus.Text = "" Then
                            sSql = sSql & "AND ( T.completion_image IN ('../AO_Images/slip_complete.png','../AO_Images/slip_nocharge.png') "
                        Else
                            sSql = sSql & "AND T.completion_image IN ('../AO_Images/slip_complete.png','../AO_Images/slip_nocharge.png') "
                        End If
                End Select
            End If
            ' With both statuses set, the invoice status is ORed with the slip status and the
            ' parenthesis is closed. "Current" means the image is neither draft nor billed.
            If Not ddlStatus.Text = "" And Not Me.ddInvStatus.Text = "" Then '-- Both Slip status and Invoice status has the values
                Select Case ddInvStatus.Text
                    Case "Draft"
                        sSql = sSql & " OR T.completion_image = '../AO_Images/slip_draft.png' )"
                    Case "Billed"
                        sSql = sSql & " OR T.completion_image = '../AO_Images/slip_billed.png' )"
                    Case "Current"
                        sSql = sSql & " OR T.completion_image NOT IN ('../AO_Images/slip_draft.png', '../AO_Images/slip_billed.png') ) "
                End Select
            ElseIf Not Me.ddInvStatus.Text = "" And ddlStatus.Text = "" Then
                '-- added to handle inv status filter by itself
                Select Case ddInvStatus.Text
                    ' With only an invoice status, its condition is ANDed like any other filter.
                    Case "Draft"
                        sSql = sSql & " AND T.completion_image = '../AO_Images/slip_draft.png'"
                    Case "Billed"
                        sSql = sSql & " AND T.completion_image = '../AO_Images/slip_billed.png'"
                    Case "Current"
                        sSql = sSql & " AND T.completion_image NOT IN ('../AO_Images/slip_draft.png', '../AO_Images/slip_billed.png')  "
                End Select
            End If
            If iSlipType = 1 Then
                ' Limits rows to the slip type shown. fp_GetSortClause only lets a sort field
                ' through if it is T.slip_date or matches a grid column's sort expression; with no
                ' saved sort, the newest slips come first.
                sSql = sSql & "AND T.slip_type_id=1"
                If Not String.IsNullOrEmpty(ViewState("sortTEBy")) Then
                    sSql += " ORDER BY " & fp_GetSortClause(Me.gridDetails, ViewState("sortTEBy")) & ""
                Else
                    sSql += " ORDER BY T.slip_date DESC"
                End If
            Else
                ' Same as the time branch, but with the expense grid's saved sort (sortELBy).
                sSql = sSql & "AND T.slip_type_id=2"
                If Not String.IsNullOrEmpty(ViewState("sortELBy")) Then
                    sSql += " ORDER BY " & fp_GetSortClause(Me.gridExpense, ViewState("sortELBy")) & ""
                Else
                    sSql += " ORDER BY T.slip_date DESC"
                End If
            End If
            Dim dt As DataTable
            Dim cn As SqlClient.SqlConnection
            If iSlipType = 1 Then
                ''-- Query Uses SmartDateTime Function, so convert to Fixed format before passing on the string
                cn = Session("cnGlobal")
                ' TotalSlips keeps the row count for the footer label written by
                ' SlipTimeFooterTotals.
                dt = gf_GetDataTable2(cn, sSql)
                Me.ViewState("TotalSlips") = If(dt IsNot Nothing, dt.Rows.Count, 0)
                Me.gridDetails.DataSource = dt
                Try
                    ' If the current page index no longer fits the new row count, DataBind throws;
                    ' resetting to page 0 and binding again recovers.
                    Me.gridDetails.DataBind()
                Catch ex As Exception
                    'The page count does not match the content of the datastore due to multi user access
                    Me.gridDetails.CurrentPageIndex = 0
                    Me.gridDetails.DataBind()
                End Try
            Else
                ''-- Query Uses SmartDateTime Function, so convert to Fixed format before passing on the string
                cn = Session("cnGlobal")
                Dim dt2 As DataTable = gf_GetDataTable2(cn, sSql)
                dt = dt2
                ' TotalExp feeds the expense footer label in SlipExpenseFooterTotals.
                Me.ViewState("TotalExp") = If(dt2 IsNot Nothing, dt2.Rows.Count, 0)
                Me.gridExpense.DataSource = dt2
                Try
                    Me.gridExpense.DataBind()
                Catch ex As Exception
                    ' Only the page-index error is handled, by moving to the last page; the
                    ' PageCount check keeps the index from becoming -1. Any other bind error is
                    ' swallowed and the grid is left unbound.
                    If ex.Message.StartsWith("Invalid CurrentPageIndex value") Then
                        If gridExpense.PageCount > 0 Then
                            gridExpense.CurrentPageIndex = gridExpense.PageCount - 1
                        End If
                        gridExpense.DataBind()
                    End If
                End Try

            End If
            ' Builds a comma-separated list of quoted slip ids from the result, e.g. two rows give
            ' "'id1','id2'", and stores it in Session("slipsid"). A null table throws here and
            ' ends in the alert.
            Dim filterslip = dt.AsEnumerable().Select(Function(d) "'" + Convert.ToString(d.Field(Of Guid?)("time_expense_id")) + "'").ToArray()
            Dim result = String.Join(",", filterslip)
            If Not String.IsNullOrEmpty(result) Then
                Session("slipsid") = result
            Else
                ' With no rows, a quoted Guid.Empty is stored instead of an empty string.
                Session("slipsid") = "'" & Guid.Empty.ToString() & "'"
            End If

        Catch ex As Exception
            ' Any failure in building, running or binding ends here with a generic alert.
            ' Session("slipsid") then keeps its value from the previous bind.
            Alert.Show("The slips could not be loaded.")
        End Try


    End Sub

    Private Sub gridDetails_PageIndexChanged(ByVal source As Object, _
         ByVal e As DataGridPageChangedEventArgs) Handles gridDetails.PageIndexChanged
        ' The grid is bound to a fresh query each time, so changing pages has to set the index and
        ' run bindBottomGrid again.
        gridDetails.CurrentPageIndex = e.NewPageIndex
        bindBottomGrid()
    End Sub

    Private Sub Fill_dropdownList()
        ' The leading empty entry means "no filter". The other strings must match the Case labels
        ' in bindBottomGrid exactly, because the selected text is compared directly.
        Dim Status() As String = {"", "Approved", "UnApproved", "Complete", "Incomplete", "Charge", "NoCharge", "Hold"}
        Me.ddlStatus.DataSource = Status
        ' With empty text and value fields, a string array binds each string as both text and
        ' value.
        Me.ddlStatus.DataTextField = ""
        Me.ddlStatus.DataValueField = ""
        Me.ddlStatus.DataBind()

        Dim InvStatus() As String = {"", "Billed", "Draft", "Current"}
        Me.ddInvStatus.DataSource = InvStatus
        Me.ddInvStatus.DataTextField = ""
        Me.ddInvStatus.DataValueField = ""
        Me.ddInvStatus.DataBind()
    End Sub

    Protected Sub gridDetails_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridDetails.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' A new slip status rebuilds the query from all current filters.
    ''' </summary>
    Protected Sub ddlStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlStatus.SelectedIndexChanged
        bindBottomGrid()
    End Sub

    Protected Sub radBasic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radBasic.CheckedChanged
        ' The Session flag is only recorded here; bindBottomGrid reads radBasic.Checked directly.
        Session("radbasic") = "y"
        bindBottomGrid()
    End Sub


    Protected Sub radAdditional_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radAdditional.CheckedChanged
        Session("radbadditional") = "Y"
        bindBottomGrid()
    End Sub

    ''' <summary>
    ''' With radBoth checked, bindBottomGrid adds no flag_cap condition, so all job codes are shown.
    ''' </summary>
    Protected Sub radBoth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radBoth.CheckedChanged
        Session("radboth") = "Y"
        bindBottomGrid()
    End Sub


    Private Sub gridExpense_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        ' For every row that is not a header or footer, the first cell holds the slip id. The edit
        ' button sends the window two frames up to the slip detail page, and "return false" stops
        ' the button's own postback.
        If Not ((e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header)) Then
            Dim slipid As String = e.Item.Cells(0).Text
            Dim imgeditExpense As ImageButton
            imgeditExpense = CType(e.Item.FindControl("cmd_EditExpense"), ImageButton)
            imgeditExpense.Attributes.Add("onclick", "javascript:window.parent.parent.location = '../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TeDetail&id=" & slipid & "'; return false;")
        End If
        If (e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem) Then
        End If


    End Sub
    Private Sub gridExpense_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridExpense.PageIndexChanged
        ' Same paging pattern as the time grid: set the index, then rebuild and rebind.
        gridExpense.CurrentPageIndex = e.NewPageIndex
        bindBottomGrid()
    End Sub
    Protected Sub gridExpense_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridExpense.SelectedIndexChanged

    End Sub

    Protected Sub gridDetails_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDetails.ItemDataBound

        ' Gives the time grid's edit button the same two-frames-up navigation to the slip detail
        ' page as the expense grid.
        If Not ((e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header)) Then
            Dim slipid As String = e.Item.Cells(0).Text
            Dim imgeditTime As ImageButton
            imgeditTime = CType(e.Item.FindControl("cmd_EditTime"), ImageButton)

            imgeditTime.Attributes.Add("onclick", "javascript:window.parent.parent.location = '../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TeDetail&id=" & slipid & "'; return false;")
        End If
        If (e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem) Then
            ' Data rows hide the hours label with CSS unless the user has view_hours_all or the
            ' row's user id equals the logged-in user. The value stays in the page markup.
            If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") AndAlso Not gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") AndAlso CType(e.Item.FindControl("lblUser_ID"), Label).Text <> Session("gs_user_id").ToString Then
                CType(e.Item.FindControl("lblHrs"), Label).Style.Add("display", "none")
            End If
        End If

        ' Each header cell gets a "Sort by <header text>" tooltip; the index i covers the columns
        ' and the cells together.
        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Int32
            Dim toolTip As String
            For i = 0 To gridDetails.Columns.Count - 1
                toolTip = "Sort by " + gridDetails.Columns(i).HeaderText
                e.Item.Cells(i).ToolTip = toolTip
            Next
        End If
    End Sub


    ''' <summary>
    ''' Sums the hours and total columns of the DataTable bound to gridDetails; empty or DBNull
    ''' values count as 0. For example, hours 2.5, null and 1 give 3.5. The money total is written
    ''' only with the view_values right, and any error leaves the labels unchanged.
    ''' </summary>
    Public Sub SlipTimeFooterTotals(sender As Object, e As DataGridItemEventArgs)
        Try
            Dim gridDataSource As DataTable = CType(gridDetails.DataSource, DataTable)
            lblTEHrs.Text = gridDataSource.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("hours").ToString), 0, tbl("hours")))).Sum()
            If gf_GetOneSecurity(SecModules.TimeExpense, "view_values") Then
                TimeTotal = Convert.ToSingle(gridDataSource.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("total").ToString), 0, tbl("total")))).Sum())
                lblTETotal.Text = gf_ApplyCurrencyFormat(TimeTotal, 2)
            End If
            lblTESlips.Text = "Total Time Slips(s): " & ViewState("TotalSlips") & ""
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Expense version of the footer totals: it fills the same three labels from gridExpense's
    ''' DataTable, and the money total is shown without a rights check.
    ''' </summary>
    Public Sub SlipExpenseFooterTotals(sender As Object, e As DataGridItemEventArgs)
        Try
            Dim gridDataSource As DataTable = CType(gridExpense.DataSource, DataTable)
            lblTEHrs.Text = gridDataSource.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("hours").ToString), 0, tbl("hours")))).Sum()

            ExpTotal = Convert.ToSingle(gridDataSource.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("total").ToString), 0, tbl("total")))).Sum())
            lblTETotal.Text = gf_ApplyCurrencyFormat(ExpTotal, 2)
            lblTESlips.Text = "Total Expense Slip(s): " & ViewState("TotalExp") & ""
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub

    Protected Sub ddInvStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddInvStatus.SelectedIndexChanged
        ' A new invoice status rebuilds the query from all current filters.
        bindBottomGrid()
    End Sub

    ''' <summary>
    ''' Toggles the direction when the same field is clicked again and starts new fields at DESC.
    ''' The last-sort ViewState keys are shared with gridExpense_SortCommand. The loop then sets the
    ''' final direction from the column's header CSS state and saves it per user.
    ''' </summary>
    Private Sub gridDetails_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridDetails.SortCommand
        Dim sortGridefault As String
        Try
            ' On a repeat click the direction flips: ASC becomes DESC and anything else becomes
            ' ASC.
            If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("sortTEBy") = e.SortExpression.ToString & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression.ToString
                ViewState("fs_LastSortOrder") = "DESC"
            End If
            Dim i As Integer
            ' --------------------------------------------------
            ' Alter sort order 
            ' --------------------------------------------------
            For i = 1 To gridDetails.Columns.Count - 1
                ' Column 0 is skipped. The sorted column's header steps NoSort→DESC, ASC→DESC,
                ' DESC→ASC and overwrites sortTEBy to match; every other sortable column resets to
                ' NoSort.
                If gridDetails.Columns(i).SortExpression <> "" Then ' if sorting is enabled for the column
                    If e.SortExpression = gridDetails.Columns(i).SortExpression Then ' if this column is being sorted
                        If gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" ' descending
                            ' sortGridefault records "columnIndex|cssClass", e.g.
                            ' "3|gridHeaderSortDESC", for the settings value written below.
                            sortGridefault = i & "|gridHeaderSortDESC"
                            ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" ' descending
                            sortGridefault = i & "|gridHeaderSortDESC"
                            ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                            sortGridefault = i & "|gridHeaderSortASC"
                            ViewState("sortTEBy") = e.SortExpression.ToString & " ASC"
                        Else
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" ' unsorted (default)
                        End If
                    Else
                        gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" ' unsorted (default)
                    End If
                End If
            Next i
            ' The setting key is per user, e.g. "ProjectTimeSortOrder|<user id>". Its value is
            ' "index|class|clause", which fp_getGridSortOrder splits back into three parts.
            Dim pID As String = "ProjectTimeSortOrder" & "|" & Session("gs_user_Id").ToString
            Dim pValue As String = sortGridefault & "|" & ViewState("sortTEBy")
            gf_WriteSettings("", pID, pValue)
            ' The argument is not read; the rebind takes the new order from ViewState("sortTEBy").
            bindBottomGrid(ViewState("sortTEBy"))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors gridDetails_SortCommand for the expense grid, using sortELBy and the
    ''' ProjectExpenseSortOrder setting key.
    ''' </summary>
    Private Sub gridExpense_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridExpense.SortCommand
        Dim sortGridefault As String
        Try
            If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("sortELBy") = e.SortExpression.ToString & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression.ToString
                ViewState("fs_LastSortOrder") = "DESC"
            End If
            Dim i As Integer
            ' --------------------------------------------------
            ' Alter sort order 
            ' --------------------------------------------------
            For i = 1 To gridExpense.Columns.Count - 1
                ' Same header CSS cycle as the time grid: the clicked column steps NoSort→DESC,
                ' ASC→DESC, DESC→ASC and sets sortELBy to match; other sortable columns reset to
                ' NoSort.
                If gridExpense.Columns(i).SortExpression <> "" Then ' if sorting is enabled for the column
                    If e.SortExpression = gridExpense.Columns(i).SortExpression Then ' if this column is being sorted
                        If gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" ' descending
                            sortGridefault = i & "|gridHeaderSortDESC"
                            ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" ' descending
                            sortGridefault = i & "|gridHeaderSortDESC"
                            ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                            sortGridefault = i & "|gridHeaderSortASC"
                            ViewState("sortELBy") = e.SortExpression.ToString & " ASC"
                        Else
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" ' unsorted (default)
                        End If
                    Else
                        gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" ' unsorted (default)
                    End If
                End If
            Next i
            ' Saved per user under "ProjectExpenseSortOrder|<user id>" in the same
            ' "index|class|clause" format.
            Dim pID As String = "ProjectExpenseSortOrder" & "|" & Session("gs_user_Id").ToString
            Dim pValue As String = sortGridefault & "|" & ViewState("sortELBy")
            gf_WriteSettings("", pID, pValue)
            bindBottomGrid(ViewState("sortELBy"))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the user's saved "index|class|clause" setting for one grid. With no setting it falls
    ''' back to T.slip_date with no direction. Otherwise it restores the clause and the sorted
    ''' column's header CSS; errors such as a bad index are swallowed.
    ''' </summary>
    Private Sub fp_getGridSortOrder(ByVal grid_name As DataGrid, ByVal pParam As String)
        Try
            Dim value As String = ""
            Dim pID As String = ""
            Dim pType As String
            Dim sortoption As String
            pID = pParam & "|" + (Session("gs_user_Id"))
            pType = "String"
            sortoption = gf_GetSettings(value, pID, "", pType)
            Select Case pParam
                Case "ProjectTimeSortOrder"
                    If sortoption = "" Then
                        ViewState("sortTEBy") = "T.slip_date"
                    Else
                        ' Part 2 is the ORDER BY text; part 0 is the column index and part 1 is
                        ' its header CSS class.
                        ViewState("sortTEBy") = sortoption.Split("|")(2)
                        Dim colIndex As Integer = CInt(sortoption.Split("|")(0))
                        grid_name.Columns(colIndex).HeaderStyle.CssClass = sortoption.Split("|")(1)
                    End If
                Case "ProjectExpenseSortOrder"
                    If sortoption = "" Then
                        ViewState("sortELBy") = "T.slip_date"
                    Else
                        ViewState("sortELBy") = sortoption.Split("|")(2)
                        Dim colIndex As Integer = CInt(sortoption.Split("|")(0))
                        grid_name.Columns(colIndex).HeaderStyle.CssClass = sortoption.Split("|")(1)
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splits a trailing " ASC" or " DESC" off the clause and returns the field with that direction
    ''' only if the field is T.slip_date or equals a column's SortExpression (case-sensitive).
    ''' Anything else becomes "T.slip_date DESC". For example, "T.hours ASC" with a T.hours column
    ''' gives "T.hours ASC", and "x DESC" gives the default.
    ''' </summary>
    Private Function fp_GetSortClause(ByVal grid_name As DataGrid, ByVal sortBy As Object) As String
        Dim clause As String = Convert.ToString(sortBy).Trim()
        Dim field As String = clause
        Dim direction As String = ""
        If clause.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
            field = clause.Substring(0, clause.Length - 5).Trim()
            direction = " DESC"
        ElseIf clause.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) Then
            field = clause.Substring(0, clause.Length - 4).Trim()
            direction = " ASC"
        End If
        ' A bare "T.slip_date" comes back with no direction, so SQL sorts it ascending.
        If String.Equals(field, "T.slip_date", StringComparison.Ordinal) Then
            Return field & direction
        End If
        For Each col As DataGridColumn In grid_name.Columns
            If col.SortExpression <> "" AndAlso String.Equals(col.SortExpression, field, StringComparison.Ordinal) Then
                Return field & direction
            End If
        Next
        Return "T.slip_date DESC"
    End Function

    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        ' The new page size takes effect in bindBottomGrid, which reads ddlrowsno on every bind.
        bindBottomGrid()
    End Sub


End Class

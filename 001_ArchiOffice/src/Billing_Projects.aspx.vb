' Lists billable projects in a paged, sortable grid, lets the user narrow them with dropdown and
' date filters, and generates invoices for the rows the user ticks. Page_Load checks the session,
' restores the saved page size and sort order, then calls fillGrid before fpFillFilters, because
' fpFillFilters reads the project ids that fillGrid stores in Session("lst_PID"). fillGrid caches
' the fetched projects as a DataView in Session("Billing_Projects") and fetches again only when
' that entry is cleared; every other filter change just reapplies a RowFilter string to the cached
' view. RowDataBound adds four per-page totals into fields, which fillGrid and the sort handler
' copy into labels after binding. Sort state lives in ViewState and is saved per user as
' "column|css class|sort" for fp_getGridSortOrder to read back.
Imports System.Web
Imports System.Web.Services
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Linq
Imports ArchiOffice.AOCulture
Public Class Billing_Projects
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Ids of every project returned by the last fetch, before any RowFilter is applied; copied
    ''' into Session("lst_PID") so later requests, fpFillFilters and lnkList_Click can use it.
    ''' </summary>
    Dim lst_PID As List(Of Guid)
    ''' <summary>
    ''' These four running sums are filled by projectsGrd_RowDataBound, so they only cover the rows
    ''' bound in the current request (the visible page); a new page instance starts them at zero.
    ''' </summary>
    Dim iINvTot As Decimal
    Dim iPbal As Decimal
    Dim iInvd As Decimal
    Dim iPaid As Decimal
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored "ID" that differs from the current session id is treated as a timed-out
        ' session: the message is written and Response.End stops all further processing of the
        ' request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Gives the invoice date a default from the client date; on first load this is overwritten
        ' further down by the saved INVOICEDATE setting.
        If txtInvoiceDate.Text = "" Then
            txtInvoiceDate.Text = gf_ApplyDateFormat(Session("ClientDate").ToString())
        End If
        If Not IsPostBack Then
            ' Clearing the cache makes fillGrid fetch fresh data rather than reuse a view left
            ' over from an earlier visit.
            Session("Billing_Projects") = Nothing
            Dim inputString As String
            ' The key is the class name, grid id and user id joined with "_";
            ' ddlrowsno_SelectedIndexChanged builds the same key to save the choice.
            Dim keyId As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "_" + projectsGrd.ID + "_" & Session("gs_user_Id")
            inputString = ""
            ddlrowsno.SelectedValue = gf_GetSettings(inputString, keyId, "", "String")
            ' Runs before fillGrid so the saved sort is already in ViewState("sortBy") when the
            ' cached view is sorted.
            fp_getGridSortOrder()
            fillGrid()
            ' Must follow fillGrid, which is what puts the project id list into the session that
            ' fpFillFilters reads.
            fpFillFilters()
            hdnCanCreateInv.Value = Security.gf_GetOneSecurity(Security.SecModules.BillingPayments, "create_invoice")
            inputString = ""
            Dim settingKey As String = "INVOICEDATE"
            txtInvoiceDate.Text = gf_ApplyDateFormat(gf_GetSettings(inputString, settingKey, "", "String"))
        End If
        gf_AddDateFormatAndCurrencyInfo(Me)
        ' Formats stripped here are applied again in Page_PreRender, after every event handler has
        ' finished with the boxes.
        gf_RemoveFormat(AOCulture.Format.AODate, startTxt, toTxt, txtInvoiceDate)
        If Not IsPostBack Then gf_SaveUserPageView(Me, Security.SecModules.BillingPayments, "projectsTab", "")
    End Sub
    ''' <summary>
    ''' Builds a DataView RowFilter string from every filter control, binds the cached project view
    ''' with it, and fills both the all-rows totals and the current-page totals.
    ''' </summary>
    Private Sub fillGrid()
        Try
            Dim statement As String
            Dim status As String
            Dim clientId As Guid? = Nothing
            Dim principalId As Guid? = Nothing
            ' PageSize comes straight from the dropdown value, for example 25 rows when "25" is
            ' selected.
            projectsGrd.PageSize = ddlrowsno.SelectedValue
            statement = ""
            status = ""
            status = ddlProjectStatus.SelectedItem.Text
            ' Status is always the first clause and has no leading AND; every later clause is
            ' appended with " AND".
            statement = statement & " status ='" & status & "'"

            'slip status 
            Dim selStatus As Int16 = 0
            ' TryParse leaves selStatus at 0 when the value isn't a number, and 0 matches no Case,
            ' so no slip clause is added.
            Int16.TryParse(ddlslipStatus.SelectedValue, selStatus)
            Select Case selStatus
                Case 1
                    'Unapproved
                    statement = statement & " AND UNAPPROVED >0"
                Case 2
                    'Approved Un-Billed
                    statement = statement & " AND UNBILLED >0"
                Case 3
                    'Approved
                    statement = statement & " AND ( ISNULL(HOLD,0) <1 AND ISNULL(INCOMPLETE,0)<1 AND ISNULL(UNBILLED,0) > 0)"
                Case 4
                    'Incomplete
                    statement = statement & " AND INCOMPLETE >0"
                Case 5
                    'OnHold
                    statement = statement & " AND HOLD >0"
            End Select
            ' An empty string or Guid.Empty, as carried by the blank first item that fpFillFilters
            ' inserts, means no filter; a value that isn't a Guid makes New Guid throw, and the
            ' Catch at the end of the method then swallows it.
            If ddlclients.SelectedValue <> "" AndAlso New Guid(ddlclients.SelectedValue) <> Guid.Empty Then
                clientId = New Guid(ddlclients.SelectedValue)
                statement = statement & " AND contact_id ='" & clientId.Value.ToString & "'"
            End If
            If ddlprincipal.SelectedValue <> "" AndAlso New Guid(ddlprincipal.SelectedValue) <> Guid.Empty Then
                principalId = New Guid(ddlprincipal.SelectedValue)
                statement = statement & " AND 	principle_id ='" & principalId.Value.ToString & "'"
            End If
            If ddlleader.SelectedValue <> "" AndAlso New Guid(ddlleader.SelectedValue) <> Guid.Empty Then statement = statement & " AND 	project_leader_id ='" & (New Guid(ddlleader.SelectedValue)).ToString & "'"

            Dim fromdate As Date = Now
            Dim todate As Date = Now
            Dim DateFromValue As Date? = Nothing
            Dim DateToValue As Date? = Nothing
            ' An unparseable date leaves its nullable at Nothing, so it behaves exactly like an
            ' empty box.
            If Not String.IsNullOrEmpty(startTxt.Text) Then
                If Not Date.TryParse(startTxt.Text, fromdate) Then
                    DateFromValue = Nothing
                Else
                    DateFromValue = fromdate
                End If
            End If
            If Not String.IsNullOrEmpty(toTxt.Text) Then
                If Not Date.TryParse(toTxt.Text, todate) Then
                    DateToValue = Nothing
                Else
                    DateToValue = todate
                End If
            End If
            If Not String.IsNullOrEmpty(ddlDepartment.SelectedValue) Then
                Dim department As String = ddlDepartment.SelectedValue
                ' Doubling single quotes keeps a name such as O'Neil inside the RowFilter string
                ' literal.
                statement = statement & " AND 	department ='" & department.Replace("'", "''") & "'"
            End If
            Dim clientCompany As String = Nothing
            If Not String.IsNullOrEmpty(ddlClientCompany.SelectedValue) Then
                clientCompany = ddlClientCompany.SelectedValue
                statement = statement & " AND 	company_name ='" & clientCompany.Replace("'", "''") & "'"
            End If
            ' Dates apply to slip dates in time_expense, not to project columns, so they are
            ' turned into a list of matching project ids. For example, only a from-date of 3/1
            ' gives "slip_date >='3/1/…'", and both dates give a BETWEEN. The FromOADate/ToOADate
            ' round trip keeps the date part only.
            Dim DateWhereExpression As String = ""
            If DateFromValue.HasValue AndAlso (Not DateToValue.HasValue) Then
                DateWhereExpression = "slip_date >='" & Date.FromOADate(DateFromValue.Value.Date.ToOADate).ToShortDateString & "'"
            ElseIf DateToValue.HasValue AndAlso (Not DateFromValue.HasValue) Then
                DateWhereExpression = "slip_date <= '" & Date.FromOADate(DateToValue.Value.Date.ToOADate).ToShortDateString & "'"
            ElseIf DateFromValue.HasValue AndAlso DateToValue.HasValue Then
                DateWhereExpression = "slip_date BETWEEN '" & Date.FromOADate(DateFromValue.Value.Date.ToOADate).ToShortDateString & "' AND '" & Date.FromOADate(DateToValue.Value.Date.ToOADate).ToShortDateString & "'"
            End If
            If DateWhereExpression <> String.Empty Then
                Dim list As DataTable = New DataTable
                Dim cnGlobal As SqlConnection = Session("cnGlobal")
                list = gf_GetDataTable2(cnGlobal, "SELECT DISTINCT project_id from time_expense WHERE " & DateWhereExpression)
                If (Not list Is Nothing) AndAlso list.Rows.Count > 0 Then
                    statement = statement & " AND PROJID IN (" & String.Join(",", list.AsEnumerable() _
                                .Select(Function(d As DataRow) "'" & (d.Field(Of Guid)(0)).ToString() & "'").ToArray()) & ")"
                Else
                    'there is no project match the filter condition return no records
                    statement = statement & " AND PROJID = '" & Guid.Empty.ToString & "'"
                End If
            End If
            Dim invoicemethod As String
            If Not String.IsNullOrEmpty(ddlinvmethod.SelectedValue) Then
                invoicemethod = ddlinvmethod.SelectedValue
                statement = statement & " AND invoice_method= '" & invoicemethod & "'"
            Else
                invoicemethod = String.Empty
            End If
            ' Filter values are passed to the fetch only when the cache is empty; while the cache
            ' holds a view, later changes take effect through RowFilter alone.
            If Session("Billing_Projects") Is Nothing Then
                Dim tblList As DataTable
                tblList = Invoice.gf_GetBillingProjects(String.Empty, selStatus, DateFromValue, DateToValue, clientId, principalId, invoicemethod, clientCompany)

                ' Keeps ids of all fetched rows, not only the filtered ones; fpFillFilters narrows
                ' its dropdowns to these projects.
                Me.lst_PID = (From p As DataRow In tblList _
                      Select p.Field(Of Guid)("p_id")).ToList()
                Session("lst_PID") = Me.lst_PID
                Session("Billing_Projects") = New DataView(tblList)
            End If
            Dim dataView1 As DataView
            dataView1 = Session("Billing_Projects")
            ' The cached view is shared across postbacks, so its old filter is cleared before the
            ' new one is set.
            dataView1.RowFilter = String.Empty
            dataView1.Sort = Me.ViewState("sortBy")


            ' Removes a leading "And " in case the string starts with a connector; with the
            ' clauses above it normally starts with "status =".
            statement = statement.Trim()
            statement = If(statement.StartsWith("And "), statement.Substring(4), statement)

            statement = If(statement.Trim().StartsWith("And"), statement.Trim().Substring(3), statement)
            If Not String.IsNullOrEmpty(statement) Then dataView1.RowFilter = statement

            ' With no matching rows, one blank row from a clone of the schema is bound so the grid
            ' still draws its columns, and its cells are then emptied.
            If dataView1.Count = 0 Then
                Dim newtable As DataTable = Nothing
                newtable = dataView1.ToTable.Clone()
                newtable.Rows.Add(newtable.NewRow())
                projectsGrd.DataSource = newtable
                projectsGrd.DataBind()
                Dim columnsCount As Integer = projectsGrd.Rows(0).Cells.Count
                For i As Integer = 0 To columnsCount - 1
                    projectsGrd.Rows(0).Cells(i).Text = ""
                Next

            Else
                projectsGrd.DataSource = dataView1
                projectsGrd.DataBind()
            End If

            ' dtResult receives every row of the filtered view (ToTable honours RowFilter), so
            ' these totals cover all matching projects across every page, unlike the page totals
            ' set just below.
            Dim dtResult As DataTable = New DataTable
            dtResult = dataView1.Table.Clone
            dataView1.ToTable().Select(statement)
            For Each dr As DataRow In dataView1.ToTable.Rows
                dtResult.ImportRow(dr)
            Next
            lblNoPro.Text = dtResult.Rows.Count
            ' On an empty table Compute returns DBNull, so the label gets empty text.
            lblInvTotals.Text = dtResult.Compute("Sum(LASTINVAMNT)", "").ToString
            lblBalanceDue.Text = dtResult.Compute("Sum(BAL)", "").ToString
            lblinvoicedTodate.Text = dtResult.Compute("Sum(TINV)", "").ToString
            lblTotalPaid.Text = dtResult.Compute("Sum(TPAID)", "").ToString

            ' Page totals were added up by RowDataBound during the DataBind just above, so these
            ' assignments must come after binding.
            lblPInvTotals.Text = iINvTot
            lblPBalanceDue.Text = iPbal
            lblPinvoicedTodate.Text = iInvd
            lblPTotalPaid.Text = iPaid
            ' Stores the filtered ids as a quoted, comma-separated list such as "'id1','id2'",
            ' ready to use inside an SQL IN clause.
            Session("flteredProjList") = String.Join(",", (From d As DataRow In dtResult Select "'" & (Convert.ToString(d.Field(Of Guid)("p_id"))) & "'").ToArray)

        Catch ex As Exception
            ' Any error is only traced; the grid and labels keep whatever state they reached
            ' before it.
            Trace.Write(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Adds tooltips, shortens long text, abbreviates invoice methods, disables selection for some
    ''' rows and adds each data row's amounts into the page totals.
    ''' </summary>
    Protected Sub projectsGrd_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles projectsGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To e.Row.Cells.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " + projectsGrd.Columns(i).HeaderText
            Next
        End If
        If e.Row.RowType = DataControlRowType.DataRow Then
            For i As Integer = 0 To projectsGrd.Columns.Count - 1
                ' GridView renders an empty cell as "&nbsp;", so such cells get no tooltip.
                If e.Row.Cells(i).Text <> "&nbsp;" Then e.Row.Cells(i).ToolTip = e.Row.Cells(i).Text
            Next
            ' Columns 1 to 3 are cut to 20 characters plus "..."; the tooltip set above still
            ' holds the full text.
            If e.Row.Cells(1).Text.Length > 20 Then
                e.Row.Cells(1).Text = e.Row.Cells(1).Text.Substring(0, 20) & "..."
            End If
            If e.Row.Cells(2).Text.Length > 20 Then
                e.Row.Cells(2).Text = e.Row.Cells(2).Text.Substring(0, 20) & "..."
            End If
            If e.Row.Cells(3).Text.Length > 20 Then
                e.Row.Cells(3).Text = e.Row.Cells(3).Text.Substring(0, 20) & "..."
            End If
            If e.Row.Cells(9).Text.ToUpper = "STIPULATED SUM" Then
                e.Row.Cells(9).Text = "Stipulated"
            ElseIf e.Row.Cells(9).Text.ToUpper = "PERCENT OF CONSTRUCTION" Then
                e.Row.Cells(9).Text = "POC"
            ElseIf e.Row.Cells(9).Text.ToUpper = "MULTIPLE OF DSE/DPE" Then
                e.Row.Cells(9).Text = "DSE/DPE"
            End If
            ' When cell 13 reads "1", the row's checkbox is disabled so the project can't be
            ' picked for invoicing.
            If e.Row.Cells(13).Text.ToString = "1" Then
                DirectCast(e.Row.Cells(7).FindControl("chkSelect"), System.Web.UI.WebControls.CheckBox).Enabled = False

            End If
            ' Each amount is read back from its formatted label text and turned into a Decimal
            ' before it is added to its page total.
            iPbal += gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(DirectCast(e.Row.FindControl("lblTotalPaidAmt"), Label).Text)
            iINvTot += gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(DirectCast(e.Row.FindControl("lblLastInvAmt"), Label).Text)
            iInvd += gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(DirectCast(e.Row.FindControl("lblTotalInvAmt"), Label).Text)
            iPaid += gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(DirectCast(e.Row.FindControl("lblPaidAmt"), Label).Text)

        End If
    End Sub
    Protected Sub projectsGrd_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles projectsGrd.PageIndexChanging
        ' The new index has to be set before fillGrid so the rebind shows the requested page.
        projectsGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    ''' <summary>
    ''' fillGrid runs first and binds with the previous sort. The direction actually used comes from
    ''' the header loop, which reads the clicked column's CSS class: no-sort or ASC becomes DESC,
    ''' and DESC becomes ASC. The grid is then re-sorted and rebound.
    ''' </summary>
    Protected Sub projectsGrd_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles projectsGrd.Sorting
        fillGrid()

        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortBy") = e.SortExpression.ToString() & " " & "DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBy") = e.SortExpression.ToString() & " " & "ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortBy") = e.SortExpression.ToString() & " " & "DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString()
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        Me.ViewState("sortBy") = e.SortExpression
        Dim fs_HeaderLoc As String
        ' Column 0 is never checked. Clicking a header marked gridHeaderSortDESC, for example,
        ' changes it to gridHeaderSortASC and sets sortBy to "<expr> ASC"; every other sortable
        ' header is reset to gridHeaderNoSort, keeping textalignright.
        For i As Integer = 1 To projectsGrd.Columns.Count - 1
            If projectsGrd.Columns(i).SortExpression <> "" Then
                If e.SortExpression = projectsGrd.Columns(i).SortExpression Then
                    If projectsGrd.Columns(i).HeaderStyle.CssClass.ToString().Contains("gridHeaderNoSort") Then
                        projectsGrd.Columns(i).HeaderStyle.CssClass = projectsGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        fs_HeaderLoc = i & "|gridHeaderSortDESC"
                        Me.ViewState("sortBy") = e.SortExpression.ToString() & " " & "DESC"
                    ElseIf projectsGrd.Columns(i).HeaderStyle.CssClass.ToString().Contains("gridHeaderSortASC") Then
                        projectsGrd.Columns(i).HeaderStyle.CssClass = projectsGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        fs_HeaderLoc = i & "|gridHeaderSortDESC"
                        Me.ViewState("sortBy") = e.SortExpression.ToString() & " " & "DESC"
                    ElseIf projectsGrd.Columns(i).HeaderStyle.CssClass.ToString().Contains("gridHeaderSortDESC") Then
                        projectsGrd.Columns(i).HeaderStyle.CssClass = projectsGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        fs_HeaderLoc = i & "|gridHeaderSortASC"
                        Me.ViewState("sortBy") = e.SortExpression.ToString() & " " & "ASC"
                    Else
                        If projectsGrd.Columns(i).HeaderStyle.CssClass.ToString().Contains("textalignright") Then
                            projectsGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                        Else
                            projectsGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                Else
                    If projectsGrd.Columns(i).HeaderStyle.CssClass.ToString().Contains("textalignright") Then
                        projectsGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        projectsGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            End If
        Next
        ' The saved value has the form "index|class|sortBy", for example
        ' "4|gridHeaderSortDESC|TINV DESC", which is the layout fp_getGridSortOrder splits into
        ' its three parts.
        Dim key As String = "BillingProjectSortOrder|" & Session("gs_user_Id").ToString
        Dim value As String = fs_HeaderLoc & "|" & ViewState("sortBy")
        gf_WriteSettings("", key, value)

        ' After fillGrid the data source is the cached, filtered DataView; it is copied into a new
        ' view so the new sort can be applied without changing the session copy.
        Dim dv As DataView = TryCast(projectsGrd.DataSource, DataView)
        If dv IsNot Nothing Then
            Dim dtSource As DataTable = dv.ToTable()
            If dtSource IsNot Nothing Then
                ' The page totals are reset because the DataBind below fires RowDataBound again,
                ' which would otherwise add each row a second time.
                iINvTot = Nothing
                iPbal = Nothing
                iInvd = Nothing
                iPaid = Nothing

                Dim dataView As DataView = New DataView(dtSource)
                dataView.Sort = CStr(Me.ViewState("sortBy"))

                projectsGrd.DataSource = dataView.ToTable()
                projectsGrd.DataBind()
                lblPInvTotals.Text = iINvTot
                lblPBalanceDue.Text = iPbal
                lblPinvoicedTodate.Text = iInvd
                lblPTotalPaid.Text = iPaid

            End If
        End If


    End Sub

    ''' <summary>
    ''' Fills the filter dropdowns. Clients, principals and leaders come only from the fetched
    ''' projects of the current client (ol_client_id); departments and companies are not narrowed
    ''' that way. Each list gets a blank first item that fillGrid reads as "no filter". Any error is
    ''' swallowed.
    ''' </summary>
    Private Sub fpFillFilters()
        Try
            lst_PID = If(Session("lst_PID") Is Nothing, Nothing, Session("lst_PID"))
            ' Without the id list from fillGrid the dropdowns are left unfilled.
            If lst_PID Is Nothing Then Exit Sub
            Dim proId(lst_PID.Count - 1) As String
            For i As Integer = 0 To lst_PID.Count - 1
                proId(i) = "'" + lst_PID(i).ToString + "'"
            Next
            Dim statement As String
            statement = " SELECT DISTINCT C.contact_name, C.contact_id" &
                " FROM project P" &
                    "	INNER JOIN contact C" &
                    "	ON P.contact_id = C.contact_id " &
                " WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString & "'"
            ' An empty id list skips the IN clause, so every project of the current client is
            ' used.
            If lst_PID.Count > 0 Then statement = statement & " AND P.project_id IN (" & String.Join(", ", proId) & ")"
            statement = statement & " ORDER BY C.contact_name ASC"
            Dim CNN As SqlConnection = HttpContext.Current.Session("cnGlobal")
            Dim tblList As DataTable
            tblList = gf_GetDataTable2(CNN, statement)
            Dim dtNewRow As DataRow = tblList.NewRow

            ' add an empty row.
            dtNewRow(0) = ""
            ' Guid.Empty as the blank item's value is what fillGrid's Guid.Empty check treats as
            ' no client filter.
            dtNewRow(1) = Guid.Empty
            tblList.Rows.InsertAt(dtNewRow, 0)
            ddlclients.DataSource = tblList
            ddlclients.DataTextField = "contact_name"
            ddlclients.DataValueField = "contact_id"
            ddlclients.DataBind()
            tblList.Dispose()
            statement = "SELECT DISTINCT C.contact_name," &
                "	U.user_id" &
                " FROM project P" &
                " INNER JOIN user_table U" &
                " ON P.principle_id = U.user_id" &
                " INNER JOIN contact C" &
                " ON U.contact_id = C.contact_id" &
                " WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString & "'"
            If lst_PID.Count > 0 Then statement = statement & " AND P.project_id IN (" & String.Join(", ", proId) & ")"
            statement = statement & " ORDER BY C.contact_name ASC"
            CNN = HttpContext.Current.Session("cnGlobal")
            tblList = gf_GetDataTable2(CNN, statement)
            dtNewRow = tblList.NewRow

            ' add an empty row.
            dtNewRow(0) = ""
            dtNewRow(1) = Guid.Empty
            tblList.Rows.InsertAt(dtNewRow, 0)
            ddlprincipal.DataSource = tblList
            ddlprincipal.DataTextField = "contact_name"
            ddlprincipal.DataValueField = "user_id"
            ddlprincipal.DataBind()
            tblList.Dispose()
            statement = "SELECT DISTINCT C.contact_name," &
                "	U.user_id" &
                " FROM project P" &
                " INNER JOIN user_table U" &
                " ON P.project_leader_id = U.user_id" &
                " INNER JOIN contact C" &
                " ON U.contact_id = C.contact_id" &
                " WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString & "'"
            If lst_PID.Count > 0 Then statement = statement & " AND P.project_id IN (" & String.Join(", ", proId) & ")"
            statement = statement & " ORDER BY C.contact_name ASC"
            CNN = HttpContext.Current.Session("cnGlobal")
            tblList = gf_GetDataTable2(CNN, statement)
            dtNewRow = tblList.NewRow

            ' add an empty row.
            dtNewRow(0) = ""
            dtNewRow(1) = Guid.Empty
            tblList.Rows.InsertAt(dtNewRow, 0)
            ddlleader.DataSource = tblList
            ddlleader.DataTextField = "contact_name"
            ddlleader.DataValueField = "user_id"
            ddlleader.DataBind()
            tblList.Dispose()
            ' Both columns come back named department; DataValueField binds to the first, which
            ' the blank row sets to "", and fillGrid's IsNullOrEmpty test then skips the
            ' department filter.
            statement = "select Distinct  department ,department  from project where  IsNull(department,'') <> ''"
            CNN = HttpContext.Current.Session("cnGlobal")
            tblList = gf_GetDataTable2(CNN, statement)
            dtNewRow = tblList.NewRow

            ' add an empty row.
            dtNewRow(0) = ""
            dtNewRow(1) = Guid.Empty
            tblList.Rows.InsertAt(dtNewRow, 0)
            ddlDepartment.DataSource = tblList
            ddlDepartment.DataTextField = "department"
            ddlDepartment.DataValueField = "department"
            ddlDepartment.DataBind()
            tblList.Dispose()
            statement = "select distinct contact.company_name as Text,contact.company_name as Value from contact " &
                        " inner join address on contact.contact_id = address.contact_id" &
                        " inner join project on contact.contact_id = project.contact_id" &
                        " where address.billing_flag = 1 and contact.company_name is not null"
            CNN = HttpContext.Current.Session("cnGlobal")
            tblList = gf_GetDataTable2(CNN, statement)
            dtNewRow = tblList.NewRow

            ' add an empty row.
            dtNewRow(0) = ""
            ' An empty value on the blank company row means fillGrid adds no company_name clause.
            dtNewRow(1) = String.Empty
            tblList.Rows.InsertAt(dtNewRow, 0)
            ddlClientCompany.DataSource = tblList
            ddlClientCompany.DataTextField = "Text"
            ddlClientCompany.DataValueField = "Value"
            ddlClientCompany.DataBind()
            tblList.Dispose()
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' One handler serves every filter control, so any change rebuilds the RowFilter over the
    ''' cached data without fetching again.
    ''' </summary>
    Protected Sub ddlProjectStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlProjectStatus.SelectedIndexChanged, ddlslipStatus.SelectedIndexChanged, ddlDepartment.SelectedIndexChanged, _
        ddlclients.SelectedIndexChanged, ddlClientCompany.SelectedIndexChanged, ddlleader.SelectedIndexChanged, ddlprincipal.SelectedIndexChanged, ddlinvmethod.SelectedIndexChanged, startTxt.TextChanged, toTxt.TextChanged
        fillGrid()
    End Sub

    ''' <summary>
    ''' Hands the fetched project ids to the project list page through Search's table and current
    ''' table, then sends the parent window to that page in search mode.
    ''' </summary>
    Protected Sub lnkList_Click(sender As Object, e As EventArgs) Handles lnkList.Click
        Try
            Dim projectIDsList As List(Of Guid) = TryCast(Session("lst_PID"), List(Of Guid))
            If projectIDsList IsNot Nothing AndAlso projectIDsList.Count <> 0 Then
                Dim proId(projectIDsList.Count - 1) As String
                For i As Integer = 0 To projectIDsList.Count - 1
                    proId(i) = "'" + projectIDsList(i).ToString + "'"
                Next
                Search.SearchedDataTable = TypeHelper.gf_GetDataTable(ProjectList.sSQLALL + " Project " & " where project_id IN (" & String.Join(", ", proId) & ") ORDER BY project_number DESC")
                Search.currentTable = "Project"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "redirct", "javascript: parent.window.location = '../Project/ProjectList.aspx?Page=Project&requestFromSearch=true';", True)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Generates an invoice for each ticked row on the current grid page, can preview them in bulk,
    ''' refreshes the grid, and saves the invoice date for the next visit.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(ByVal sender As Object, e As System.EventArgs) Handles btnGenerateInvoice.Click
        Dim strBillingID As String
        Dim BillIDCount As Integer
        Dim BillingIDArray() As String
        Try
            Dim strSelected As String
            Dim InvoicesGenerated As Boolean = False
            ' When the invoice date can't be parsed, today's date is used instead.
            If Not IsDate(txtInvoiceDate.Text) Then
                hdninvoicedate.Value = Now.Date
            Else
                hdninvoicedate.Value = txtInvoiceDate.Text
            End If
            For i As Integer = 0 To projectsGrd.Rows.Count - 1
                strSelected = DirectCast(projectsGrd.Rows(i).FindControl("hdnSltd"), HiddenField).Value
                If strSelected <> "" Then
                    ' The hidden field's string is converted to Boolean here, so only a "True"
                    ' value generates an invoice.
                    If strSelected Then
                        Dim projId As String = DirectCast(projectsGrd.Rows(i).FindControl("hdnpid"), Label).Text
                        Dim dtStrtDate As String
                        Dim dtToDate As String
                        ' With no from-date the range starts at 01/01/2000; with no to-date it
                        ' ends at the invoice date.
                        If startTxt.Text = "" Then
                            dtStrtDate = "01/01/2000"
                        Else
                            dtStrtDate = startTxt.Text
                        End If
                        If toTxt.Text = "" Then
                            dtToDate = hdninvoicedate.Value
                        Else
                            dtToDate = toTxt.Text
                        End If
                        strBillingID = Invoice.gf_GenerateInvoice(projId, Me, hdninvoicedate.Value, dtStrtDate, dtToDate, False, False, False, "")
                        InvoicesGenerated = True
                    End If
                    If strBillingID <> String.Empty Then
                        BillIDCount = BillIDCount + 1
                        ReDim Preserve BillingIDArray(BillIDCount)
                        BillingIDArray(BillIDCount - 1) = strBillingID
                    End If
                End If
            Next
            If chkPreview.Checked AndAlso BillingIDArray IsNot Nothing AndAlso BillingIDArray.Length > 0 Then
                Invoice.gf_BulkPreviewInvoice(BillingIDArray, "PROJECTS")
            End If

            ' Invoicing changes the project amounts, so the cache is dropped to make fillGrid
            ' fetch fresh data.
            If InvoicesGenerated Then
                Session("Billing_Projects") = Nothing
                fillGrid()

            End If

            ' Saved under the key Page_Load reads on first load, so the next visit starts with the
            ' same invoice date.
            gf_WriteSettings("", "INVOICEDATE", gf_ConvertToSystemDate(hdninvoicedate.Value))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Display formats are applied here, after every handler has set its values, so the date boxes
    ''' and all eight total labels show in the user's date and currency formats.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        gf_ApplyFormat(AOCulture.Format.AODate, startTxt, toTxt, txtInvoiceDate)
        gf_ApplyFormat(AOCulture.Format.AOCurrency, lblBalanceDue, lblinvoicedTodate, lblInvTotals, lblTotalPaid, lblPBalanceDue, lblPinvoicedTodate, lblPInvTotals, lblPTotalPaid)

    End Sub
    Protected Sub cmdcleardate_Click(sender As Object, e As ImageClickEventArgs) Handles cmdcleartodate.Click, cmdclearfromdate.Click
        Try
            ' Both clear buttons share this handler; the sender's ID tells which date box to empty
            ' before the grid is refiltered.
            If DirectCast(sender, ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""

            ElseIf DirectCast(sender, ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""
            End If
            fillGrid()
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub ddlrowsno_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlrowsno.SelectedIndexChanged
        Dim keyId As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "_" + projectsGrd.ID + "_" & Session("gs_user_Id")
        ' The item text is saved, while Page_Load restores it into SelectedValue, so each item's
        ' text and value must match for the choice to come back.
        Dim InputString As String = ddlrowsno.SelectedItem.Text
        gf_WriteSettings("", keyId, InputString)
        fillGrid()
    End Sub

    ''' <summary>
    ''' Reads the "index|class|sortBy" setting written by projectsGrd_Sorting; with no setting the
    ''' sort is "contact_name ASC". Otherwise part 2 becomes the sort and part 1 the class of the
    ''' column at part 0, keeping textalignright. A malformed value is swallowed by the Catch.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim sortFunction As String
            Dim inputstring As String = ""
            Dim keyId As String = "BillingProjectSortOrder|" + Session("gs_user_Id")
            sortFunction = gf_GetSettings(inputstring, keyId, "", "String")
            If sortFunction = "" Then
                ViewState("sortBy") = "contact_name ASC"
            Else
                ViewState("sortBy") = sortFunction.Split("|")(2)
                Dim iGridLoc As Integer = sortFunction.Split("|")(0)
                If projectsGrd.Columns(iGridLoc).HeaderStyle.CssClass.ToString().Contains("textalignright") Then
                    projectsGrd.Columns(iGridLoc).HeaderStyle.CssClass = "textalignright " + sortFunction.Split("|")(1)
                Else
                    projectsGrd.Columns(iGridLoc).HeaderStyle.CssClass = sortFunction.Split("|")(1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


End Class

Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture
#Region " Imports "
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.Configuration
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Net.Mail
#End Region

''' <summary>
''' Project Invoices Form
''' </summary>
Partial Class ProjectInvoiceBase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Running project totals. They are fetched only on the first load, cached in
    ''' Session("ProjectTotalInvoice") and Session("ProjectTotalPaid"), and re-read from Session on
    ''' every request, so postbacks show the same figures without querying again.
    ''' </summary>
    Dim _totalinvoiced As Decimal = 0.0
    Dim _totalpaid As Decimal = 0.0

    ''' <summary>
    ''' Public date bounds set ten years inside the range of Date: Date.MinValue.AddYears(10) gives
    ''' the first day of year 11, and Date.MaxValue.AddYears(-10) gives the last day of year 9989.
    ''' </summary>
    Public fdate As Date = Date.MinValue.AddYears(10)
    Public tdate As Date = Date.MaxValue.AddYears(-10)
    ''' <summary>
    ''' Set from Session("Pid") by both grid-fill methods. If that value is not a valid Guid, the
    ''' Guid constructor throws and the caller's Catch block handles it.
    ''' </summary>
    Private projectId As Guid?

    ' This method will be called on page load

#Region " Web Form Designer Generated Code "

#End Region

#Region "Page_ Load Events"
    ''' <summary>
    ''' Runs on every request in this order: session check, mirroring the date filters into Session,
    ''' first-load setup or a date-triggered grid refill, dispatch of named postback targets, and
    ''' finally recomputing the paid and balance boxes from the cached totals.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Prevents the white screen when the session times out and the user still uses this form
        If Session("ID") <> Session.SessionID Then
            ' A mismatch between Session("ID") and the live session id means the session was
            ' replaced. The expiry message is written and Response.End stops the request, so
            ' nothing below runs against empty session values.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' The filter text is copied into Session before any branch, so these two keys always hold
        ' the values posted with the current request.
        Session("invoicefromdate") = invoicefromdateTxt.Text
        Session("invoicetodate") = invoicetodateTxt.Text

        ' When the page is first time loaded
        If Not Page.IsPostBack Then
            'Check if the user has the full permission to edit the billing information, Billing+ Expense Reports or if he has only permission to see, in that case some options
            'will be unavailable.
            If Session("ProjectSec")(70) = "0" Then
                ' Position 70 of the ProjectSec session value decides both flags. hdnCanCreateInv
                ' is written only when that position is "0"; otherwise it keeps its markup value.
                hdnInvoice.Value = "0"
                hdnCanCreateInv.Value = "0"
            Else
                hdnInvoice.Value = "1"
            End If
            ' If don't have permission to edit the invoices
            If Session("ProjectSec")(75) = "0" Then
                hdnCanEditinvoice.Value = "0"
            Else
                hdnCanEditinvoice.Value = "1"
            End If
            ' Position 77 is tested first and position 79 only when 77 is not "0". When neither is
            ' "0", hdnInvoiceEdit keeps whatever value it already had.
            If Session("ProjectSec")(77) = "0" Then
                hdnInvoiceEdit.Value = "0&Preview and Print Invoices"
            ElseIf Session("ProjectSec")(79) = "0" Then
                hdnInvoiceEdit.Value = "0&View Invoices"
            End If

            billingclientTxt.Text = Session("clientname").ToString()
            ' hdnClientId is set only when a client id is present, so an empty session value
            ' leaves the field unchanged.
            If Session("clientid").ToString() <> String.Empty Then
                hdnClientId.Value = Session("clientid").ToString()
            End If

            ' Appending "" turns a missing Session("Pid") into an empty string, so the test does
            ' not throw. Without a project both totals stay 0, and 0 is what gets cached below.
            If (Session("Pid") & "") <> "" Then
                'Get Invoice Amount of Project
                _totalinvoiced = Project.gf_ProjectTotalInvoiced(New Guid(Session("Pid").ToString()), CShort(Session("gs_ol_client")), True)
            End If
            If (Session("Pid") & "") <> "" Then
                'Get Total paid of Project
                _totalpaid = Project.gf_ProjectTotalPaid(New Guid(Session("Pid").ToString()), CShort(Session("gs_ol_client")))
            End If
            ' These cached values are what the code after the postback dispatch converts with CDec
            ' on every request, including this one.
            Session("ProjectTotalInvoice") = _totalinvoiced
            Session("ProjectTotalPaid") = _totalpaid
            ' Must run before lf_FillInvoiceGrid, because the grid query appends
            ' ViewState("sortBy") as its ORDER BY clause.
            fp_getGridSortOrder()
            lf_FillInvoiceGrid()
            gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectBilling&BillingTab=InvoiceBtn", Session("pid"))

            'Check for DraftInvoice.

            If Invoice.HasDraftInvoice(Guid.Parse(Session("pid")).ToString(), "1") = "0" Then
                'There is no draft
                lnkCreateInv.Visible = True
                ' A return of "0" from HasDraftInvoice means no draft exists: creating is offered,
                ' and the delete and finalize links are hidden.
                lnkDeleteDraft.Visible = False
                lnkCreateInv.Disabled = False
                lnkFinDraft.Visible = False
            Else
                ' Any other return means a draft exists: the create link is hidden and disabled,
                ' and the delete and finalize links are shown.
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkCreateInv.Disabled = True
                lnkFinDraft.Visible = True
            End If
            ' Loads the saved invoice date and cut-off dates into the text boxes and hidden fields
            ' that btnGenerateInvoice_Click later reads back.
            Call fp_fillDates()

            ' Single quotes in the project id are doubled before the id goes into the literal. The
            ' scalar result is stored in hdnHelper for the client side.
            hdnHelper.Value = gf_ExecuteQueryScalar("SELECT project_type_display FROM project WHERE project_id = '" & Replace(CStr(Context.Session("pid")), "'", "''") & "'", Context.Session("cnGlobal"))
        ElseIf Page.Request.Params.Get(postEventSourceID) = "invoicetodateTxt" Or Page.Request.Params.Get(postEventSourceID) = "invoicefromdateTxt" Then
            ' On a postback the grid is requeried only when one of the date boxes raised it. Other
            ' postbacks either rebind in their own handlers or keep the grid as rendered.
            lf_FillInvoiceGrid()
        End If

        ' postEventSourceID is the page's event-target field name. Each trimmed target is compared
        ' independently, except finalize and delete, which are mutually exclusive through ElseIf.
        If Page.IsPostBack Then
            If Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).Trim() = "rptPrintStatement" Then RunPrintStatement()
                If Request.Form(postEventSourceID).Trim() = "rptPrintSummary" Then RunPrintSummary()
                If Request.Form(postEventSourceID).Trim() = "sendEmails" Then Call fp_EmailInvoices(True, "Client", "EMAIL")
                If Request.Form(postEventSourceID).Trim() = "fp_FinalizeDraft" Then
                    fp_FinalizeDraft()
                ElseIf Request.Form(postEventSourceID).Trim() = "fp_deleteDraft" Then
                    fp_deleteDraft()
                End If
            End If
        End If

        ' CDec of a missing Session value yields 0. Example: 1500 invoiced and 400 paid show a
        ' paid box of 400 and a balance of 1100, before Page_PreRender applies currency
        ' formatting.
        _totalinvoiced = CDec(Session("ProjectTotalInvoice"))

        _totalpaid = CDec(Session("ProjectTotalPaid"))

        totalpaidTxt.Text = _totalpaid.ToString()
        projectbalanceTxt.Text = (_totalinvoiced - _totalpaid).ToString()

        gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Builds a PROJNO filter from the project number and asks report.PrintReport for the "Invoice
    ''' Statement" report. l_s_sortby is never assigned, so it is passed as Nothing. Any exception
    ''' is discarded, so a failed report simply opens no window.
    ''' </summary>
    Private Sub RunPrintStatement()
        Dim l_i_ReportType As Integer
        Dim l_s_ReportName, l_s_sortby As String
        Try
            'Set the following to print based on current selections
            l_i_ReportType = 0 'ReportType.Report_Detail
            l_s_ReportName = "Invoice Statement"
            'find project number
            Dim l_s_ProjectNumber As String = gf_ExecuteQueryScalar("select project_number from project where project_id='" & Session("pid").ToString().Replace("'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
            Dim l_s_Filter As String = "PROJNO = '" & l_s_ProjectNumber & "'"
            Dim l_s_ReportPreviewName As String = "ReportDocument_" & l_s_ReportName

            ' The popup opens only when PrintReport returns an empty string and a document was
            ' stored in Session under "ReportDocument_" plus the report name.
            If report.PrintReport(l_s_ReportName, l_i_ReportType, l_s_sortby, Nothing, Nothing, Nothing, False, l_s_Filter, "") = String.Empty AndAlso Not Session(l_s_ReportPreviewName) Is Nothing Then
                ' Server.UrlEncode turns the space in "ReportDocument_Invoice Statement" into "+",
                ' so ReportCenter receives the session key as a single query value.
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(l_s_ReportPreviewName) & "','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            End If
        Catch ex As Exception
            ' NOTE: In the future - we will want to log this error, rather than allowing an error message to be displayed.
            ' NOTE: For now, we will forget about the error, because it doesn't matter to the user.
        End Try
    End Sub

    ''' <summary>
    ''' Requeries the non-draft invoices of the current project and rebinds the grid. Balance is
    ''' invoice_amount minus the sum of transaction_items amounts for that invoice; the LEFT JOIN
    ''' gives invoices without payments a Payments of NULL, which is treated as 0. Example: an
    ''' invoice of 1000 with payments of 300 and 200 shows a balance of 500.
    ''' </summary>
    Private Sub lf_FillInvoiceGrid()
        Try
            Me.projectId = New Guid(Session("Pid").ToString())
            If projectId IsNot Nothing Then
                Dim _invoiceFromDate As Date? = Nothing
                Dim _invoiceToDate As Date? = Nothing


                ' An empty box leaves its bound as Nothing, so no condition is added for that
                ' side. Text is converted from the user's display format by
                ' gf_ConvertToSystemDate.
                If invoicefromdateTxt.Text <> "" Then
                    _invoiceFromDate = gf_ConvertToSystemDate(invoicefromdateTxt.Text)
                End If
                If invoicetodateTxt.Text <> "" Then
                    _invoiceToDate = gf_ConvertToSystemDate(invoicetodateTxt.Text)
                End If

                ' NULL amounts become 0 through COALESCE or ISNULL. EXP adds expense and markup,
                ' TAX adds both tax amounts, FLAG is a bit from flag_fully_paid, and Lock Icon is
                ' '1' only for exported invoices and NULL otherwise. ol_client_id is fixed to 1.
                Dim strQueryRev As String = "SELECT  I.invoice_id, CAST(COALESCE (flag_fully_paid, 0) AS bit) AS FLAG, I.invoice_date, I.invoice_number, I.invoice_method," &
                                  " COALESCE(I.cap_amount,0) AS CAP, COALESCE(I.no_cap_amount,0) AS NOCAP, COALESCE(I.expense_amount,0) + COALESCE(I.expense_markup_amount,0) AS EXP," &
                                  " COALESCE(I.clc_total_adjustment,0) AS ADJUST, COALESCE(I.interest,0) AS INTEREST, ISNULL(tax_amount1, 0) + ISNULL(tax_amount2, 0)  AS TAX, COALESCE(I.invoice_amount,0) AS TOTAL," &
                                  " CASE WHEN I.flag_accounting_export = 1 THEN '1' END AS 'Lock Icon', COALESCE(I.invoice_amount,0) - COALESCE(Payments, 0) As Balance" &
                                  " FROM invoice I LEFT JOIN (SELECT invoice_id, SUM(amount) AS Payments FROM transaction_items GROUP BY invoice_id) T ON I.invoice_id = T.invoice_id" &
                                  " WHERE I.project_id = '" + projectId.ToString() + "' AND  I.ol_client_id = " + "1" + " AND  (I.flag_draft IS NULL OR I.flag_draft = 0) "
                If _invoiceFromDate IsNot Nothing Then
                    ' Dates are written in ISO form with the invariant culture, so the string SQL
                    ' Server receives does not depend on the server's or the user's culture
                    ' settings.
                    strQueryRev = strQueryRev + "AND I.invoice_date >= '" & _invoiceFromDate.Value.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' "
                End If

                If _invoiceToDate IsNot Nothing Then
                    strQueryRev = strQueryRev + "AND I.invoice_date <= '" & _invoiceToDate.Value.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' "
                End If
                ' ViewState("sortBy") holds a column plus direction, such as "invoice_date ASC".
                ' It comes from fp_getGridSortOrder or the Sorting handler; without it the rows
                ' come back in no guaranteed order.
                If Me.ViewState("sortBy") IsNot Nothing Then
                    strQueryRev += "ORDER By " & Me.ViewState("sortBy") & ""
                End If
                Dim dtProjectsRev As New DataTable()
                dtProjectsRev = TypeHelper.gf_GetDataTable(strQueryRev)

                projectinvoicesGrd.DataSource = dtProjectsRev
                projectinvoicesGrd.DataBind()
            End If

        Catch ex As Exception
            ' Errors go only to the trace log, and the grid keeps whatever it was last bound to.
            Trace.Warn(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Writes the footer totals, using the same project and date filter as the grid. A missing
    ''' bound is replaced by DateTime.MinValue or DateTime.MaxValue, so the helper always gets a
    ''' full range. The row is changed in place and is called from RowDataBound for the footer.
    ''' </summary>
    Private Sub lf_FillInvoiceGridTotalDetail(ByRef footerrow As GridViewRow)

        Try
            Me.projectId = New Guid(Session("Pid").ToString())
            If projectId IsNot Nothing Then
                Dim _invoiceFromDate As Date
                Dim _invoiceToDate As Date


                If invoicefromdateTxt.Text <> "" Then
                    _invoiceFromDate = gf_ConvertToSystemDate(invoicefromdateTxt.Text)
                Else
                    _invoiceFromDate = DateTime.MinValue
                End If
                If invoicetodateTxt.Text <> "" Then
                    _invoiceToDate = gf_ConvertToSystemDate(invoicetodateTxt.Text)
                Else
                    _invoiceToDate = DateTime.MaxValue
                End If
                Dim dtTotalInvoice As DataTable
                dtTotalInvoice = Invoice.gf_GetProjectInvoicesTotalDetail(projectId, CType(1, Short), _invoiceFromDate, _invoiceToDate)

                ' Footer cells stay empty when the helper returns Nothing or no rows.
                If dtTotalInvoice IsNot Nothing AndAlso dtTotalInvoice.Rows.Count > 0 Then
                    ' Cells 6 to 10 receive Cap, noCap, expenseAmount, total and Balance,
                    ' formatted to 2 decimals. These indices must match the column order in the
                    ' markup, or totals land under the wrong headings.
                    footerrow.Cells(6).Text = gf_ApplyCurrencyFormat(dtTotalInvoice(0)("Cap"), 2)
                    footerrow.Cells(7).Text = gf_ApplyCurrencyFormat(dtTotalInvoice(0)("noCap"), 2)
                    footerrow.Cells(8).Text = gf_ApplyCurrencyFormat(dtTotalInvoice(0)("expenseAmount"), 2)
                    footerrow.Cells(9).Text = gf_ApplyCurrencyFormat(dtTotalInvoice(0)("total"), 2)
                    footerrow.Cells(10).Text = gf_ApplyCurrencyFormat(dtTotalInvoice(0)("Balance"), 2)
                End If
            End If
        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the invoice id in the hidden field of the row that raised the command, then repoints
    ''' Session("pid") to that invoice's project and copies its number, name and contact into
    ''' Session. All errors are discarded, so a failure after the pid assignment leaves the new pid
    ''' with the old name fields.
    ''' </summary>
    Private Sub projectinvoicesGrd_RowCommand(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles projectinvoicesGrd.RowCommand
        Dim sql As String
        Dim invoiceProjectDataTable As New DataTable()
        Try
            Dim currInvoice As Invoice = Invoice.gf_GetInvoiceDetail(Guid.Parse(CType(e.CommandSource.FindControl("invoiceid"), HiddenField).Value))
            Session("pid") = currInvoice.project_id.ToString()
            sql = "select project_number, project_name, clc_contact_name" & _
                     " from project PRJ where PRJ.project_id = '" & Session("pid").ToString() & "'"
            invoiceProjectDataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), sql)
            ' Both pnum and pnumber receive the project number.
            Session("pnum") = invoiceProjectDataTable(0).Item("project_number").ToString()
            Session("pnumber") = invoiceProjectDataTable(0).Item("project_number").ToString()
            Session("pname") = invoiceProjectDataTable(0).Item("project_name").ToString()
            Session("clientname") = invoiceProjectDataTable(0).Item("clc_contact_name").ToString()
        Catch

        End Try
    End Sub

    Private Sub projectinvoicesGrd_RowEditing(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles projectinvoicesGrd.RowEditing
    End Sub

    ''' <summary>
    ''' Header cells get "Sort by &lt;header text&gt;" tooltips, and column 8 gets a fixed wording
    ''' instead. Data rows have their method label shortened and the lock image hidden unless the
    ''' invoice is exported. The footer is handed to lf_FillInvoiceGridTotalDetail.
    ''' </summary>
    Protected Sub projectinvoiceslistHeader_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles projectinvoicesGrd.RowDataBound
        Dim iLoop As Integer
        If e.Row.RowType = DataControlRowType.Header Then
            For iLoop = 0 To projectinvoicesGrd.Columns.Count - 1
                e.Row.Cells(iLoop).ToolTip = "Sort by " & projectinvoicesGrd.Columns(iLoop).HeaderText
                If iLoop = 8 Then
                    e.Row.Cells(iLoop).ToolTip = "Sort by Reimbursable Expense"
                End If
            Next
        End If
        'Add "lock" icons to "locked" invoices and remove extra icon from other invoices
        On Error Resume Next
        ' On Error Resume Next is active from here, so a missing control or a shorter cell
        ' collection skips the failing statement instead of aborting the bind.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim invoicemethod = TryCast(e.Row.FindControl("invoicemethod"), Label)
            invoicemethod.Text = invoicemethod.Text.Replace(" ", "-")
            ' Labels longer than 15 characters keep 14 characters plus "...". Example: "Hourly Not
            ' To Exceed" first becomes "Hourly-Not-To-Exceed" (20 characters) and is then shown as
            ' "Hourly-Not-To-...".
            invoicemethod.Text = If(invoicemethod.Text.Length > 15, invoicemethod.Text.Substring(0, 14) + "...", invoicemethod.Text)
            Dim islock = TryCast(e.Row.FindControl("islock"), Label)
            If islock.Text <> "1" Then
                ' The image is expected as the second control of cell 12; it is hidden unless the
                ' row's Lock Icon value rendered as "1".
                Dim lockIcon = TryCast(e.Row.Cells(12).Controls(1), Image)
                lockIcon.Visible = False
            End If
        ElseIf e.Row.RowType = DataControlRowType.Footer Then

            lf_FillInvoiceGridTotalDetail(e.Row)
        End If

    End Sub

    Protected Sub projectinvoicesGrd_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles projectinvoicesGrd.SelectedIndexChanged
        Dim selectedKey As Object = projectinvoicesGrd.SelectedDataKey.Value
    End Sub

    ''' <summary>
    ''' The grid's data source is not kept across postbacks, so after moving to the new page index
    ''' the query is run again to supply rows.
    ''' </summary>
    Protected Sub projectinvoicesGrd_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles projectinvoicesGrd.PageIndexChanging


        projectinvoicesGrd.PageIndex = e.NewPageIndex

        lf_FillInvoiceGrid()

    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Page_Load writes raw decimal strings into these boxes; formatting them here, just before
        ' render, covers every path that set them.
        gf_ApplyFormat(Format.AOCurrency, totalpaidTxt, projectbalanceTxt)
    End Sub

    ''' <summary>
    ''' Clicking the same field again flips ASC and DESC, and a new field starts at DESC. The loop
    ''' then lets the clicked column's header class decide the final direction: NoSort or SortASC
    ''' becomes SortDESC, and SortDESC becomes SortASC. Every other sortable column is reset to
    ''' gridHeaderNoSort, keeping textalignright. Column 0 is never touched.
    ''' </summary>
    Private Sub projectinvoicesGrd_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles projectinvoicesGrd.Sorting
        Dim lcolidx, lcol, ssort As String

        If (Me.ViewState("fs_LastSortField") = (e.SortExpression.ToString())) Then
            If (Me.ViewState("fs_LastSortOrder") = "ASC") Then
                Me.ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBy") = e.SortExpression.ToString() & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString()
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If
        For iLoop As Integer = 1 To projectinvoicesGrd.Columns.Count - 1
            If projectinvoicesGrd.Columns(iLoop).SortExpression <> "" Then
                If e.SortExpression = projectinvoicesGrd.Columns(iLoop).SortExpression Then
                    If projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.ToString().Contains("gridHeaderNoSort") Then
                        projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        lcolidx = iLoop.ToString() & "|gridHeaderSortDESC"
                        Me.ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
                    ElseIf projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.ToString().Contains("gridHeaderSortASC") Then
                        projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        lcolidx = iLoop.ToString() & "|gridHeaderSortDESC"
                        Me.ViewState("sortBy") = e.SortExpression.ToString() & " DESC"

                    ElseIf projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.ToString().Contains("gridHeaderSortDESC") Then
                        projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        lcolidx = iLoop.ToString() & "|gridHeaderSortASC"
                        Me.ViewState("sortBy") = e.SortExpression.ToString() & " ASC"
                    Else
                        ' When the clicked column carries none of the three sort classes, its
                        ' header is reset and sortBy keeps the direction chosen by the toggle
                        ' above.
                        If projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.ToString().Contains("textalignright") Then
                            projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                        Else
                            projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If

                    End If
                Else
                    If projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass.ToString().Contains("textalignright") Then
                        projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        projectinvoicesGrd.Columns(iLoop).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            End If
        Next
        ' The choice is saved per user as "columnIndex|cssClass|sortBy". Example:
        ' "3|gridHeaderSortDESC|invoice_number DESC". When no column matched, lcolidx is Nothing
        ' and the saved value starts with "|".
        lcol = "ProjectInvoiceSortOrder|" & Session("gs_user_Id").ToString()

        ssort = lcolidx & "|" & Me.ViewState("sortBy")
        gf_WriteSettings("", lcol, ssort)

        ' The list is requeried when the grid holds no data source; requerying already applies the
        ' new ORDER BY.
        If IsNothing(projectinvoicesGrd.DataSource) = True Then lf_FillInvoiceGrid()

        ' The in-memory re-sort runs only when the data source is a DataView, and then rebinds the
        ' grid with a sorted copy.
        Dim dv As DataView = TryCast(projectinvoicesGrd.DataSource, DataView)
        If dv Is Nothing Then
            Return
        End If
        Dim dt As DataTable = dv.ToTable()
        If dt Is Nothing Then
            Return
        End If
        Dim projectInvoiceDataview As DataView = New DataView(dt)
        projectInvoiceDataview.Sort = CType(Me.ViewState("sortBy"), String)

        projectinvoicesGrd.DataSource = projectInvoiceDataview.ToTable()
        projectinvoicesGrd.DataBind()
    End Sub
    ''' <summary>
    ''' Shared by both clear buttons: only cmdclearfromdate clears the from box, and any other
    ''' sender clears the to box, before the grid is requeried. Errors are discarded.
    ''' </summary>
    Protected Sub cmdcleardateFilter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click
        Try
            If CType(sender, ImageButton).ID = "cmdclearfromdate" Then
                invoicefromdateTxt.Text = ""
            Else
                invoicetodateTxt.Text = ""
            End If

            lf_FillInvoiceGrid()
        Catch
            'Swallow any errors when trying to clear a "date" filter 
        End Try
    End Sub
    ''' <summary>
    ''' Registers a startup script that sends the grandparent window to the invoice list, adding the
    ''' current pid when one exists. Example: a pid of X ends the script with "&amp;pid=X';".
    ''' </summary>
    Protected Sub lnkList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkList.Click

        Dim sSQL As String
        sSQL = "javascript: parent.parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Project_Invoices"

        If Session("pid") IsNot Nothing And Session("pid") <> String.Empty Then
            sSQL = sSQL & "&pid=" & Session("pid").ToString.Trim & "';"
        Else
            sSQL = sSQL & "';"
        End If

        ScriptManager.RegisterStartupScript(Me, [GetType](), "redirct", sSQL, True)


    End Sub

    Private Sub btnPreviewInvoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreviewInvoice.Click
        ' Previews the invoice whose id is in hdnSelInvId. The helper can set
        ' Session("AbortTemplateLoad") to True, which is reset here and stops before the report
        ' window is opened.
        Invoice.gf_PreviewInvoice(hdnSelInvId.Value, False, "", False, False)
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
            Exit Sub
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")

    End Sub
    ''' <summary>
    ''' Same flow as RunPrintStatement, but for the "Print Summary" report, so its preview lives
    ''' under "ReportDocument_Print Summary".
    ''' </summary>
    Private Sub RunPrintSummary()
        Dim l_i_ReportType As Integer
        Dim l_s_ReportName, l_s_sortby As String
        Try
            'Set the following to print based on current selections
            l_i_ReportType = 0 'ReportType.Report_Detail
            l_s_ReportName = "Print Summary"
            'find project number
            Dim l_s_ProjectNumber As String = gf_ExecuteQueryScalar("select project_number from project where project_id='" & Session("pid").ToString().Replace("'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
            Dim l_s_Filter As String = "PROJNO = '" & l_s_ProjectNumber & "'"
            Dim l_s_ReportPreviewName As String = "ReportDocument_" & l_s_ReportName

            If report.PrintReport(l_s_ReportName, l_i_ReportType, l_s_sortby, Nothing, Nothing, Nothing, False, l_s_Filter, "") = String.Empty AndAlso Not Session(l_s_ReportPreviewName) Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(Me.[GetType](), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(l_s_ReportPreviewName) & "','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            End If
        Catch ex As Exception
            ' NOTE: In the future - we will want to log this error, rather than allowing an error message to be displayed.
            ' NOTE: For now, we will forget about the error, because it doesn't matter to the user.
        End Try


    End Sub

    ''' <summary>
    ''' Restores the user's saved "columnIndex|cssClass|sortBy" setting, falling back to
    ''' "invoice_date ASC" when nothing is saved. sortBy is assigned before CInt runs, so a
    ''' non-numeric first part still keeps the saved order, while the Catch leaves the header
    ''' classes unchanged.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim lcol, lsort As String
            Dim lsortfield As Integer
            lcol = ""
            lsort = "ProjectInvoiceSortOrder|" + Session("gs_user_Id")
            Dim lgetcache As String = gf_GetSettings(lcol, lsort, "", "String")
            If lgetcache = "" Then
                Me.ViewState("sortBy") = "invoice_date ASC"
            Else
                Me.ViewState("sortBy") = lgetcache.Split("|")(2)
                lsortfield = CInt(lgetcache.Split("|")(0))
                ' textalignright is kept in front of the restored sort class, so right-aligned
                ' headers stay aligned.
                If projectinvoicesGrd.Columns(lsortfield).HeaderStyle.CssClass.ToString().Contains("textalignright") Then
                    projectinvoicesGrd.Columns(lsortfield).HeaderStyle.CssClass = "textalignright " & lgetcache.Split("|")(1)
                Else
                    projectinvoicesGrd.Columns(lsortfield).HeaderStyle.CssClass = lgetcache.Split("|")(1)
                End If

            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Prints the client-level statement, filtered by CONID from Session("clientid"); a missing
    ''' client id throws and is discarded. The window target is '_Blank' instead of 'Test'.
    ''' </summary>
    Private Sub rptPrintClientStatement_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rptPrintClientStatement.Click
        Dim l_s_ReportName, l_s_sortby As String
        Try
            l_s_ReportName = "Invoice Statement by Client"
            Dim l_s_Filter As String = "CONID  = '" & Session("clientid").ToString() & "'"
            Dim l_s_ReportPreviewName As String = "ReportDocument_" & l_s_ReportName
            If report.PrintReport(l_s_ReportName, 0, l_s_sortby, Nothing, Nothing, Nothing, False, l_s_Filter, "") = String.Empty AndAlso Not Session(l_s_ReportPreviewName) Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(l_s_ReportPreviewName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub btnGenerateInvoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnContinue.Click
        Try
            ' The invoice and cut-off dates are saved as settings in system date form. An empty
            ' start date is saved as the empty string, because converting an empty value is
            ' avoided.
            gf_WriteSettings("", "INVOICEDATE", gf_ConvertToSystemDate(hdninvoicedate.Value))
            gf_WriteSettings("", "CUTOFENDDATE", gf_ConvertToSystemDate(hdncutofenddate.Value))
            If hdncutofstartdate.Value <> "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If

            ' Reloads the just-saved settings into the visible boxes, so the cut-off range read
            ' next comes from the stored values, not from the raw hidden fields.
            Call fp_fillDates()


            ' A blank start falls back to the fixed date in this line, and a blank end falls back
            ' to today.
            Dim fromCutOffDate As Date = If(cutofstartdateTxt.Text <> "", gf_ConvertToSystemDate(cutofstartdateTxt.Text), CDate("01/01/2000"))
            Dim toCutOffDate As Date = If(cutofenddateTxt.Text <> "", gf_ConvertToSystemDate(cutofenddateTxt.Text), Today.Date)


            Dim retvalue As String

            ' CBool throws when hdnPermitted holds text that is not a Boolean, which ends in the
            ' Catch block's alert. The return value is either one of the codes tested below or,
            ' when neither empty nor one of them, an invoice id.
            retvalue = Invoice.gf_GenerateInvoice(Session("Pid").ToString(), Me, gf_ConvertToSystemDate(hdninvoicedate.Value), fromCutOffDate, toCutOffDate, False, True, CBool(hdnPermitted.Value), hdnCustInvNo.Value)
            If retvalue = "4" Then
                ' For returns "4" through "7" the code is handed to the client as sDialog. The
                ' draft links are hidden and creating stays available, since no draft was
                ' produced.
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            End If
            If retvalue = "5" Then
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True

                Exit Sub
            End If
            If retvalue = "6" Then
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            End If
            If retvalue = "7" Then
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            End If

            ' Any other non-empty return is treated as the new draft's id: it is previewed, the
            ' draft links are shown, and the custom number, preview flag and permission flag are
            ' reset for the next run. An empty return changes nothing.
            If retvalue <> "" Then
                hdnCustInvNo.Value = ""
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True
                Invoice.gf_PreviewInvoice(retvalue, False, "", False, False)
                hdnChkPreview.Value = ""
                hdnPermitted.Value = "False"
            End If

        Catch ex As Exception
            Trace.Warn(ex.Message)
            Alert.Show("The invoice could not be generated. Please check the dates and try again.")
        End Try
    End Sub

    ''' <summary>
    ''' Finalizes using the pid converted to a normalized Guid string. On success it recalculates
    ''' the balances of the first row returned by gf_GetClientProjects and writes them to that
    ''' project and to the current one, refreshes the client's billing colour and restores the
    ''' create link. On failure the draft links stay. The dates are reloaded either way, and
    ''' Page_Load ignores the returned Boolean.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim strNewInvoiceId As String = GUID.Parse(Session("pid")).ToString()
        Dim strRetMessage As String = ""
        Dim bolFinalized As Boolean
        Dim finalizedProject As Project

        If Invoice.finalizeInvoice(strNewInvoiceId, strRetMessage) = True Then
            Dim verifyProjectsDataTable As New DataTable
            verifyProjectsDataTable = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString()), 1, Session("pid").ToString())
            If verifyProjectsDataTable IsNot Nothing AndAlso verifyProjectsDataTable.Rows.Count > 0 Then
                ' Only the two balance properties are set on the new Project before Update_project
                ' is called with False.
                finalizedProject = New Project() With {
                    .clc_project_retainer_balance = Decimal.Parse(verifyProjectsDataTable.Rows(0)("clc_project_retainer_balance")),
                    .clc_t_project_balance = Decimal.Parse(verifyProjectsDataTable.Rows(0)("clc_t_project_balance"))
                }
                finalizedProject.Update_project(Guid.Parse(verifyProjectsDataTable.Rows(0)("project_id").ToString()), False)
                finalizedProject.Update_project(Guid.Parse(Session("pid")), False)
            End If
            Contact.gf_BillingColor(Session("clientid").ToString())
            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False

        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True
        End If
        fp_fillDates()

        Return bolFinalized
    End Function

    ''' <summary>
    ''' Deletes the first draft invoice found for the current project. bolDraftDeleted starts as
    ''' True, so finding no draft still resets the links as if one had been deleted; a False result
    ''' from deleteAnyInvoice leaves them as they were.
    ''' </summary>
    Private Sub fp_deleteDraft()
        Dim lrsDraft As SqlDataReader
        Dim strQuery As String
        Dim objNative As New SQLNative
        Dim bolDraftDeleted As Boolean = True
        Try

            strQuery = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' AND flag_draft = 1"
            lrsDraft = objNative.ExecuteSqlReader(strQuery)

            If lrsDraft.HasRows Then
                lrsDraft.Read()
                bolDraftDeleted = Invoice.deleteAnyInvoice(lrsDraft(0).ToString(), Session("pid").ToString(), Session("gs_ol_client").ToString(), True)
            End If

            If bolDraftDeleted Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If

        Catch
        Finally
            ' The reader is closed in Finally so the connection is released even when the delete
            ' throws.
            lrsDraft.Close()
        End Try
        fp_fillDates()
    End Sub

    ''' <summary>
    ''' Gathers the checked invoices and hands them to gf_PreviewInvoice in one call: a
    ''' comma-terminated list of invoice numbers, plus one "email|. subject.|" entry per invoice in
    ''' EMAIL mode. Example: invoices 101 and 102 give "101,102,".
    ''' </summary>
    Private Sub fp_EmailInvoices(ByVal skipEmailFlagCheck As Boolean, Optional ByVal strOption As String = "Client", Optional ByVal pToEmailOrToPDF As String = "EMAIL")
        ' pToEmailOrToPDF will have EMAIL when only needs to Email the Invoice as an Attachment 

        Dim rsP As SqlDataReader = Nothing  ' recordset object
        Dim strSQL As String = ""  ' sql string
        Dim client_Id As String = ""
        Dim client_email As String = ""
        Dim straInvoiceNo(0) As String
        Dim straInvoiceNo_SF(0) As String
        Dim strInvoiceNoList As String = ""
        Dim strInvoiceNoList_SubFolder As String = ""
        Dim invID As String = ""
        Dim strProjectID As String = ""
        Dim ExtraBoolean As String = ""
        Dim invoic_no As String = ""
        Dim cmdSQL_Command As New SqlCommand
        Dim i, ticks As Integer
        Dim hshFilenewamePair As Hashtable

        'Check Selected Items
        ticks = fp_getGridSelectedItemsCount()

        hshFilenewamePair = New Hashtable()

        ' More than 10 checked rows stops before any lookup or Session change.
        If ticks > 10 Then
            Alert.Show("You can email only 10 invoices at a time.")
            Exit Sub
        End If
        Session("UniqueKeyInvoice") = 0

        ' Session("gbAttachInvtoSingleEmail") is True only when more than one row is checked, and
        ' that flag is passed on to gf_PreviewInvoice.
        If ticks > 1 Then
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False
        End If

        For i = 0 To projectinvoicesGrd.Rows.Count - 1
            If CType(projectinvoicesGrd.Rows(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then

                invID = CType(projectinvoicesGrd.Rows(i).FindControl("invoiceid"), HiddenField).Value

                If pToEmailOrToPDF = "EMAIL" Then
                    'continuing with the normal processing
                    If skipEmailFlagCheck = False Then
                        ' When skipEmailFlagCheck is False, a row jumps to skipPreview unless
                        ' ExtraBoolean is "-1"; Page_Load passes True.
                        If ExtraBoolean <> "-1" Then
                            GoTo skipPreview
                        End If
                    End If

                    'get project ID
                    strSQL = "SELECT  p.contact_id AS ClientID, P.project_id AS ProjectID, I.Invoice_number FROM project P INNER JOIN invoice I ON P.project_id = I.project_id WHERE I.invoice_id = '" & invID.Replace("'", "''") & "';"

                    cmdSQL_Command.CommandText = strSQL
                    cmdSQL_Command.Connection = Session("cnGlobal")
                    ' The single command object is reused for every query, so each reader is
                    ' closed in a Finally before the next ExecuteReader on the same connection.
                    rsP = cmdSQL_Command.ExecuteReader()

                    client_email = ""

                    If rsP.Read() Then

                        Try
                            client_Id = rsP("ClientID").ToString()
                            strProjectID = rsP("ProjectID").ToString()
                            If (strProjectID & "") = "" Then strProjectID = ""

                            invoic_no = rsP("invoice_number").ToString()
                            If (invoic_no & "") = "" Then invoic_no = ""

                            strInvoiceNoList = strInvoiceNoList & rsP("invoice_number").ToString() & ","
                        Catch ex As Exception
                        Finally
                            rsP.Close()
                        End Try

                        ' Takes the first communication of the fixed type at a billing address of
                        ' the project's contact; client_email stays empty when none matches.
                        strSQL = "SELECT P.contact_id, CC.description AS ClientEmail FROM project P INNER JOIN contact C ON P.contact_id = C.contact_id INNER JOIN address A On C.contact_id = A.contact_id INNER JOIN communications CC ON A.address_id = CC.address_id WHERE P.project_id = '" & strProjectID & "' AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.billing_flag = 1;"

                        Try
                            cmdSQL_Command.CommandText = strSQL
                            cmdSQL_Command.Connection = Session("cnGlobal")
                            rsP = cmdSQL_Command.ExecuteReader()

                            If rsP.Read() Then

                                client_email = rsP("ClientEmail") & ""

                            End If
                        Catch ex As Exception
                        Finally
                            rsP.Close()
                        End Try

                    End If
                End If
                'get subject line content 
                If pToEmailOrToPDF = "EMAIL" Then
                    rsP.Close()
                    Dim companyName As String = CStr(Session("gs_CoName"))
                    ' Builds one entry. Example: "a@b|. Invoice No. 101 from Co for Proj.|" when
                    ' the email is a@b, the company is Co and the project is Proj.
                    client_email = client_email & "|."
                    strSQL = "SELECT Project_Name FROM Project WHERE Project_ID='" + strProjectID + "';"
                    client_email += " Invoice No. " + invoic_no + " from " + companyName + " for " + gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                    strInvoiceNoList_SubFolder = strInvoiceNoList_SubFolder & client_email & ".|"
                End If

                If strOption <> "No Preview" Then
                End If

skipPreview:
                ' In PDF mode only the first checked row is processed.
                If pToEmailOrToPDF = "PDF" Then
                    Exit For
                End If
            End If
        Next i

        Invoice.gf_PreviewInvoice(strInvoiceNoList, True, strInvoiceNoList_SubFolder, CType(Session("gbAttachInvtoSingleEmail"), Boolean), False)


    End Sub


    ''' <summary>
    ''' Counts checked chkSelect boxes in the rows of the current page. Any exception, such as a row
    ''' without the checkbox, makes the whole count 0, which lets fp_EmailInvoices continue with no
    ''' rows selected.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer

        Dim ticks, i As Integer

        Try
            ticks = 0
            For i = 0 To projectinvoicesGrd.Rows.Count - 1

                If CType(projectinvoicesGrd.Rows(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                    ticks = ticks + 1
                End If

            Next i
            Return ticks
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Reads the INVOICEDATE, CUTOFENDDATE and CUTOFSTARTDATE settings that
    ''' btnGenerateInvoice_Click writes, and formats each for display. Each value goes to both its
    ''' hidden field and its text box, so a later generate reads back the same values.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim l_g_invoicedate As String
        Dim l_g_cutoffenddate, l_cutofstartdate As String
        Dim Lcolumn, Lsort As String
        Lcolumn = ""
        Lsort = "INVOICEDATE"
        l_g_invoicedate = gf_ApplyDateFormat(gf_GetSettings(Lcolumn, Lsort, "", "String"))
        Lcolumn = ""
        Lsort = "CUTOFENDDATE"
        l_g_cutoffenddate = gf_ApplyDateFormat(gf_GetSettings(Lcolumn, Lsort, "", "String"))
        Lcolumn = ""
        Lsort = "CUTOFSTARTDATE"
        l_cutofstartdate = gf_ApplyDateFormat(gf_GetSettings(Lcolumn, Lsort, "", "String"))
        hdncutofenddate.Value = l_g_cutoffenddate
        hdninvoicedate.Value = l_g_invoicedate
        invoicedateTxt.Text = l_g_invoicedate
        cutofenddateTxt.Text = l_g_cutoffenddate
        hdncutofstartdate.Value = l_cutofstartdate
        cutofstartdateTxt.Text = l_cutofstartdate
    End Sub

#End Region

End Class

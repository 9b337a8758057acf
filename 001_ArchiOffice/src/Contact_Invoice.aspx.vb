' Shows the finalized invoices of the contact stored in Session("ContactId") in a sortable, paged
' grid, with project and date filters, footer totals, invoice generation for an active project,
' emailing of checked invoices and a client statement report. On first load Page_Load restores the
' user's saved sort into ViewState("OrderBy"), fills both project dropdowns and then calls
' fp_fillgrid. fp_fillgrid builds the query from the filters and the sort, and stores totals in
' the fd_ fields. grid_invoice_ItemDataBound then writes those fields into the footer, so they
' must be set before DataBind. Custom postbacks for emailing and invoice generation are routed by
' the posted event source in Page_Load.
Imports ArchiOffice
Imports ArchiOffice.AOCulture
#Region " Imports "
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.String
Imports System.Web
Imports System.Web.UI.Control
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
#End Region
Public Class Contact_Invoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Total of finalized invoice amounts for the contact minus the contact's total paid. It
    ''' ignores the date and project filters and is set in fp_fillgrid for the footer.
    ''' </summary>
    Private fd_acct_Balance As Decimal
    ''' <summary>
    ''' Signed sum of the contact's retainer transaction items, computed in fp_fillgrid and shown in
    ''' the grid footer.
    ''' </summary>
    Private fd_Ret_Balance As Decimal
    ''' <summary>
    ''' Grid totals over the rows the filtered query returns. They are assigned only when rows come
    ''' back, so an empty result leaves them at 0 for the footer.
    ''' </summary>
    Private fd_total_amt As Decimal = 0.0
    Private fd_total_paid As Decimal = 0.0
    Private fd_total_balance As Decimal = 0.0

    ''' <summary>
    ''' Page-level query text used by fp_FillInvoiceFilters; the other methods declare their own
    ''' local ls_sql, which hides this field.
    ''' </summary>
    Private ls_sql As String = ""
    Private fo_sqlnative As SQLNative

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Check User Session ID Against Server Session ID
        If Session("ID") <> Me.Session.SessionID Then
            ' A session whose stored ID differs from the server session ID gets the expiry
            ' message, and Response.End stops the request, so nothing below runs.
            MaintainScrollPositionOnPostBack = False
            'Calls to sub to show session expired message and end response
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on every request, postbacks included.
        Call JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            'set up security and can create invoice flag
            If Session("SecContact")(39).ToString = "1" Then
                ' Element 39 of the SecContact security array decides the hidden create-invoice
                ' flag sent to the browser.
                hdnCanCreateInv.Value = True
            Else
                hdnCanCreateInv.Value = False
            End If
            ' The saved sort has to be restored before fp_fillgrid, because fp_fillgrid reads
            ' ViewState("OrderBy") to build its ORDER BY.
            fp_getGridSortOrder()
            Call fp_FillInvoiceFilters()
            Call fp_fillActiveProjects()
            Call fp_fillgrid()
            Call AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Invoice", Session("Contactid"))
        Else

            ' Client-raised postbacks are told apart by the posted event source value.
            ' "sendEmails" emails the checked rows with the flag check skipped, and
            ' "btnGenerateInvoice" creates an invoice; other postbacks fall through to the control
            ' event handlers.
            If Request.Form.Item(postEventSourceID).Trim = "sendEmails" Then
                fp_EmailInvoices(True)
            ElseIf Request.Form.Item(postEventSourceID).Trim = "btnGenerateInvoice" Then
                btnGenerateInvoice_Click()
            End If
        End If
        ' Date-format and currency info is added on every request, not only on first load.
        Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    Private Sub fp_FillInvoiceFilters()
        ' The block runs only when a contact id exists; for a Nothing id both tests are false.
        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then

            ' Lists each project that has at least one invoice for this contact under the current
            ' client id, labelled "number: name", for the project filter.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project,I.project_id" & _
            " FROM invoice I INNER JOIN project P ON I.project_id = P.project_id" & _
            " WHERE I.contact_id = '" & Session("ContactId").ToString & "' AND I.ol_client_id = " & CInt(Session("gs_ol_client")) & _
            "  ORDER BY P.project_number + ': ' + P.project_name  ASC"

            dd_Invoice_projectfilter.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Invoice_projectfilter.DataValueField = "project_id"
            dd_Invoice_projectfilter.DataTextField = "project"
            dd_Invoice_projectfilter.DataBind()
            ' Inserts a blank entry at index 0 whose value is "". fp_fillgrid skips the project
            ' condition for that value, so it means all projects.
            dd_Invoice_projectfilter.Items.Insert(("0"), "")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch: finalized invoices for the contact, then the date and
    ''' project filters, then the validated sort. It also sets the five fd_ totals read by the
    ''' footer, so every handler that changes the view calls it.
    ''' </summary>
    Private Sub fp_fillgrid()
        ' Creates a new instance of SQLNative
        fo_sqlnative = New SQLNative()

        ' Declare local variables
        Dim li_j, li_index As Integer
        Dim ls_grid_caption, ls_to_date, ls_from_date, ls_sql, ls_project_list As String

        'Database Parameter
        If Not Session("ContactId") Is Nothing Then
            'Assign query to sql variable
            ls_sql = " SELECT I.invoice_id, I.invoice_date, I.invoice_number, P.project_number, P.project_name, "  'This passes values to Invoice_detail screen
            ls_sql &= "I.invoice_method, I.invoice_amount as amount, I.invoice_paid as paid, I.invoice_remaining as balance "
            ls_sql &= "FROM invoice I INNER JOIN project P on I.project_id = P.project_id "
            ls_sql &= "WHERE flag_finalized=1 AND I.Contact_id='" & Session("ContactId").ToString & "' "

            'Add Date Filtered to query when applied
            If Not String.IsNullOrEmpty(Me.InvoiceFilter_FromDate.Text) Then
                ' The From date is converted to system format and written back into the textbox,
                ' so after a postback the box shows the converted text.
                InvoiceFilter_FromDate.Text = gf_ConvertToSystemDate(InvoiceFilter_FromDate.Text)
                ls_from_date = InvoiceFilter_FromDate.Text.Trim
            Else
                ' With no From date, a fixed early lower bound is used, so the query always has a
                ' lower date condition.
                ls_from_date = "01/01/1990"
            End If

            ' Single quotes are doubled so the date text stays inside its SQL string literal.
            ls_sql &= " AND I.invoice_date >= '" & ls_from_date.Replace("'", "''") & "'"
            ' The upper bound is added only when a To date is entered; otherwise invoices up to
            ' any date are shown.
            If Not String.IsNullOrEmpty(Me.InvoiceFilter_ToDate.Text) Then
                InvoiceFilter_ToDate.Text = gf_ConvertToSystemDate(InvoiceFilter_ToDate.Text)
                ls_to_date = InvoiceFilter_ToDate.Text.Trim
                ls_sql &= " AND I.invoice_date <= '" & ls_to_date.Replace("'", "''") & "'"
            End If
            If Not dd_Invoice_projectfilter.SelectedItem Is Nothing Then
                If dd_Invoice_projectfilter.SelectedValue <> "" Then
                    ' Only a non-blank project choice narrows the grid; the blank entry inserted
                    ' by fp_FillInvoiceFilters leaves all projects in.
                    ls_sql &= " AND I.project_id = '" & dd_Invoice_projectfilter.SelectedValue.Replace("'", "''") & "'"
                End If
            End If

            ' Check whether the Order by is used in the query
            If Not ViewState("OrderBy") Is Nothing Then
                ' The ViewState sort text goes through fp_GetGridOrderBy, which passes only
                ' invoice_number or a grid column's SortExpression with ASC/DESC. An empty result
                ' leaves the query without ORDER BY.
                Dim ls_order_by As String = fp_GetGridOrderBy(ViewState("OrderBy").ToString)
                If ls_order_by <> "" Then
                    ls_sql += " ORDER BY  " & ls_order_by & ""
                End If
            End If

            ' Call function ExecuteSqlDatatable and pass query in sql native
            Dim dt As DataTable = fo_sqlnative.ExecuteSqlDatatable(ls_sql) 'SQLNative

            ' Check whether the Result contain any values
            If Not dt Is Nothing Then
                ' If result contain any value then check for the total amount for all invoices
                If dt.Rows.Count > 0 Then
                    ' DataTable.Compute skips null values, and when every value is null it returns
                    ' DBNull, whose ToString is "", mapped here to 0. For example, amounts 100,
                    ' null and 50 give 150.
                    fd_total_amt = If(dt.Compute("Sum(amount)", "").ToString = "", 0, dt.Compute("Sum(amount)", ""))
                    fd_total_balance = If(dt.Compute("Sum(balance)", "").ToString = "", 0, dt.Compute("Sum(balance)", ""))
                    fd_total_paid = If(dt.Compute("Sum(paid)", "").ToString = "", 0, dt.Compute("Sum(paid)", ""))
                End If
            End If

            ' Calls to contact function to get total amount paid by client
            Dim ld_total_paid As Decimal = Val(CStr(Contact.gf_ContactTotalPaid(New Guid(Session("ContactId").ToString), 1)) & "")

            ' Execute Query and fetch value
            fd_acct_Balance = CDbl(Val(gf_ExecuteQueryScalar("SELECT  SUM(ROUND(isnull( I.invoice_amount,0),2))" & _
                                                             "   FROM " & vbTab & "invoice I " & _
                                                             " WHERE  I.contact_id ='" & Session("ContactId").ToString & "'" & _
                                                             " AND I.flag_finalized =1", CType(Session("cnGlobal"), SqlConnection)) & "")) - ld_total_paid

            ' Assign query to sql variable
            ls_sql = "SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND t1.flag_payment_to_retainer = 1 THEN T.amount " & _
                                        "WHEN T.trans_type = 'Retainer' AND t1.flag_payment_from_retainer = 1 THEN " & _
                                        "T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 2 THEN T.amount  " & _
                                        " ELSE NULL END) AS 'Retainer' FROM [transaction_items] T INNER JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE " & _
                                        "T.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND T1.Contact_id='" & Session("ContactId").ToString & "';"

            ' Execute Query and fetch value
            fd_Ret_Balance = Val(gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), SqlConnection)) & "")

            'Datagrid definitions
            ' Binds value to grid
            grid_invoice.DataSource = dt
            ' DataBind raises ItemDataBound for the header, rows and footer, so the fd_ fields
            ' above must already hold this request's values.
            grid_invoice.DataBind()

        End If
    End Sub
    ''' <summary>
    ''' Sets per-row detail button behaviour, footer totals and header sort tooltips while the grid
    ''' binds.
    ''' </summary>
    Private Sub grid_invoice_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_invoice.ItemDataBound
        Dim la_keys() As String
        Select Case e.Item.ItemType
            'The Item Is A Data Grid Row
            Case ListItemType.AlternatingItem, ListItemType.Item

                ' The detail popup opens only when SecContact elements 44, 46 and 48 are all "1".
                ' Otherwise the first failing check picks the security message, and "return false"
                ' stops the button's postback. The InvoiceID comes from cell 0, so the first grid
                ' column must hold invoice_id.
                If Session("SecContact")(44).ToString = "1" Then
                    If Session("SecContact")(46).ToString = "1" Then
                        If Session("SecContact")(48).ToString = "1" Then
                            CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "window.open('../Billing/InvoiceDetail.aspx?sCaller=CONTACT&ReturnPage=Contact_Invoices&RQF=CONTACT&Contact_Id=" & Session("Contactid").ToString & "&InvoiceID=" & e.Item.Cells(0).Text & "', 'InvoiceDetail', 'toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=650,width=1120,left=80,top=109.5');")
                        Else
                            CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Invoices','Billing & Payments');return false;")
                        End If
                    Else
                        CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Preview and Print Invoices','Billing & Payments');return false;")
                    End If
                Else
                    CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Invoice','Billing & Payments');return false;")
                End If


            ' All five footer values are formatted as currency with 2 decimals from the fields
            ' fp_fillgrid set before binding.
            Case ListItemType.Footer
                ' Binds value to grid footer for amount
                CType(e.Item.FindControl("txtAcctBalValue"), TextBox).Text = gf_ApplyCurrencyFormat(fd_acct_Balance.ToString, 2)
                CType(e.Item.FindControl("txtRetBal"), TextBox).Text = gf_ApplyCurrencyFormat(fd_Ret_Balance.ToString, 2)
                CType(e.Item.FindControl("txtamount"), TextBox).Text = gf_ApplyCurrencyFormat(fd_total_amt.ToString, 2)
                CType(e.Item.FindControl("txtpaid"), TextBox).Text = gf_ApplyCurrencyFormat(fd_total_paid.ToString, 2)
                CType(e.Item.FindControl("txtbalance"), TextBox).Text = gf_ApplyCurrencyFormat(fd_total_balance.ToString, 2)

            ' Header cells are matched to Columns by index; columns with empty header text get no
            ' tooltip.
            Case ListItemType.Header
                ' Binds value to grid tooltown for heading
                For li_i As Integer = 0 To grid_invoice.Columns.Count - 1
                    If grid_invoice.Columns(li_i).HeaderText <> "" Then
                        e.Item.Cells(li_i).ToolTip() = "Sort by " & grid_invoice.Columns(li_i).HeaderText
                    End If
                Next
        End Select

    End Sub
    ''' <summary>
    ''' The grid's data source is not kept between postbacks, so the new page is fetched again
    ''' through fp_fillgrid.
    ''' </summary>
    Private Sub grid_invoice_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid_invoice.PageIndexChanged
        grid_invoice.CurrentPageIndex = e.NewPageIndex
        Call fp_fillgrid()

    End Sub
    ''' <summary>
    ''' Runs on every request just before rendering, so the date masks and toolbar links are always
    ''' reapplied.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        'Apply masks and validation expressions to date fields
        Call gf_ApplyFormat(AOCulture.Format.AODate, InvoiceFilter_FromDate, InvoiceFilter_ToDate) 'This is used to Set Date Format

        ' This is used to Find Date Invoice .aspx? Relates To Search Bar
        Me.lnkFind.Attributes.Add("OnClick", "window.parent.parent.document.location = '../Search/BillingSearch.aspx'")

        'This is used to Find Date Invoice.aspx? Relates To Upto Toolbar Contextual
        Dim ls_js As Object = "window.parent.parent.document.location = '../ListForms/InvoiceList.aspx?page=Contact" & "&ReturnPage=Contact_Invoices&Contact_id=" & Session("ContactId") & "';return false;"

        ' In HOST mode the list page opens one frame level up instead of two.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            ls_js = "window.parent.document.location = '../ListForms/InvoiceList.aspx?page=Contact" & "&ReturnPage=Contact_Invoices&Contact_id=" & Session("ContactId") & "';return false;"
        End If

        Me.lnkList.Attributes.Add("OnClick", ls_js)

    End Sub

    ''' <summary>
    ''' Works out the new ORDER BY from the clicked column and the header CSS classes, saves it per
    ''' user, and re-sorts the bound table in memory. The loop's result overrides the first toggle:
    ''' a header marked gridHeaderNoSort or gridHeaderSortASC becomes DESC, and gridHeaderSortDESC
    ''' becomes ASC. Every other sortable column is reset to gridHeaderNoSort.
    ''' </summary>
    Private Sub grid_invoice_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid_invoice.SortCommand
        ' When ViewState has no griddatasource entry, the grid is refilled so
        ' grid_invoice.DataSource holds a DataTable for the DataView sort below. Without it, the
        ' TryCast yields Nothing and the grid is not re-sorted.
        If ViewState("griddatasource") Is Nothing Then
            fp_fillgrid()
        End If
        ' First pass: a repeat click on the last sorted field flips its direction, and a new field
        ' starts DESC. The column loop below may replace this value.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If
        Dim ls_userID, ls_sortorder, Showstring, ColName As String
        ' The loop starts at 1, so column 0 never gets a sort header class.
        For li_j As Integer = 1 To grid_invoice.Columns.Count - 1
            If grid_invoice.Columns(li_j).SortExpression <> "" Then
                If e.SortExpression = grid_invoice.Columns(li_j).SortExpression Then
                    If grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ColName = li_j & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                        Continue For
                    End If
                    If grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ColName = li_j & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                        Continue For
                    End If
                    If grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderSortASC"
                        ColName = li_j & "|" & "gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                        Continue For
                    End If
                    grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderNoSort"
                Else
                    grid_invoice.Columns(li_j).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        ' The setting key is per user; the value has the form "columnIndex|cssClass|orderBy",
        ' which fp_getGridSortOrder splits back into those three parts.
        ls_userID = "ContactInvoiceSortOrder" & "|" & Session("gs_user_Id").ToString
        ls_sortorder = ColName & "|" & ViewState("OrderBy")
        gf_WriteSettings("", ls_userID, ls_sortorder)

        ' The table from fp_fillgrid is sorted through a DataView with the raw ViewState order
        ' text, without another query.
        Dim dttable As DataTable = TryCast(grid_invoice.DataSource, DataTable)

        If Not dttable Is Nothing Then
            ' this is a datatable, so create a dataview, sort it
            ' and set it back to the grid
            Dim dv As New DataView(dttable)
            dv.Sort = ViewState("OrderBy")
            grid_invoice.DataSource = dv
            grid_invoice.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' The project dropdown and both date boxes share this handler. It resets to page 0 so a
    ''' smaller result is not shown from a page index past its end.
    ''' </summary>
    Protected Sub dd_Invoice_projectfilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dd_Invoice_projectfilter.SelectedIndexChanged, InvoiceFilter_FromDate.TextChanged, InvoiceFilter_ToDate.TextChanged
        grid_invoice.CurrentPageIndex = 0
        Call fp_fillgrid()
    End Sub
    ''' <summary>
    ''' Only the date boxes are cleared; any project selection stays applied on the refill.
    ''' </summary>
    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click

        ' Used to clear the filter by setting it to null
        Me.InvoiceFilter_FromDate.Text = ""
        Me.InvoiceFilter_ToDate.Text = ""

        ' Called the fill grid method
        Call fp_fillgrid()
    End Sub
    ''' <summary>
    ''' Fills the assign-project dropdown with the contact's active, non-internal projects. With
    ''' exactly one, hdn_project_Id is preset to it so an invoice can be generated without choosing;
    ''' with several, it is cleared. With no rows, neither control is changed.
    ''' </summary>
    Private Sub fp_fillActiveProjects()
        Dim ls_sql As String = "SELECT DISTINCT(p.project_id), p.project_number + ': ' + p.project_name as ProjectName" & _
                                     " FROM project p  WHERE p.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND p.contact_id = '" & Session("ContactId") & _
                                     "' AND p.status = 'Active' AND project_type_display<>'Internal' ORDER BY ProjectName"

        Dim dt As New DataTable
        dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                If dt.Rows.Count = 1 Then
                    hdn_project_Id.Value = dt.Rows(0)("project_id").ToString
                Else
                    hdn_project_Id.Value = ""
                End If
                ddlAssignProject.DataSource = dt
                ddlAssignProject.DataTextField = "ProjectName"
                ddlAssignProject.DataValueField = "project_id"
                ddlAssignProject.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Generates an invoice for the project in hdn_project_Id, dated today or the client date in
    ''' session. Session("pid") holds the project only during the call and is cleared on both
    ''' success and failure. After success, the grid and both dropdowns are refilled so the new
    ''' invoice and its project appear.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click()
        Dim lo_invoice As Invoice
        Dim ld_event_date As Date = Today
        Dim ls_return As String

        Try

            lo_invoice = New Invoice()

            Session("pid") = hdn_project_Id.Value

            ' fetches todays date from client-side
            If Not Session("ClientDate") Is Nothing Then
                ' The client-side date from session replaces the server's Today when present; only
                ' the date part is kept.
                ld_event_date = (Session("ClientDate").Date)
            End If
            ls_return = lo_invoice.gf_GenerateInvoice(hdn_project_Id.Value, Me, ld_event_date, Date.MinValue, Date.MinValue, False, False, False, "")

            Session("pid") = Nothing
            hdn_project_Id.Value = ""
            fp_fillgrid()
            ' fp_fillActiveProjects may set hdn_project_Id again when the contact has exactly one
            ' active project.
            hdn_project_Id.Value = ""
            fp_fillActiveProjects()
            fp_FillInvoiceFilters()
        Catch ex As Exception
            Session("pid") = Nothing
            Alert.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Restores the sort saved by grid_invoice_SortCommand: part 2 becomes the ORDER BY, part 0 the
    ''' column index, and part 1 that column's header class. With no saved setting, it sorts by
    ''' invoice_number. Any failure is swallowed so the page still loads, possibly with no ORDER BY
    ''' set.
    ''' </summary>
    Private Sub fp_getGridSortOrder()

        Try
            Dim ls_sortorder, ls_filterBy, ls_userID As String
            ls_filterBy = ""
            ls_userID = "ContactInvoiceSortOrder" + "|" + Session("gs_user_Id")
            ls_sortorder = gf_GetSettings(ls_filterBy, ls_userID, "", "String")
            If ls_sortorder = "" Then
                ViewState("OrderBy") = "invoice_number"
            Else
                ViewState("OrderBy") = ls_sortorder.Split("|")(2)
                Dim ColNumber As Integer = ls_sortorder.Split("|")(0)
                grid_invoice.Columns(ColNumber).HeaderStyle.CssClass = ls_sortorder.Split("|")(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the client statement report filtered on the current contact. When PrintReport returns
    ''' an empty string and session holds data under "ReportDocument_" plus the title, a popup opens
    ''' ReportCenter with that session key.
    ''' </summary>
    Private Sub lnkPrintClientStatement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientStatement.Click

        Dim strReportTitle As String
        Dim ChartDataSourceName As String
        Dim strParams, strParamString As String

        Try

            strReportTitle = "Invoice Statement by Client"
            strParams = "CONID = '" & Session("ContactId") & "'"

            ChartDataSourceName = "ReportDocument_" & strReportTitle
            Dim Pdf As String = report.PrintReport(strReportTitle, 0, strParamString, Nothing, Nothing, Nothing, False, strParams, "")

            If Pdf = String.Empty Then
                If Not Session(ChartDataSourceName) Is Nothing Then
                    'Launch New  page and bind crystal report to new dataset of filtered records
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(ChartDataSourceName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Collects the checked grid rows, looks up each invoice's project and number and the project's
    ''' billing email, and passes everything to Invoice.gf_PreviewInvoice. It builds a
    ''' comma-separated invoice number list and a "|"-delimited email list. More than one checked
    ''' row sets the session flag for a single email with several attachments.
    ''' </summary>
    Private Sub fp_EmailInvoices(ByVal skipEmailFlagCheck As Boolean, Optional ByVal strOption As String = "Client", Optional ByVal pToEmailOrToPDF As String = "EMAIL")
        Dim CntChecked As Integer
        Dim i As Integer
        Dim dr_contact As SqlDataReader = Nothing
        Dim ls_sql As String = ""
        Dim ls_email_subject As String = ""
        Dim ls_emailtoinvoices As String = ""
        Dim strInvoiceIDs(0) As String
        Dim stty(0) As String
        Dim ls_billing_pid As String = ""
        Dim ls_emailtoPDFinvoices As String = ""
        Dim strInvoiceID As String = ""
        Dim ls_ret_value As String = ""
        Dim mycmd As New SqlCommand()
        Dim ls_invoiceNo As String = ""

        CntChecked = fp_getGridSelectedItemsCount()
        Dim ht As New Hashtable

        ' More than 10 checked rows stops here with an alert, and nothing is sent.
        If CntChecked > 10 Then
            Alert.Show("You can email only 10 invoices at a time.")
            Exit Sub
        End If
        ' The session key and the single-email flag are reset before each run, so they never carry
        ' over from an earlier send.
        Session("UniqueKeyInvoice") = 0
        If CntChecked > 1 Then
            'If no of invoice to email > 1 then attach all invoices to an aggregated email with multiple attachments
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False
        End If
        'Loop through all Checked Items
        For i = 0 To grid_invoice.Items.Count - 1
            'See if Item is the one that is checked
            If CType(Me.grid_invoice.Items(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                'Get First Invoice ID
                strInvoiceID = CType(grid_invoice.Items(i).FindControl("invoiceid"), HiddenField).Value
                If pToEmailOrToPDF = "EMAIL" Then
                    ' The only call in this page passes True, so this jump is not taken. With
                    ' False, ls_ret_value stays "" and every row would skip the lookups.
                    If ((skipEmailFlagCheck = False) AndAlso (ls_ret_value <> "-1")) Then
                        GoTo Continue_For
                    End If

                    ls_sql = "SELECT  p.contact_id AS ClientID, P.project_id AS ProjectID, I.Invoice_number FROM project P INNER JOIN invoice I ON P.project_id = I.project_id WHERE I.invoice_id = @invoice_id;"
                    mycmd.CommandText = ls_sql
                    mycmd.Parameters.Clear()
                    mycmd.Parameters.AddWithValue("@invoice_id", strInvoiceID)
                    mycmd.Connection = CType(Session("cnGlobal"), SqlConnection)
                    ' Both queries share one command and connection, so this reader is closed in
                    ' Finally before the second ExecuteReader opens another.
                    dr_contact = mycmd.ExecuteReader()
                    ls_email_subject = ""
                    If dr_contact.Read Then
                        Try
                            Dim ls_contact_id As String
                            ls_contact_id = dr_contact("ClientID").ToString()
                            ls_billing_pid = dr_contact("ProjectID").ToString() & ""
                            ls_invoiceNo = dr_contact("invoice_number").ToString & ""
                            ' Invoice numbers gather with a trailing comma, for example
                            ' "1001,1002,".
                            ls_emailtoPDFinvoices &= dr_contact("invoice_number").ToString() & ","

                        Catch ex As Exception
                        Finally

                            dr_contact.Close()
                        End Try

                        ' Takes the email from the communications of the type id shown on the
                        ' project contact's billing address; only the first row read is used.
                        ls_sql = "SELECT P.contact_id, CC.description AS ClientEmail FROM project P " & _
                               "INNER JOIN contact C ON P.contact_id = C.contact_id " & _
                               "INNER JOIN address A On C.contact_id = A.contact_id INNER JOIN communications CC ON A.address_id = CC.address_id " & _
                               "WHERE P.project_id = @project_id AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.billing_flag = 1;"

                        Try
                            mycmd.CommandText = ls_sql
                            mycmd.Parameters.Clear()
                            mycmd.Parameters.AddWithValue("@project_id", ls_billing_pid)
                            mycmd.Connection = CType(Session("cnGlobal"), SqlConnection)
                            dr_contact = mycmd.ExecuteReader()
                            If dr_contact.Read Then
                                ' The subject string starts as the email address; the invoice text
                                ' is appended below.
                                ls_email_subject = dr_contact("ClientEmail") & ""
                            End If
                        Catch ex As Exception
                        Finally
                            dr_contact.Close()
                        End Try
                    End If
                End If

                If pToEmailOrToPDF = "EMAIL" Then
                    ' The reader is closed again here, which also covers the case where the first
                    ' Read found no row and the inner block did not close it.
                    dr_contact.Close()

                    Dim ls_ol_client As String = Session("gs_CoName")
                    ' One entry per invoice, such as "<email>|. Invoice No. <number> from
                    ' <company> for <project name>.|", joined into ls_emailtoinvoices.
                    ls_email_subject &= "|."
                    ls_sql = "SELECT Project_Name FROM Project WHERE Project_ID='" & ls_billing_pid & "';"
                    ls_email_subject &= " Invoice No. " & ls_invoiceNo & " from " & ls_ol_client & _
                           " for " & gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), SqlConnection))
                    ls_emailtoinvoices &= ls_email_subject & ".|"
                End If
Continue_For:
                ' In PDF mode only the first checked row is handled.
                If pToEmailOrToPDF = "PDF" Then
                    Exit For
                End If
            End If

        Next

        ' This runs even when no row is checked, passing empty lists; the final False keeps a PDF
        ' from being created for an email send.
        Invoice.gf_PreviewInvoice(ls_emailtoPDFinvoices, True, ls_emailtoinvoices, CBool(Session("gbAttachInvtoSingleEmail")), False) 'Passing false as 5th parameter as we do not want to create PDF when user clicks Email button

    End Sub
    ''' <summary>
    ''' Splits an optional trailing ASC or DESC from the sort text, upper-cases it, and accepts only
    ''' invoice_number or a grid column's SortExpression, compared case-insensitively. It returns
    ''' the column's own spelling plus the direction, or "" for any other field. For example,
    ''' "Invoice_Number desc" gives "invoice_number DESC".
    ''' </summary>
    Private Function fp_GetGridOrderBy(ByVal ps_order_by As String) As String
        Dim ls_field As String = ps_order_by.Trim
        Dim ls_direction As String = ""
        If ls_field.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) OrElse ls_field.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
            ' The direction is the text after the last space, and the field is everything before
            ' it.
            ls_direction = ls_field.Substring(ls_field.LastIndexOf(" "c) + 1).ToUpperInvariant()
            ls_field = ls_field.Substring(0, ls_field.LastIndexOf(" "c)).Trim
        End If
        If String.Equals(ls_field, "invoice_number", StringComparison.OrdinalIgnoreCase) Then
            Return ("invoice_number " & ls_direction).Trim
        End If
        For Each lo_column As DataGridColumn In grid_invoice.Columns
            If lo_column.SortExpression <> "" AndAlso String.Equals(lo_column.SortExpression, ls_field, StringComparison.OrdinalIgnoreCase) Then
                Return (lo_column.SortExpression & " " & ls_direction).Trim
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Counts rows whose chkSelect box is checked; any exception while reading the rows gives 0.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Dim li_gridSelectedCount As Integer = 0
        Try
            For i As Integer = 0 To grid_invoice.Items.Count - 1
                If CType(Me.grid_invoice.Items(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                    li_gridSelectedCount += 1
                End If
            Next

            Return li_gridSelectedCount
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Class

' Shows the invoices of the project held in session as a paged grid, with a currency totals
' footer. Page_Load checks the session and the project before any data work, then binds the grid
' only on the first request. The paging handler and the initial load both go through
' lf_FillInvoiceGrid, which runs the query on the session's shared connection. Row binding then
' formats each data row and fills the footer through lf_FillInvoiceGridTotalDetail.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class projectInvoicesList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Defaults to 0011-01-01, ten years after the earliest Date, and stays so unless
    ''' lf_FillInvoiceGrid parses a from date.
    ''' </summary>
    Public fdate As Date = Date.MinValue.AddYears(10)

    ''' <summary>
    ''' Defaults to ten years before the latest Date, which is 9989-12-31 23:59:59.9999999.
    ''' </summary>
    Public tdate As Date = Date.MaxValue.AddYears(-10)
    Private projectId? As Guid

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from its own SessionID gets the timeout message, and
        ' Response.End stops the page before any binding runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Without a project in session there is nothing to list, so the user is sent back to the
        ' project list.
        If (Session("pid") Is Nothing) Then
            Response.Redirect("../Project/ProjectList.aspx")
        End If
        ' On postbacks the grid is not rebound here; paging rebinds it through its own handler.
        If Not Page.IsPostBack Then
            lf_FillInvoiceGrid()
        End If

    End Sub

    Private Sub lf_FillInvoiceGrid()

        Try
            ' A missing or malformed session value throws here, and the catch below leaves the
            ' grid unbound.
            projectId = New Guid(Session("Pid").ToString())
            If projectId IsNot Nothing Then

                ' fdate keeps its default unless a date parses. The session value is read only
                ' when the "fromdate" query value does not parse.
                Dim parsedFrom As Date
                If Date.TryParse(Page.Request.QueryString("fromdate"), parsedFrom) Then
                    fdate = parsedFrom
                ElseIf Session("invoicefromdate") IsNot Nothing AndAlso
                    Date.TryParse(Session("invoicefromdate").ToString, parsedFrom) Then
                    fdate = parsedFrom
                End If
                ' The second query value is read by position, not by name. Because tdate is passed
                ' by reference, a failed parse sets it to Date.MinValue before the session value
                ' is tried. The default survives only when the session branch is not taken, or
                ' when it is taken and no session value is present.
                If Not (Page.Request.QueryString.Count > 1 AndAlso
                    Date.TryParse(Page.Request.QueryString(1), tdate)) AndAlso
                    Session("invoicetodate") IsNot Nothing Then
                    Date.TryParse(Session("invoicetodate").ToString, tdate)
                End If
                ' Null amounts become zero, so an expense of 100 with a null markup gives EXP 100.
                ' The Lock Icon column is '1' only for invoices exported to accounting, and NULL
                ' otherwise. Draft invoices, whose flag is 1, are left out.
                Dim sqlsting As String = "SELECT " & _
                        " I.invoice_id, " & _
                 "CAST(COALESCE (flag_fully_paid, 0) AS bit) AS FLAG," & _
                    " I.invoice_date," & _
                    " I.invoice_number," & _
                    " I.invoice_method, " & _
                    " COALESCE(I.cap_amount,0) AS CAP," & _
                    " COALESCE(I.no_cap_amount,0) AS NOCAP," & _
                    " COALESCE(I.expense_amount,0) + COALESCE(I.expense_markup_amount,0) AS EXP," & _
                    " COALESCE(I.clc_total_adjustment,0) AS ADJUST," & _
                    " COALESCE(I.interest,0) AS INTEREST," & _
                    " COALESCE(I.clc_total_tax,0) AS TAX," & _
                    " COALESCE(I.invoice_amount,0) AS TOTAL," & _
                    " CASE WHEN I.flag_accounting_export = 1 THEN '1' END AS 'Lock Icon' " & _
                " FROM" & _
                    " invoice I" & _
                " WHERE " & _
                    " I.project_id = '" & projectId.ToString & "' AND " & _
                    " I.ol_client_id = 1 AND " & _
                    " (I.flag_draft IS NULL OR I.flag_draft = 0) "

                Dim dt As New DataTable
                ' The connection comes from session state under "cnGlobal" and is not opened or
                ' closed here.
                Dim cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
                dt = gf_GetDataTable2(cn, sqlsting)
                projectinvoicesGrd.DataSource = dt
                projectinvoicesGrd.DataBind()
            End If
        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Footer totals come from a separate call, not from summing the grid rows. A DBNull or missing
    ''' column throws in CDec and is only traced.
    ''' </summary>
    Private Sub lf_FillInvoiceGridTotalDetail(ByRef footerrow As GridViewRow)

        Try
            projectId = New Guid(Session("Pid").ToString())
            If projectId IsNot Nothing Then

                Dim dgrow = Invoice.gf_GetProjectInvoicesTotalDetail(projectId.Value, 1)
                If dgrow IsNot Nothing AndAlso dgrow.Rows.Count > 0 Then
                    footerrow.Cells(5).Text = CDec(dgrow.Rows(0).Item("Cap")).ToString("C")
                    footerrow.Cells(6).Text = CDec(dgrow.Rows(0).Item("noCap")).ToString("C")
                    footerrow.Cells(7).Text = CDec(dgrow.Rows(0).Item("expenseAmount")).ToString("C")
                    footerrow.Cells(8).Text = CDec(dgrow.Rows(0).Item("Adjustment")).ToString("C")
                    footerrow.Cells(9).Text = CDec(dgrow.Rows(0).Item("Intrest")).ToString("C")
                    footerrow.Cells(10).Text = CDec(dgrow.Rows(0).Item("Tax")).ToString("C")
                    footerrow.Cells(11).Text = CDec(dgrow.Rows(0).Item("total")).ToString("C")
                End If
            End If
        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try

    End Sub
    Protected Sub projectinvoiceslistHeader_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles projectinvoicesGrd.RowDataBound
        ' Any failing statement, such as a control not found, is skipped, and the next one runs.
        On Error Resume Next
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim bt = TryCast(e.Row.FindControl("selectinvoice"), ImageButton)
            bt.Attributes.Add("onclick", "SelectRow()")
            Dim invoicemthod = TryCast(e.Row.FindControl("invoicemethod"), Label)

            invoicemthod.Text = invoicemthod.Text.Replace(" ", "-")
            ' Spaces are replaced first, so length counts the hyphens. A 20-character method
            ' becomes its first 14 characters plus "...", 17 in all.
            invoicemthod.Text = If(invoicemthod.Text.Length > 15, invoicemthod.Text.Substring(0, 14) & "...", invoicemthod.Text)


            Dim islock = TryCast(e.Row.FindControl("islock"), Label)
            ' The lock image shows only when the label holds "1", the value the query gives
            ' exported invoices.
            If islock.Text <> "1" Then
                Dim cp1 = TryCast(e.Row.Cells(12).Controls(1), Image)
                cp1.Visible = False
            End If

        ElseIf e.Row.RowType = DataControlRowType.Footer Then
            lf_FillInvoiceGridTotalDetail(e.Row)
        End If


    End Sub

    Protected Sub projectinvoicesGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectinvoicesGrd.SelectedIndexChanged
        Dim pid = projectinvoicesGrd.SelectedDataKey.Value
    End Sub

    Protected Sub projectinvoicesGrd_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles projectinvoicesGrd.PageIndexChanging

        ' Setting the index alone shows nothing new, since the grid is not rebound on postback.
        ' Rebinding re-runs the query and re-reads the dates.
        projectinvoicesGrd.PageIndex = e.NewPageIndex
        lf_FillInvoiceGrid()

    End Sub
End Class

' Shows a project's transactions in a paged grid, optionally limited to a date range. Page_Load
' ends the response when the session no longer matches and redirects when no project is selected.
' It binds the grid only on the first request. lf_FillInvoiceGrid takes the project from session
' and the date bounds from the query string or session, paging rebinds through it, and
' RowDataBound adds header tooltips and hides a per-row image.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Public Class TransactionList
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents projecttransactionGrd As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' TryParse below writes into these fields by reference and sets them to Date.MinValue when
    ''' parsing fails, so after lf_FillInvoiceGrid runs they may no longer hold these starting
    ''' values.
    ''' </summary>
    Public fdate As Date = Date.MinValue.AddYears(10)
    Public tdate As Date = Date.MaxValue.AddYears(-10)
    Dim projectId As Guid?
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current SessionID makes the page write the timeout
        ' message, and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Session("pid") Is Nothing Then
            Response.Redirect("../Project/ProjectList.aspx")

        End If
        If Page.IsPostBack = False Then
            Call lf_FillInvoiceGrid()
        End If
    End Sub
    Private Sub lf_FillInvoiceGrid()
        Try
            Dim fromDate As Date?
            Dim toDate As Date?
            ' New Guid throws on a malformed value, and ToString throws when the key is absent.
            ' Either exception lands in the Catch and leaves the grid unbound.
            projectId = New Guid(Session("Pid").ToString())
            If projectId.HasValue Then
                ' The query-string date wins, and the session value is only a fallback. If neither
                ' parses, fromDate stays Nothing and no lower bound is passed.
                If DateTime.TryParse(Page.Request.QueryString("fromdate"), fdate) Then

                    fromDate = AOCulture.gf_ConvertToSystemDate(fdate.ToString())
                ElseIf Session("transactionfromdate") IsNot Nothing AndAlso DateTime.TryParse(Session("transactionfromdate").ToString(), fdate) Then

                    fromDate = AOCulture.gf_ConvertToSystemDate(fdate.ToString())
                End If

                ' The upper bound is taken by position, from the second query-string entry rather
                ' than by name, so it depends on the order of parameters in the URL.
                If Page.Request.QueryString.Count > 1 AndAlso DateTime.TryParse(Page.Request.QueryString(1), tdate) Then
                    toDate = AOCulture.gf_ConvertToSystemDate(tdate.ToString())
                ElseIf Session("transactiontodate") IsNot Nothing AndAlso DateTime.TryParse(Session("transactiontodate").ToString(), tdate) Then
                    toDate = AOCulture.gf_ConvertToSystemDate(tdate.ToString())
                End If
                projecttransactionGrd.DataSource = Transaction.gf_GetProjectTransactions(projectId.Value, 1,
                                                                                         fromDate, toDate)
                projecttransactionGrd.DataBind()
            End If

        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try
    End Sub

    Protected Sub projecttransactionGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projecttransactionGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To projecttransactionGrd.Columns.Count - 1

                e.Row.Cells(i).ToolTip = "Sort by " & projecttransactionGrd.Columns(i).HeaderText

            Next
        End If

        Try

            ' Cell 8 is expected to hold the image at control index 1 and a label at index 3. A
            ' row whose label text is not "1" has its image hidden. A different template layout
            ' makes the index or cast fail, and the empty Catch ignores that.
            If e.Row.RowType = DataControlRowType.DataRow AndAlso TryCast(e.Row.Cells(8).Controls(3), Label).Text <> "1" Then
                TryCast(e.Row.Cells(8).Controls(1), Image).Visible = False

            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub projecttransactionGrd_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles projecttransactionGrd.PageIndexChanging
        ' The data is fetched again after the page index moves, which also re-reads the date
        ' bounds.
        projecttransactionGrd.PageIndex = e.NewPageIndex
        lf_FillInvoiceGrid()

    End Sub
End Class

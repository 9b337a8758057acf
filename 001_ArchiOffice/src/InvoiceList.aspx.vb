''' <summary>
''' The invoice list page (ListForms/InvoiceList.aspx). Search and billing pages build their
''' invoice queries from its shared SQL: gs_SQL &amp; " invoice " &amp; gs_JoinClaus.
''' </summary>
Public Class InvoiceList
    Inherits System.Web.UI.Page
    ' Search.SearchResultSet adds a user_table join on project for "Invoice", so project must be
    ' joined here under its own name.
    Public Shared gs_SQL As String = "select distinct invoice.invoice_id, invoice.invoice_number, invoice.invoice_date, invoice.invoice_amount, invoice.flag_draft, invoice.flag_fully_paid, invoice.project_id, project.project_number, project.project_name from "
    Public Shared gs_JoinClaus As String = " left outer join project on project.project_id = invoice.project_id "

    Protected WithEvents grdInvoices As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Lists what the caller handed over: the invoices of the project (pid) or client (Contact_id)
    ''' it names, else the rows its search or List button left (requestFromSearch, ReturnPage),
    ''' else all rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Dim lsId As String = Request.QueryString("pid") & "", lsField As String = "project_id"
        If lsId = "" Then
            lsId = Request.QueryString("Contact_id") & ""
            lsField = "contact_id"
        End If
        If lsId <> "" Then
            Dim cmd As New SqlClient.SqlCommand(gs_SQL & " invoice " & gs_JoinClaus & " WHERE invoice." & lsField & " = @id")
            cmd.Parameters.AddWithValue("@id", New Guid(lsId))
            SearchedResultSet.FillSearchedResultSet(Me, "Invoice", TypeHelper.gf_GetDataTable(cmd))
        End If
        Search.gf_BindGrid(Me, grdInvoices, "Invoice", Request.QueryString("requestFromSearch") Is Nothing AndAlso Request.QueryString("ReturnPage") Is Nothing, gs_SQL & " invoice " & gs_JoinClaus)
    End Sub

    Private Sub grdInvoices_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdInvoices.PageIndexChanging
        grdInvoices.PageIndex = e.NewPageIndex
        grdInvoices.DataBind()
    End Sub
End Class

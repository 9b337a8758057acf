Imports System.Web.UI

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
End Class

''' <summary>
''' The transaction list page (ListForms/TransactionList.aspx). Billing pages build their
''' transaction queries from its shared SQL: gs_SQL &amp; " transaction_table " &amp; gs_JoinClaus,
''' then filter on transaction_items columns and order by transaction_table.trans_no.
''' </summary>
Public Class TransactionListf
    Inherits System.Web.UI.Page
    Public Shared gs_SQL As String = "select distinct transaction_table.trans_id, transaction_table.trans_no, transaction_table.transaction_date, transaction_table.amount, transaction_table.clc_contact_name, transaction_table.project_id, project.project_number, project.project_name from "
    Public Shared gs_JoinClaus As String = " left outer join transaction_items on transaction_items.trans_id = transaction_table.trans_id left outer join project on project.project_id = transaction_table.project_id "
End Class

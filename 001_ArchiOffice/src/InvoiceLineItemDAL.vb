' Inserts one invoice line item row into invoice_lineitems through a single Shared function,
' binding each field of an InvoiceLineItem to a named SQL parameter. The private constructor keeps
' callers on that Shared function, and each call builds its own command, so calls share no command
' state. The command runs on the connection kept in the web session under "cnGlobal" and joins the
' transaction the caller passes in. Committing or rolling back the insert is therefore left to the
' caller.
Option Explicit On

Public Class InvoiceLineItemDAL

    ''' <summary>
    ''' Not used by the insert, which builds its own command on each call.
    ''' </summary>
    Private Shared _cmd As System.Data.SqlClient.SqlCommand

    ''' <summary>
    ''' Private so the type is used only through its Shared members.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns the count of rows SQL Server reports as affected by ExecuteNonQuery. Any database
    ''' error, such as a constraint violation, reaches the caller as a SqlException rather than as a
    ''' return value.
    ''' </summary>
    Public Shared Function gf_CreateNewInvoiceLineItem(ByVal newinvoicelineitem As InvoiceLineItem, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As System.Data.SqlClient.SqlTransaction) As Integer

        ' This local declaration hides the Shared _cmd field for the rest of the function.
        Dim _cmd As New System.Data.SqlClient.SqlCommand
        ' The session value is assigned without a cast, so it must hold a SqlConnection. That
        ' connection must already be open, because nothing here opens it, and ExecuteNonQuery
        ' fails on a closed or missing connection.
        _cmd.Connection = System.Web.HttpContext.Current.Session("cnGlobal")

        With _cmd
            ' Twenty columns are listed, each with a matching named parameter. A new column has to
            ' be added to both lists and also given a parameter below.
            .CommandText = "INSERT INTO invoice_lineitems (invoice_lineitem_id, project_id, invoice_id, ol_client_id, project_phase_id, project_jobcode_id, flag_cap, amount, qblinkid, modify_date, clc_budget_percent,clc_budget_fees_fixed,clc_actual_percent,clc_invoiced_percent,clc_invoiced_fees_fixed,invoice_bill_percent,invoice_bill_fees, clc_invoiced_fees_remaining,node_expanded_for_billing,flag_show_on_invoice) " & _
                " VALUES (@invoice_lineitem_id, @project_id, @invoice_id, @ol_client_id, @project_phase_id, @project_jobcode_id, @flag_cap, @amount, @qblinkid, @modify_date, @clc_budget_percent, @clc_budget_fees_fixed, @clc_actual_percent, @clc_invoiced_percent, @clc_invoiced_fees_fixed, @invoice_bill_percent, @invoice_bill_fees, @clc_invoiced_fees_remaining,@node_expanded_for_billing,@flag_show_on_invoice)"
            
            .CommandType = CommandType.Text
            ' _trn must have been begun on the session connection, because SqlClient refuses a
            ' command whose transaction belongs to another connection. A Nothing value is accepted
            ' only while that connection has no open transaction.
            .Transaction = _trn
            .Parameters.Clear()
            ' This is the only parameter bound directly, without a HasValue or empty check.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@invoice_lineitem_id", System.Data.SqlDbType.UniqueIdentifier)).Value = newinvoicelineitem.invoice_lineitem_id
            ' SqlClient binds parameters by name, so adding @invoice_id before @project_id, unlike
            ' the column order above, does not change which column gets which value. IIf returns
            ' Object: a nullable that has a value is boxed as its underlying value, and an empty
            ' one becomes DBNull.Value, which stores NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@invoice_id", System.Data.SqlDbType.UniqueIdentifier)).Value = IIf(newinvoicelineitem.invoice_id.HasValue, newinvoicelineitem.invoice_id, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@project_id", System.Data.SqlDbType.UniqueIdentifier)).Value = IIf(newinvoicelineitem.project_id.HasValue, newinvoicelineitem.project_id, DBNull.Value)

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ol_client_id", System.Data.SqlDbType.Int)).Value = IIf(newinvoicelineitem.ol_client_id.HasValue, newinvoicelineitem.ol_client_id, DBNull.Value)

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@project_phase_id", System.Data.SqlDbType.UniqueIdentifier)).Value = IIf(newinvoicelineitem.project_phase_id.HasValue, newinvoicelineitem.project_phase_id, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@project_jobcode_id", System.Data.SqlDbType.UniqueIdentifier)).Value = IIf(newinvoicelineitem.project_jobcode_id.HasValue, newinvoicelineitem.project_jobcode_id, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@flag_cap", System.Data.SqlDbType.Int)).Value = IIf(newinvoicelineitem.flag_cap.HasValue, newinvoicelineitem.flag_cap, DBNull.Value)
            ' The decimal parameters are declared without precision or scale, so SqlClient infers
            ' both from each value sent.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@amount", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.amount.HasValue, newinvoicelineitem.amount, DBNull.Value)
            ' Unlike the other fields, qblinkid is tested as a string. Both Nothing and "" are
            ' written as NULL, so an empty link id is stored as NULL, not as an empty string.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@qblinkid", System.Data.SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(newinvoicelineitem.qblinkid), DBNull.Value, newinvoicelineitem.qblinkid)
            ' The date is taken from the item as given, and no current time is filled in here, so
            ' a missing modify_date is stored as NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@modify_date", System.Data.SqlDbType.DateTime)).Value = IIf(newinvoicelineitem.modify_date.HasValue, newinvoicelineitem.modify_date, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@clc_budget_percent", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.clc_budget_percent.HasValue, newinvoicelineitem.clc_budget_percent, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@clc_budget_fees_fixed", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.clc_budget_fees_fixed.HasValue, newinvoicelineitem.clc_budget_fees_fixed, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@clc_actual_percent", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.clc_actual_percent.HasValue, newinvoicelineitem.clc_actual_percent, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@clc_invoiced_percent", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.clc_invoiced_percent.HasValue, newinvoicelineitem.clc_invoiced_percent, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@clc_invoiced_fees_fixed", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.clc_invoiced_fees_fixed.HasValue, newinvoicelineitem.clc_invoiced_fees_fixed, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@invoice_bill_percent", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.invoice_bill_percent.HasValue, newinvoicelineitem.invoice_bill_percent, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@invoice_bill_fees", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.invoice_bill_fees.HasValue, newinvoicelineitem.invoice_bill_fees, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@clc_invoiced_fees_remaining", System.Data.SqlDbType.Decimal)).Value = IIf(newinvoicelineitem.clc_invoiced_fees_remaining.HasValue, newinvoicelineitem.clc_invoiced_fees_remaining, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@node_expanded_for_billing", System.Data.SqlDbType.Int)).Value = IIf(newinvoicelineitem.node_expanded_for_billing.HasValue, newinvoicelineitem.node_expanded_for_billing, DBNull.Value)
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@flag_show_on_invoice", System.Data.SqlDbType.Int)).Value = IIf(newinvoicelineitem.flag_show_on_invoice.HasValue, newinvoicelineitem.flag_show_on_invoice, DBNull.Value)
        End With

        ' Because the command runs inside _trn, the inserted row becomes permanent only when the
        ' caller commits that transaction.
        Return _cmd.ExecuteNonQuery()

    End Function

End Class

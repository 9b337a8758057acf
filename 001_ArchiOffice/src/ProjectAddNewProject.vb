''' <summary>
''' Set-up steps for a new project.
''' </summary>
Public Class ProjectAddNewProject

    ''' <summary>
    ''' Gives a project its project_bill row and fills the payment terms, invoice report,
    ''' balance-due flag, invoice output and detailed-draft flag from the client's invoice_defaults
    ''' row (left NULL when the client has none). Project types carry no billing defaults, so
    ''' pProjectTypeId does not change the row. Returns the number of rows inserted.
    ''' </summary>
    Public Shared Function Add_Project_InvoiceDefaults(ByVal pProjectId As Guid, ByVal pProjectTypeId As String, ByVal pOlClientId As Integer) As Integer
        Dim lProjectBillId As Guid = Guid.NewGuid
        Dim sql As New SQLNative
        sql.AddParameter("@project_bill_id", SqlDbType.UniqueIdentifier, lProjectBillId)
        sql.AddParameter("@project_id", SqlDbType.UniqueIdentifier, pProjectId)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, pOlClientId)
        Dim lRows As Integer = sql.ExecuteSql("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id) VALUES (@project_bill_id, @project_id, @ol_client_id)", True)

        sql.AddParameter("@project_bill_id", SqlDbType.UniqueIdentifier, lProjectBillId)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, pOlClientId)
        sql.ExecuteSql("UPDATE project_bill SET " & _
            "payment_terms = (SELECT TOP 1 payment_terms_days FROM invoice_defaults WHERE ol_client_id = @ol_client_id), " & _
            "invoice_report = (SELECT TOP 1 invoice_report FROM invoice_defaults WHERE ol_client_id = @ol_client_id), " & _
            "invoice_balance_due = (SELECT TOP 1 invoice_balance_due FROM invoice_defaults WHERE ol_client_id = @ol_client_id), " & _
            "invoice_output = (SELECT TOP 1 pref_invoice_output FROM invoice_defaults WHERE ol_client_id = @ol_client_id), " & _
            "Flag_Show_Detailed_Draft = (SELECT TOP 1 flag_show_detailed_draft FROM invoice_defaults WHERE ol_client_id = @ol_client_id) " & _
            "WHERE project_bill_id = @project_bill_id", True)
        Return lRows
    End Function

End Class

' Gives the Invoice class shared query methods that read invoice and billing data from SQL Server,
' as DataTables or as Invoice objects. Each method opens its own SqlConnection from SQLNative's
' connection string, passes it with no transaction to an InvoiceDAL method, and disposes it when
' the Using block ends. Methods that return Invoice objects pass each DataRow through
' convertToInvoice, which copies columns onto properties by name. SQL exceptions and other
' exceptions are rethrown to the caller, so only convertToInvoice turns a failure into Nothing.
Imports System.Data.SqlClient
Imports System.Reflection

Partial Public Class Invoice

#Region "project D1 template"

    ''' <summary>
    ''' Builds an Invoice by reflection: each column whose name exactly matches a public property of
    ''' Invoice is copied onto that property. Columns with no matching property are ignored, and
    ''' properties with no matching column keep their default values.
    ''' </summary>
    Public Shared Function convertToInvoice(_row As DataRow) As Invoice
        Try
            Dim invoice As New Invoice
            Dim fields() As System.Reflection.PropertyInfo
            Dim t As Type = invoice.GetType
            fields = t.GetProperties()
            For Each col As DataColumn In _row.Table.Columns
                ' DBNull columns are skipped, so a NULL in the database leaves the property at its
                ' default instead of failing the assignment.
                If _row.Item(col) IsNot DBNull.Value Then
                    Dim colName As String = col.ColumnName
                    Dim pro As PropertyInfo = t.GetProperty(colName)
                    If pro IsNot Nothing Then
                        ' SetValue throws if the column's value type cannot be assigned to the
                        ' property type, and that lands in the Catch below.
                        pro.SetValue(invoice, _row.Item(col), Nothing)
                    End If
                End If
            Next
            Return invoice
        Catch ex As Exception

        End Try
        ' Reached only when an exception occurred during mapping, so a partly filled Invoice is
        ' discarded and the caller gets Nothing.
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns invoices for a project and client as a DataTable; isdetailrequired chooses between
    ''' two InvoiceDAL overloads, and only the non-detail one takes a date range.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(projectId As Guid, olclientID As Integer, invoiceFromDate As Date?, Optional invoiceToDate As Date? = Nothing, Optional sortordre As String = "asc", Optional isdetailrequired As Boolean = False) As DataTable
        Try

            Using connection As New SqlConnection(New SQLNative().ConnectionString)

                ' A newly constructed SqlConnection starts closed, so this check always leads to
                ' Open here; the same pattern recurs in every method below.
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                If isdetailrequired = False Then
                    ' Missing dates are widened to a broad window: with neither date given, the
                    ' range runs from thirty years before now to ten years after now.
                    Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, If(invoiceFromDate IsNot Nothing, invoiceFromDate.Value, Date.Now.AddYears(-30)), If(invoiceToDate IsNot Nothing, invoiceToDate.Value, Date.Now.AddYears(10)), connection, Nothing)
                ElseIf isdetailrequired = True Then
                    Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, connection, Nothing, False)
                Else
                    Return Nothing
                End If


            End Using

        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Loads one invoice by its ID and maps only the first returned row; an empty or missing result
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function gf_GetInvoiceDetail(_invoiceid As Guid) As Invoice
        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Dim dt As DataTable = InvoiceDAL.gf_GetInvoiceDetail(_invoiceid, connection, Nothing)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return convertToInvoice(dt(0))
                End If
                Return Nothing
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the project's invoices as Invoice objects rather than a DataTable, using the detail
    ''' overload of the DAL call.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(projectId As Guid, olclientID As Integer) As List(Of Invoice)
        Try

            Using connection As New SqlConnection(New SQLNative().ConnectionString)

                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Dim dt As DataTable = InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, connection, Nothing, False)
                Dim result As New List(Of Invoice)
                ' A Nothing table yields an empty list, not Nothing, so callers can iterate the
                ' result without a null check.
                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        Dim i As Invoice = convertToInvoice(row)
                        ' Rows that convertToInvoice could not map come back as Nothing and are
                        ' left out, so the list can hold fewer items than the table had rows.
                        If i IsNot Nothing Then
                            result.Add(i)
                        End If
                    Next
                End If
                Return result
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Passes the draft-invoice filters through unchanged; note that the DAL call takes _leaderID
    ''' last, after the connection and transaction, unlike the order of this method's parameters.
    ''' </summary>
    Public Shared Function gf_GetBillingDraftInvoices(_projectID As Guid?, _fromdate As Date, _todate As Date, clientid As Guid?, _principlaid As Guid?, _invmethod As String, _leaderID As Guid?, _department As String, _clientCompany As String) As DataTable
        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Return InvoiceDAL.gf_GetDraftInvoices(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, _department, _clientCompany, connection, Nothing, _leaderID)
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Passes the outstanding-invoice filters, including the _aging value, straight to InvoiceDAL
    ''' and returns its table.
    ''' </summary>
    Public Shared Function gf_GetBillingOutstandings(_projectID As Guid?, _fromdate As Date, _todate As Date, clientid As Guid?, _principlaid As Guid?, _invmethod As String, _aging As Short, _leaderId As Guid?, _department As String, _clientCompany As String) As DataTable
        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Return InvoiceDAL.gf_GetBillingOutstandings(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, _aging, _leaderId, _department, _clientCompany, connection, Nothing)
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns billing projects filtered by status, slip type and optional dates; the nullable
    ''' dates are handed to InvoiceDAL as they are, without defaults.
    ''' </summary>
    Public Shared Function gf_GetBillingProjects(_status As String, _sliptype As Short, _fromdate As Date?, _todate As Date?, clientid As Guid?, _principlaid As Guid?, _invmethod As String, _clientCompany As String) As DataTable
        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Return InvoiceDAL.gf_GetBillingProjects(_status, _sliptype, _fromdate, _todate, clientid, _principlaid, _invmethod, _clientCompany, connection, Nothing)
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Forwards all fourteen billing-history filters in the same order they are declared, followed
    ''' by the connection and a Nothing transaction.
    ''' </summary>
    Public Shared Function gf_GetBillingHistory(_projectID As Guid?, _fromdate As Date, _todate As Date, clientid As Guid?, _principleid As Guid?, _invmethod As String, _exported As Short, _paymentType As Short, _valueFrom As Integer, _valueTo As Integer, _leaderId As Guid?, _department As String, _invoiceNumber As String, _clientCompany As String) As DataTable
        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Return InvoiceDAL.gf_GetBillingHistory(_projectID, _fromdate, _todate, clientid, _principleid, _invmethod, _exported, _paymentType, _valueFrom, _valueTo, _leaderId, _department, _invoiceNumber, _clientCompany, connection, Nothing)
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Looks up one invoice through gf_GetInvoicesByID and maps only the first row; an empty result
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function gf_GetInvoicesID(_invoiceID As Guid) As Invoice
        Try

            Using connection As New SqlConnection(New SQLNative().ConnectionString)

                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Dim dt As DataTable = InvoiceDAL.gf_GetInvoicesByID(_invoiceID, connection, Nothing)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return convertToInvoice(dt(0))
                Else
                    Return Nothing
                End If
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' This function checks if for a specified contact, there are any outstanding unpaid invoices. Returns true if unpaid invoices exist, false if not.
    ''' </summary>
    ''' <param name="contact_id">The ID of the contact to check for unpaid invoices against</param>
    ''' <returns>True if unpaid invoices exist. False if not.</returns>
    Public Shared Function gf_CheckForUnpaidInvoicesForContact(contact_id As Guid) As Boolean

        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                ' The DAL returns a count of unpaid invoices, and only a count above zero is
                ' reported as True.
                Dim invoice_count As Integer = 0
                invoice_count = InvoiceDAL.gf_CheckForUnpaidInvoicesForContact(contact_id, connection, Nothing)
                If invoice_count > 0 Then
                    Return True
                Else
                    Return False
                End If

            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Overload with no dates that covers all invoices of the project by passing the full Date
    ''' range.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(projectId As Guid, olclientID As Integer) As DataTable
        Try

            Using connection As New SqlConnection(New SQLNative().ConnectionString)

                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                ' Date.MinValue and Date.MaxValue are used as the bounds, so no date filter is
                ' intended for this call.
                Return InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId, olclientID, Date.MinValue, Date.MaxValue, connection, Nothing)

            End Using

        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same totals query as the overload above, restricted to the fromdate to todate range given by
    ''' the caller.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(projectId As Guid, olclientID As Integer, fromdate As Date, todate As Date) As DataTable
        Try

            Using connection As New SqlConnection(New SQLNative().ConnectionString)

                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Return InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId, olclientID, fromdate, todate, connection, Nothing)

            End Using

        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Runs the given SQL text as is on a fresh connection and returns every row it produces in one
    ''' DataTable.
    ''' </summary>
    Public Shared Function gf_GetTable(sqlstr As String) As DataTable
        Try

            Using connection As New SqlConnection(New SQLNative().ConnectionString)

                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                ' The command is created from the open connection, so the adapter below reuses it
                ' and does not have to open one itself.
                Dim cmd As SqlCommand = connection.CreateCommand()
                cmd.CommandText = sqlstr
                cmd.CommandType = CommandType.Text
                cmd.Transaction = Nothing
                ' The table name is fixed, whatever query is run, so callers see the same
                ' TableName for every result.
                Dim dt As New DataTable("project invoices_total")
                Dim adp As New SqlDataAdapter(cmd)
                ' Fill loads all rows into memory; the DataTable stays usable after the Using
                ' block disposes the connection.
                adp.Fill(dt)

                Return dt
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
End Class

' Serves invoice and billing reads to callers, each shared method opening its own SQL connection,
' handing it to a matching InvoiceDAL query with no transaction, and returning the result. Some
' methods return the DataTable directly, while others turn rows into Invoice objects through
' convertToInvoice. No state is shared between calls, and no call order is needed, because every
' connection is created and disposed inside a single method. Exceptions from opening or querying
' reach the caller through the rethrowing handlers.
Imports System.Data.SqlClient


Partial Public Class Invoice    

#Region "Get invoices "


    ''' <summary>
    ''' Picks one of two InvoiceDAL overloads from isdetailrequired. Without detail, missing dates
    ''' become a window from 30 years before now to 10 years after now, so a call with neither date
    ''' covers a 40-year span around the present. With detail, no dates are passed on, and the other
    ''' overload receives the project, client, connection, no transaction and False. sortordre is
    ''' not forwarded on either path.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal invoiceFromDate As Date?, Optional ByVal invoiceToDate As Date? = Nothing, Optional ByVal sortordre As String = "asc", Optional ByVal isdetailrequired As Boolean = False) As DataTable

        Try
            ' A newly constructed SqlConnection starts Closed, so Open runs here on every call;
            ' the Using block disposes the connection on every exit, including the early Returns
            ' below.
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                If Not isdetailrequired Then
                    Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, If(invoiceFromDate.HasValue, invoiceFromDate.Value, Date.Now.AddYears(-30)), If(invoiceToDate.HasValue, invoiceToDate.Value, Date.Now.AddYears(10)), mySQLClient, Nothing)
                End If

                If isdetailrequired Then
                    Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, mySQLClient, Nothing, False)
                End If

                Return Nothing

            End Using
        Catch ex As SqlException

            ' Both handlers rethrow without logging or translating, so callers see the same
            ' exception types the DAL raised.
            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Returns the first detail row as an Invoice, or Nothing when the DAL yields no table or an
    ''' empty one. Extra rows are ignored.
    ''' </summary>
    Public Shared Function gf_GetInvoiceDetail(ByVal _invoiceid As Guid) As Invoice

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Dim dt As DataTable = InvoiceDAL.gf_GetInvoiceDetail(_invoiceid, mySQLClient, Nothing)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Rows.Count is above zero here, so ElementAtOrDefault(0) always finds a row
                    ' rather than the default.
                    Return convertToInvoice(dt.AsEnumerable().ElementAtOrDefault(0))
                End If

                Return Nothing

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Unlike the DataTable overload, this one never returns Nothing on a normal run. A missing
    ''' table yields an empty list, and rows that convertToInvoice turns into Nothing are left out.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(ByVal projectId As Guid, ByVal olclientID As Integer) As List(Of Invoice)

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Dim dt As DataTable = InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, mySQLClient, Nothing, False)
                Dim results As New List(Of Invoice)

                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        Dim inv As Invoice = convertToInvoice(dr)
                        If inv IsNot Nothing Then
                            results.Add(inv)
                        End If
                    Next
                End If

                Return results

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Forwards every filter unchanged to gf_GetDraftInvoices. Note that the DAL takes _leaderID
    ''' after the connection and transaction, not with the other filters.
    ''' </summary>
    Public Shared Function gf_GetBillingDraftInvoices(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date, ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String, ByVal _leaderID As Guid?) As DataTable

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                ' The nullable Guid filters are passed as given, so any reading of Nothing as "no
                ' filter" happens in the DAL.
                Return InvoiceDAL.gf_GetDraftInvoices(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, mySQLClient, Nothing, _leaderID)

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Forwards the filters plus the _aging value to gf_GetBillingOutstandings, in the same order
    ''' they arrive, on a fresh connection outside any transaction.
    ''' </summary>
    Public Shared Function gf_GetBillingOutstandings(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date, ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String, ByVal _aging As Short) As DataTable

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Return InvoiceDAL.gf_GetBillingOutstandings(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, _aging, mySQLClient, Nothing)

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Unlike the draft and outstanding queries, the date bounds here are nullable and are
    ''' forwarded as Nothing when absent rather than being replaced with defaults.
    ''' </summary>
    Public Shared Function gf_GetBillingProjects(ByVal _status As String, ByVal _sliptype As Short, ByVal _fromdate As Date?, ByVal _todate As Date?, ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String) As DataTable

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Return InvoiceDAL.gf_GetBillingProjects(_status, _sliptype, _fromdate, _todate, clientid, _principlaid, _invmethod, mySQLClient, Nothing)

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Passes all ten filters through in declared order. _valueFrom and _valueTo are whole numbers,
    ''' so any fractional bound must be rounded by the caller.
    ''' </summary>
    Public Shared Function gf_GetBillingHistory(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date, ByVal clientid As Guid?, ByVal _principleid As Guid?, ByVal _invmethod As String, ByVal _exported As Short, ByVal _paymentType As Short, ByVal _valueFrom As Integer, ByVal _valueTo As Integer) As DataTable

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Return InvoiceDAL.gf_GetBillingHistory(_projectID, _fromdate, _todate, clientid, _principleid, _invmethod, _exported, _paymentType, _valueFrom, _valueTo, mySQLClient, Nothing)

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Same shape as gf_GetInvoiceDetail but backed by gf_GetInvoicesByID. It converts only the
    ''' first row and returns Nothing when there are no rows.
    ''' </summary>
    Public Shared Function gf_GetInvoicesID(ByVal _invoiceID As Guid) As Invoice

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Dim dt As DataTable = InvoiceDAL.gf_GetInvoicesByID(_invoiceID, mySQLClient, Nothing)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return convertToInvoice(dt.AsEnumerable().ElementAtOrDefault(0))
                End If

                Return Nothing

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Turns the count from the DAL into a Boolean. A count of 1 or more gives True, and zero or
    ''' any negative value gives False.
    ''' </summary>
    Public Shared Function gf_CheckForUnpaidInvoicesForContact(ByVal contact_id As Guid) As Boolean

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                If InvoiceDAL.gf_CheckForUnpaidInvoicesForContact(contact_id, mySQLClient, Nothing) > 0 Then
                    Return True
                End If

                Return False

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function

#End Region

#Region "Get Project invoices Total Detail "


    ''' <summary>
    ''' Covers every invoice date by passing Date.MinValue and Date.MaxValue as bounds, unlike
    ''' gf_GetInvoicesByProjectID, which uses bounds relative to now.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(ByVal projectId As Guid, ByVal olclientID As Integer) As DataTable

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Return InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId, olclientID, Date.MinValue, Date.MaxValue, mySQLClient, Nothing)

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' The caller's fromdate and todate go through unchecked, so a todate earlier than fromdate
    ''' reaches the DAL as given.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal fromdate As Date, ByVal todate As Date) As DataTable

        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                Return InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId, olclientID, fromdate, todate, mySQLClient, Nothing)

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Runs sqlstr exactly as passed, as command text, and returns every result row in a table
    ''' named "project invoices_total".
    ''' </summary>
    Public Shared Function gf_GetTable(ByVal sqlstr As String) As DataTable

        Dim cmd As SqlCommand


        Try
            Using mySQLClient As New SqlConnection(New SQLNative().ConnectionString)
                If mySQLClient.State <> ConnectionState.Open Then
                    mySQLClient.Open()
                End If

                cmd = mySQLClient.CreateCommand()
                cmd.CommandText = sqlstr

                cmd.CommandType = CommandType.Text
                ' Nothing is assigned because no transaction exists on this connection, so the
                ' command runs on its own.
                cmd.Transaction = Nothing
                Dim dt As New DataTable("project invoices_total")
                Dim da As New SqlDataAdapter(cmd)
                ' Fill finds the connection already open and leaves it open, and the Using block
                ' closes it after the table is returned. If the statement returns no rows, the
                ' result is an empty table rather than Nothing.
                da.Fill(dt)
                Return dt

            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception

            Throw ex

        End Try

    End Function

#End Region


End Class

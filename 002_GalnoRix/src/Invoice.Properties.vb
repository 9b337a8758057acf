' Holds an invoice as plain properties: stored columns, calculated totals, tax and adjustment
' figures, query text and result sets, plus the line items. Two routines move an invoice between
' storage and memory. gf_Save inserts a new invoice and then each entry of InvoiceLineItems inside
' one transaction, and it acts only while State is BoState.New. convertToInvoice builds an Invoice
' from a DataRow by matching column names to property names through reflection. Line items must be
' in InvoiceLineItems before gf_Save is called, because they are written in the same transaction
' right after the invoice row.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports GalnoRix.Utilities
Imports System.Net.Mail
Imports System.Web.Configuration
Imports System.Web.UI.WebControls

Partial Public Class Invoice

    Public Property clc_total_tax As Nullable(Of Double)

    Public Property flag_draft As Nullable(Of Integer)

    Public Property clc_balance_due As Nullable(Of Double)

    Public Property cutoff_date As Nullable(Of Date)

    Public Property clc_last_invoice_date As Nullable(Of Date)

    Public Property clc_last_invoice_amount As Nullable(Of Double)

    Public Property clc_due_date As Nullable(Of Date)

    Public Property clc_days_past_due As Nullable(Of Integer)

    Public Property flag_selected_invoice As Nullable(Of Integer)

    Public Property clc_total_adjustments As Nullable(Of Double)

    Public Property qb_id As String

    Public Property billoptexpmarkuptype As String

    Public Property billoptexpmarkupvalue As Nullable(Of Double)

    Public Property qblinkid As String

    Public Property clc_outstanding As Nullable(Of Double)

    Public Property invoice_title As String

    ''' <summary>
    ''' Starts as an empty list, so an invoice with no line items still saves its header row; the
    ''' insert loop in gf_Save simply runs zero times.
    ''' </summary>
    Public Property InvoiceLineItems As New List(Of InvoiceLineItem)

    ''' <summary>
    ''' Defaults to New, so a freshly constructed invoice is accepted by gf_Save. One built by
    ''' convertToInvoice also stays New unless the source row has a column named State.
    ''' </summary>
    Public Property State As BoState = BoState.New

    Public Property flag_detaileddraft As Nullable(Of Integer)

    Public Property cutOffStart As String

    Public Property cutOffEnd As String

    Public Property cap As Short

    Public Property capAmount As Double

    Public Property principal As String

    Public Property numberPrevious As String

    Public Property compoundInterest As String

    Public Property interestRate As String

    Public Property interestTerms As String

    Public Property fixedFeeSQLQuery As String

    Public Property fixedFeeTotal As String

    Public Property fixedFeeTotalBudgetPer As String

    Public Property fixedFeeTotalBudget As String

    Public Property fixedFeeTotalPreviousPer As String

    Public Property fixedFeeTotalPrevious As String

    Public Property fixedFeeTotalBillPer As String

    Public Property fixedFeeTotalBill As String

    Public Property fixedFeeTotalRemain As String

    Public Property fixedFeeTax1 As String

    Public Property fixedFeeTax2 As String

    Public Property fixedFeeTotal_withTax As String

    Public Property ds_fixedFees As DataSet

    Public Property timeShow As Boolean

    Public Property ds_HourlyBasicSvc As DataSet

    Public Property hourlyBasicSvcSQLQuery As String

    Public Property timeTax1 As Double

    Public Property timeTax2 As Double

    Public Property timeTaxTotal As Double

    Public Property showTimeAdj As String

    Public Property timeTotal As Double = 0

    Public Property hourlyBasicSvcTotal As Double

    Public Property taxTotal As Double

    Public Property expenseTotal As Double

    Public Property retainerFromForInvoice As Double

    Public Property showRetainer As String

    Public Property retainerFrom As Double

    Public Property creditsForInvoice As Double

    Public Property credits As Double

    Public Property expenseTax1 As Double

    Public Property expenseTax2 As Double

    Public Property hourlyBasicSvcTax1 As Double

    Public Property hourlyBasicSvcTax2 As Double

    Public Property hourlyBasicSvcTotal_withTax As Double

    Public Property hourlyBasicSvcTaxTotal As Double

    Public Property tax1 As Double

    Public Property tax2 As Double

    Public Property additionalTotal As Double

    Public Property timeTotal_withTax As Double

    Public Property timeAdjustment As Double

    Public Property adjustmentApplyTo As Integer

    Public Property adjustmentMethod As Integer

    Public Property adjustmentValue As Double

    Public Property adjustmentBy As String

    Public Property expenseShow As Boolean

    Public Property expenseSQLQuery As String

    Public Property expenseAdjustment As Double

    Public Property expenseMarkup As Double

    Public Property expenseTaxTotal As Double

    Public Property expenseTotal_withTax As Double

    Public Property expense_markup_by As Short

    Public Property dtUnpaidInvs As DataTable

    Public Property payments As Double

    Public Property retainerTo As Double

    Public Property retainerRefund As Double

    Public Property retainerBalance As Double

    Public Property refunds As Double

    Public Property tax1Total As Double

    Public Property tax2Total As Double

    Public Property taxLabel1 As String

    Public Property taxLabel2 As String

    Public Property dueDate As Date

    Public Property totalAdjustment As Double

    Public Property previousBalance As Double

    Public Property invoiceBalanceDue As String

    Public Property total As Double

    Public Property balance As Double

    Public Property projectBalance As Double

    Public Property slipAdjustment As Double

    Public Property slipAdjustmentBasic As Double

    Public Property slipAdjustmentAdditional As Double

    Public Property showFeeCalc As Boolean

    Public Property invoice_message As String

    Public Property timeSQLQuery As String

    Public Property projectTaxModel As String

    Public Property projectTaxRate1 As Double

    Public Property projectTaxRate2 As Double

    Public Property dpesMult As Double

    Public Property dpesType As String

    Public Property TermDays As String

    Public Property alt_invoice_number As String

    ''' <summary>
    ''' Returns 1 once the invoice and its line items are committed. Returns 0 when State is not New
    ''' or when the invoice insert reports 0 or less. On those paths nothing is committed, and
    ''' disposing the connection at End Using discards the open transaction.
    ''' </summary>
    Public Function gf_Save() As Integer
        Try
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If

                ' Both DAL calls receive this connection and transaction, so the invoice row and
                ' its line items succeed or fail as a unit.
                Dim tx As SqlTransaction = connection.BeginTransaction()

                If Me.State = BoState.New Then
                    ' A positive result from the invoice insert is the only signal of success that
                    ' lets the line items be written.
                    If InvoiceDAL.gf_CreateNewInvoice(Me, connection, tx) > 0 Then

                        For Each line In Me.InvoiceLineItems

                            ' The return value of each line insert is not checked. An exception
                            ' from any of them leaves the loop before Commit, and the invoice row
                            ' inserted above is then discarded with the transaction.
                            InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(line, connection, tx)

                        Next

                        If Not tx Is Nothing Then
                            tx.Commit()

                            Return 1
                        End If
                    Else
                        Return 0
                    End If
                Else
                    Return 0
                End If
            End Using
            Return 1
        Catch sqlEx As SqlException
            ' Both handlers pass exceptions on to the caller, so a failed insert surfaces there
            ' after the connection has already been disposed.
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing if any step throws, because the empty Catch falls through to the end of the
    ''' function. Properties with no matching column, and columns holding DBNull, keep their
    ''' defaults.
    ''' </summary>
    Public Shared Function convertToInvoice(ByVal _row As DataRow) As Invoice
        Try
            Dim invoice As New Invoice
            Dim objectType As Type = invoice.GetType()
            Dim props() As System.Reflection.PropertyInfo = objectType.GetProperties()

            ' The loop walks the row's columns, not the class's properties. Columns with no
            ' matching property are ignored, for example a column named customer_note when no such
            ' property exists.
            For Each column As DataColumn In _row.Table.Columns
                If _row(column) IsNot DBNull.Value Then
                    Dim columnName As String = column.ColumnName
                    ' The column name must match the property name as GetProperty's default lookup
                    ' requires, so clc_balance_due maps but a differently spelled column does not.
                    Dim prop As System.Reflection.PropertyInfo = objectType.GetProperty(columnName)

                    If Not prop Is Nothing Then
                        ' A value that cannot be converted to the property's type, such as a
                        ' non-numeric String into a Double property, throws and ends the whole conversion.
                        Dim targetType As Type = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
                        Dim value As Object = _row(column)
                        ' Convert.ChangeType cannot target an enum type, so enum properties
                        ' receive the raw column value. For others, a Decimal 125.50 read for
                        ' clc_balance_due goes through Double, the underlying type of Nullable(Of
                        ' Double), and is stored as 125.5.
                        If TypeOf value Is IConvertible AndAlso Not targetType.IsEnum Then
                            value = Convert.ChangeType(value, targetType)
                        End If
                        prop.SetValue(invoice, value, Nothing)
                    End If
                End If
            Next

            ' The finished invoice carries no line items and keeps State as New, whatever the row
            ' contained apart from a State column.
            Return invoice
        Catch ex As Exception
        End Try
    End Function

End Class

' Saves a new invoice and its line items to SQL Server, and holds the many billing, tax, fee,
' retainer and balance figures an invoice carries. gf_Save opens one connection and starts one
' transaction. It inserts the invoice header through InvoiceDAL, then inserts each entry of
' InvoiceLineItems through InvoiceLineItemDAL on that same connection and transaction. It commits
' only after every insert has run. The State property decides whether any writing happens: only an
' invoice still marked New is written, and any other state returns 0.
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class Invoice

#Region " Properties"

    ''' <summary>
    ''' Nullable(Of ...) lets a field hold Nothing, so a missing value stays distinct from a real
    ''' zero, flag or date.
    ''' </summary>
    Public Property clc_total_adjustment As Nullable(Of Double)
    Public Property clc_total_tax As Nullable(Of Double)
    Public Property flag_draft As Nullable(Of Integer)

    Public Property clc_balance_due As Nullable(Of Double)
    Public Property cutoff_date As Nullable(Of DateTime)
    Public Property clc_last_invoice_date As Nullable(Of DateTime)
    Public Property clc_last_invoice_amount As Nullable(Of Double)
    Public Property clc_due_date As Nullable(Of DateTime)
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
    ''' Starts as an empty list, so gf_Save's loop simply runs zero times when no items were added;
    ''' setting it to Nothing would make that For Each throw.
    ''' </summary>
    Public Property InvoiceLineItems As New List(Of InvoiceLineItem)
    Public Property flag_detaileddraft As Nullable(Of Integer)
    Public Property flag_show_additional As Nullable(Of Integer)
    Public Property flag_show_basic As Nullable(Of Integer)

    ''' <summary>
    ''' Defaults to New, the only state gf_Save writes; any other value makes gf_Save return 0
    ''' without touching the database.
    ''' </summary>
    Public Property State As BoState = BoState.New

    Public Property cutOffStart As String        '3/8/11
    Public Property cutOffEnd As String          '3/8/11
    Public Property cap As Short                 '3/11/11
    Public Property capAmount As Double          '5/24/11
    Public Property principal As String
    Public Property numberPrevious As String
    Public Property compoundInterest As String
    Public Property interestRate As String
    Public Property interestTerms As String

    '-- Fixed Fee -------------------------------------------------------------------
    Public Property fixedFeeSQLQuery As String                     '1/1/24
    ''' <summary>
    ''' The fixed-fee totals and percentages are held as String, so callers must parse them before
    ''' doing arithmetic with them.
    ''' </summary>
    Public Property fixedFeeTotal As String     '1/18/12
    Public Property fixedFeeTotalBudgetPer As String              ' 6/18/14
    Public Property fixedFeeTotalBudget As String                  ' 6/18/14
    Public Property fixedFeeTotalPreviousPer As String           ' 6/19/14
    Public Property fixedFeeTotalPrevious As String             ' 6/19/14
    Public Property fixedFeeTotalBillPer As String                ' 6/19/14
    Public Property fixedFeeTotalBill As String                    ' 6/18/14
    Public Property fixedFeeTotalRemain As String               ' 6/18/14
    Public Property fixedFeeTax1 As String
    Public Property fixedFeeTax2 As String
    Public Property fixedFeeTotal_withTax As String
    Public Property ds_fixedFees As DataSet    '1/18/12

    '-- Time & Basic Svc -------------------------------------------------------------------
    Public Property timeShow As Boolean
    Public Property ds_HourlyBasicSvc As DataSet
    Public Property hourlyBasicSvcSQLQuery As String    '7/12/13
    Public Property timeTax1 As Double
    Public Property timeTax2 As Double
    Public Property timeTaxTotal As Double
    Public Property showTimeAdj As String
    Public Property timeTotal As Double = 0
    Public Property hourlyBasicSvcTotal As Double

    Public Property taxTotal As Double
    Public Property expenseTotal As Double

    'retainer from
    Public Property retainerFromForInvoice As Double
    Public Property showRetainer As String           '4/11/13
    Public Property retainerFrom As Double           '3/31/13
    'credits
    Public Property creditsForInvoice As Double
    Public Property credits As Double                '3/31/13

    'Expense
    Public Property expenseTax1 As Double
    Public Property expenseTax2 As Double

    'Time
    Public Property hourlyBasicSvcTax1 As Double
    Public Property hourlyBasicSvcTax2 As Double
    Public Property hourlyBasicSvcTotal_withTax As Double
    Public Property hourlyBasicSvcTaxTotal As Double

    Public Property tax1 As Double
    Public Property tax2 As Double

    Public Property additionalTotal As Double

    Public Property timeTotal_withTax As Double
    Public Property timeAdjustment As Double

    'Adjustment
    Public Property adjustmentApplyTo As Integer
    Public Property adjustmentMethod As Integer
    Public Property adjustmentValue As Double
    Public Property adjustmentBy As String

    'Expense
    Public Property expenseShow As Boolean
    Public Property expenseSQLQuery As String
    Public Property expenseAdjustment As Double
    Public Property expenseMarkup As Double
    Public Property expenseTaxTotal As Double
    Public Property expenseTotal_withTax As Double
    Public Property expense_markup_by As Short      '5/1/12
    'Unpaid Invoices - includes payment and credits
    Public Property dtUnpaidInvs As DataTable
    ''' <summary>
    ''' Payments are a single Double here, apart from the per-invoice rows in dtUnpaidInvs.
    ''' </summary>
    Public Property payments As Double
    'Retainer
    Public Property retainerTo As Double
    Public Property retainerRefund As Double
    Public Property retainerBalance As Double
    'Credits
    Public Property refunds As Double
    'Taxes
    Public Property tax1Total As Double           '5/13/11
    Public Property tax2Total As Double            '5/13/11
    Public Property taxLabel1 As String        '3/10/11
    Public Property taxLabel2 As String        '3/10/11
    'Adjustments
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

    Public Property dpesMult As Double                '10/26/23
    Public Property dpesType As String                '10/26/23

    Public Property TermDays As String                '2/22/24
    Public Property alt_invoice_number As String                '11/22/24

#End Region

#Region "Database Operations"
    ''' <summary>
    ''' Returns 1 when the header and all line items were committed, 0 when nothing was saved, and
    ''' rethrows any exception instead of returning.
    ''' </summary>
    Public Function gf_Save() As Integer
        Dim New_invoice_key As Integer
        Try
            ' The header insert and every line-item insert share this one connection and
            ' transaction, so they are kept or discarded together.
            Using connection As New SqlConnection(New SQLNative().ConnectionString)
                ' A newly constructed SqlConnection starts closed, so this check always leads to
                ' Open before BeginTransaction.
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Dim transaction As SqlTransaction = connection.BeginTransaction

                If Me.State = BoState.New Then
                    ' A key greater than zero counts as success. Zero or a negative key returns 0
                    ' before any line item is written, and leaves the transaction uncommitted.
                    ' When the Using block then closes the connection, that pending transaction is
                    ' rolled back.
                    New_invoice_key = InvoiceDAL.gf_CreateNewInvoice(Me, connection, transaction)
                    If New_invoice_key > 0 Then
                        'Create all invoice line items
                        For Each item As InvoiceLineItem In Me.InvoiceLineItems
                            InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(item, connection, transaction)
                        Next
                        If Not transaction Is Nothing Then
                            ' Commit runs only after every line item has been inserted, making the
                            ' whole invoice visible at once.
                            transaction.Commit()
                            Return 1
                        End If
                    Else
                        Return 0
                    End If
                Else
                    ' An invoice whose State is not New is not updated by this method; the caller
                    ' just gets 0.
                    Return 0

                End If
            End Using

            Return 1

        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class

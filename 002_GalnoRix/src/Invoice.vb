Imports System.Web
Imports BQTimeLock2016Netx64
Partial Public Class Invoice
#Region "Class - Invoice Fields"
    ''' <summary>
    ''' Only the invoice key is non-nullable, and every other field here can be Nothing, so each
    ''' needs a HasValue check or a default before it is used in a total.
    ''' </summary>
    Public Property invoice_id As Guid
    Public Property project_id As Guid?
    Public Property contact_id As Guid?
    Public Property ol_client_id As Integer?
    Public Property create_date As DateTime?
    Public Property modify_date As DateTime?
    Public Property account_balance As Double?
    Public Property flag_accounting_export As Integer?
    Public Property adjust_credit_payments As Double?
    Public Property adjust_payments_received As Double?
    Public Property adjust_refund_amount As Double?
    Public Property adjust_total_charges As Double?
    Public Property cap_amount As Double?
    Public Property credit_payment As Double?
    Public Property expense_amount As Double?
    Public Property expense_markup_amount As Double?
    Public Property expense_tax_percent As Double?
    ''' <summary>
    ''' Flags are nullable Integers rather than Booleans, so Nothing, zero and non-zero are three
    ''' separate states.
    ''' </summary>
    Public Property flag_finalized As Integer?
    Public Property flag_fully_paid As Integer?
    Public Property interest As Double?
    Public Property invoice_amount As Double?
    Public Property invoice_date As DateTime?
    Public Property invoice_filename As String
    Public Property invoice_number As String
    Public Property invoice_system_message As String
    Public Property no_cap_amount As Double?
    Public Property retainer_payment_from As Double?
    Public Property payment_received As Double?
    Public Property payment_terms As Guid?
    Public Property retainer_payment_to As Double?
    Public Property previous_balance As Double?
    Public Property refund_amount As Double?
    Public Property remit_date As DateTime?
    Public Property retainer_balance As Double?
    Public Property retainer_refund As Double?
    Public Property tax_amount1 As Double?
    Public Property tax_amount2 As Double?
    Public Property terms As Guid?
    Public Property user_id As Guid?
    Public Property adjust_previous_balance As Double?
    Public Property invoice_paid As Double?
    Public Property invoice_remaining As Double?
    Public Property principle_id As Guid?
    Public Property project_number As String
    Public Property time_amount As Double?
    Public Property service_tax_percent As Double?
    Public Property created_by_id As Guid?
    Public Property modified_by_id As Guid?
    Public Property clc_contact_name As String
    Public Property clc_leader_name As String
    Public Property clc_principle_name As String
    Public Property clc_project_number As String
    Public Property clc_project_name As String
    Public Property invoice_method As String
    Public Property clc_project_name_full As String
    Public Property clc_total_adjustment As Double?
#End Region
#Region "Class - Other Fields Needed"
    ''' <summary>
    ''' Shared fields have one copy for every Invoice in the process, not one per invoice, so values
    ''' set while building one invoice stay visible to the next.
    ''' </summary>
    Private Shared dtBillDefaults As DataTable
    Private Shared strSQL As String
    Private Shared iTotal As Double
    ' Cut Off Start Date for activities and expenses ---------------
    ' Cut Off End Date for activities and expenses ---------------
    '-- was in billing questions
    ' Code for Billing Questions ---------------------------------------------------------------
    '** Invoice Line Items ------------------------------------------------------------------------------
    'Fees -- Was in Method 2 LineItemTimeBasicSvc

    '-- Calculate Total Invoice Amount

    '-- This information moved to be more global 
    ' Code for Billing Questions ---------------------------------------------------------------
    ' Set in LineItemCredit and also used in underpayment
    'Credits
    'Set in the Line Item Credit Section
    '** End Code for Billing Questions ---------------------------------------------------------------

    '-- Invoice clsLineItemTimeBasicSvc

    '** Calculating the Invoice Total Amount and Invoice Basic Filename -------------------------------------

    '-- Invoice clsLineItemExpenses should just carry information for Expense Line Items

    '-- LineItemCredit used in Billing Questions --------------------------------------------------------
    ' Receivables -----------------------------------------------------------------------------------------

    ' Invoice Totals -----------------------------------------------------------------------------------------


    ' ----------------------------------------------------------------------------
    'Billing Questions
    'From Invoice
#End Region
End Class

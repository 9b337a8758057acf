' Holds one invoice as a set of auto-implemented properties: a required Guid key plus nullable
' amounts, dates, integer flags and Guid references. Being nullable, each of these can hold
' Nothing for a value that is absent, which stays distinct from zero or an empty date. The class
' also declares Shared fields, which belong to the type rather than to any one invoice.
Imports System.Data.SqlClient
Imports ArchiOffice.LanguageResourcesRetriever


Partial Public Class Invoice
    ''' <summary>
    ''' Shared, so one DataTable reference is held for the whole type and is seen by every Invoice
    ''' instance.
    ''' </summary>
    Private Shared dtBillDefaults As DataTable
    Private Shared strSQL As String
    ''' <summary>
    ''' Declared Double, so it can hold fractional values. Being Shared, it has a single value for
    ''' the type, not one per invoice.
    ''' </summary>
    Private Shared iTotal As Double

    ''' <summary>
    ''' The only property not declared nullable, so it always holds a Guid.
    ''' </summary>
    Public Property invoice_id As Guid

    Public Property project_id As Guid?
    Public Property contact_id As Guid?
    Public Property ol_client_id As Integer?
    Public Property create_date As Date?
    Public Property modify_date As Date?
    Public Property account_balance As Double?
    ''' <summary>
    ''' Flags are Integer? rather than Boolean, so Nothing can mark an unset flag apart from 0.
    ''' </summary>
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
    Public Property flag_finalized As Integer?
    Public Property flag_fully_paid As Integer?
    Public Property interest As Double?
    Public Property invoice_amount As Double?
    Public Property invoice_date As Date?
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
    Public Property remit_date As Date?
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

    ''' <summary>
    ''' The clc_ text properties are plain strings stored beside the Guid references above; nothing
    ''' here derives them from those ids.
    ''' </summary>
    Public Property clc_contact_name As String
    Public Property clc_leader_name As String
    Public Property clc_principle_name As String
    Public Property clc_project_number As String
    Public Property clc_project_name As String

    Public Property invoice_method As String
    Public Property clc_project_name_full As String

    'invoice totals

    'invoice others

    'alt_invoice_number

End Class

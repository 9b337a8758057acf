' Holds one set of invoice default settings as plain properties, each backed by a private field,
' with getters and setters that do no validation and have no side effects. The identifier and
' client fields use non-nullable types, so they start at Guid.Empty and 0. The text settings start
' as Nothing. Every other numeric or flag setting uses Nullable, so an unset value stays distinct
' from zero until a caller assigns one.
Imports System.Data.SqlClient

Public Class InvoiceDefault

    ''' <summary>
    ''' Non-nullable Guid, so a new instance holds Guid.Empty here until a caller assigns the
    ''' identifier.
    ''' </summary>
    Private _Invoice_defaults_id As Guid
    Public Property Invoice_defaults_id() As Guid
        Get
            Return _Invoice_defaults_id
        End Get
        Set(ByVal Value As Guid)
            _Invoice_defaults_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain Integer that starts at 0; unlike most settings below it has no unset state.
    ''' </summary>
    Private _Ol_client_id As Integer
    Public Property Ol_client_id() As Integer
        Get
            Return _Ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _Ol_client_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing; the setter stores any string as given, with no format check or trimming.
    ''' </summary>
    Private _Invoice_number As String
    Public Property Invoice_number() As String
        Get
            Return _Invoice_number
        End Get
        Set(ByVal Value As String)
            _Invoice_number = Value
        End Set
    End Property

    ''' <summary>
    ''' Nullable: HasValue stays False until assigned, and reading Value while unset throws
    ''' InvalidOperationException, so readers should check HasValue or use GetValueOrDefault.
    ''' </summary>
    Private _Payment_terms_days As Nullable(Of Integer)
    Public Property Payment_terms_days() As Nullable(Of Integer)
        Get
            Return _Payment_terms_days
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Payment_terms_days = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as an Integer rather than a Boolean, so any integer is stored as given and nothing
    ''' here limits it to 0 or 1. The other Nullable(Of Integer) flag properties below behave the
    ''' same way.
    ''' </summary>
    Private _Slips_require_approval As Nullable(Of Integer)
    Public Property Slips_require_approval() As Nullable(Of Integer)
        Get
            Return _Slips_require_approval
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Slips_require_approval = Value
        End Set
    End Property

    Private _Timer_round_to_minutes As Nullable(Of Integer)
    Public Property Timer_round_to_minutes() As Nullable(Of Integer)
        Get
            Return _Timer_round_to_minutes
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Timer_round_to_minutes = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of Expense_markup below: neither setter reads or changes the other, so keeping
    ''' the pair consistent is up to callers.
    ''' </summary>
    Private _Expense_markup_use_percent As Nullable(Of Integer)
    Public Property Expense_markup_use_percent() As Nullable(Of Integer)
        Get
            Return _Expense_markup_use_percent
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Expense_markup_use_percent = Value
        End Set
    End Property

    Private _Expense_markup As Nullable(Of Double)
    Public Property Expense_markup() As Nullable(Of Double)
        Get
            Return _Expense_markup
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _Expense_markup = Value
        End Set
    End Property

    ''' <summary>
    ''' No range check: any integer, or no value, is accepted.
    ''' </summary>
    Private _Start_of_week_day_number As Nullable(Of Integer)
    Public Property Start_of_week_day_number() As Nullable(Of Integer)
        Get
            Return _Start_of_week_day_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Start_of_week_day_number = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text that the class never parses into a span or period.
    ''' </summary>
    Private _Billing_period_timespan As String
    Public Property Billing_period_timespan() As String
        Get
            Return _Billing_period_timespan
        End Get
        Set(ByVal Value As String)
            _Billing_period_timespan = Value
        End Set
    End Property

    Private _Invoice_output_method As String
    Public Property Invoice_output_method() As String
        Get
            Return _Invoice_output_method
        End Get
        Set(ByVal Value As String)
            _Invoice_output_method = Value
        End Set
    End Property

    ''' <summary>
    ''' The PC and Mac paths are stored side by side and the class chooses neither; callers decide
    ''' which one applies.
    ''' </summary>
    Private _Invoices_path_pc As String
    Public Property Invoices_path_pc() As String
        Get
            Return _Invoices_path_pc
        End Get
        Set(ByVal Value As String)
            _Invoices_path_pc = Value
        End Set
    End Property

    Private _Invoices_path_mac As String
    Public Property Invoices_path_mac() As String
        Get
            Return _Invoices_path_mac
        End Get
        Set(ByVal Value As String)
            _Invoices_path_mac = Value
        End Set
    End Property

    Private _Flag_show_header_footer As Nullable(Of Integer)
    Public Property Flag_show_header_footer() As Nullable(Of Integer)
        Get
            Return _Flag_show_header_footer
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Flag_show_header_footer = Value
        End Set
    End Property


    ''' <summary>
    ''' Typed as Nullable(Of Integer) like the flags, not Double like the markup and target values,
    ''' so it cannot hold a fractional value.
    ''' </summary>
    Private _Invoice_balance_due As Nullable(Of Integer)
    Public Property Invoice_balance_due() As Nullable(Of Integer)
        Get
            Return _Invoice_balance_due
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Invoice_balance_due = Value
        End Set
    End Property

    ''' <summary>
    ''' The time and expense variants are separate values; setting one leaves the other unset.
    ''' </summary>
    Private _Flag_inv_incmplt_slips_time As Nullable(Of Integer)
    Public Property Flag_inv_incmplt_slips_time() As Nullable(Of Integer)
        Get
            Return _Flag_inv_incmplt_slips_time
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Flag_inv_incmplt_slips_time = Value
        End Set
    End Property

    Private _Flag_inv_incmplt_slips_expense As Nullable(Of Integer)
    Public Property Flag_inv_incmplt_slips_expense() As Nullable(Of Integer)
        Get
            Return _Flag_inv_incmplt_slips_expense
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Flag_inv_incmplt_slips_expense = Value
        End Set
    End Property

    Private _Interest_terms_days As Nullable(Of Integer)
    Public Property Interest_terms_days() As Nullable(Of Integer)
        Get
            Return _Interest_terms_days
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Interest_terms_days = Value
        End Set
    End Property

    ''' <summary>
    ''' Nullable Double stored exactly as assigned, with no scaling between a fraction and a
    ''' percent.
    ''' </summary>
    Private _Billing_eff_target_prcnt As Nullable(Of Double)
    Public Property Billing_eff_target_prcnt() As Nullable(Of Double)
        Get
            Return _Billing_eff_target_prcnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _Billing_eff_target_prcnt = Value
        End Set
    End Property

    Private _Invoice_report As Nullable(Of Integer)
    Public Property Invoice_report() As Nullable(Of Integer)
        Get
            Return _Invoice_report
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Invoice_report = Value
        End Set
    End Property

    ''' <summary>
    ''' Nullable Guid: unlike the identifier at the top, this one may be left without a value.
    ''' </summary>
    Private _Pref_invoice_output As Nullable(Of Guid)
    Public Property Pref_invoice_output() As Nullable(Of Guid)
        Get
            Return _Pref_invoice_output
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            _Pref_invoice_output = Value
        End Set
    End Property

    Private _flag_show_detailed_draft As Nullable(Of Integer)
    Public Property flag_show_detailed_draft() As Nullable(Of Integer)
        Get
            Return _flag_show_detailed_draft
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _flag_show_detailed_draft = Value
        End Set
    End Property

End Class

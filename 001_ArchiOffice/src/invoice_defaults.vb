Imports System.Web
Imports System.Math
Imports System.Data.SqlClient

Public Class invoice_defaults

    ''' <summary>
    ''' Every Insert and Update builds these again. The builder derives the adapter's write command
    ''' from the SELECT that filled the DataSet.
    ''' </summary>
    Private _ds_invoice_defaults As DataSet
    Private _da_invoice_defaults As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ' Properties
    Private _expense_markup As Nullable(Of Double)
    ''' <summary>
    ''' Numeric fields are Nullable so an unset value can be told apart from 0. HasValue decides
    ''' whether Insert and Update touch the column.
    ''' </summary>
    Private _billing_eff_target_prcnt As Nullable(Of Double)
    ''' <summary>
    ''' _invoice_defaults_id, _payment_terms_days and _invoice_report are plain Guid fields with no
    ''' HasValue. They count as unset while equal to Nothing, the Guid default.
    ''' </summary>
    Private _invoice_defaults_id As Guid
    Private _ol_client_id As Nullable(Of Integer)
    Private _payment_terms_days As Guid
    Private _slips_require_approval As Nullable(Of Integer)
    Private _timer_round_to_minutes As Nullable(Of Integer)
    Private _expense_markup_use_percent As Nullable(Of Integer)
    Private _start_of_week_day_number As Nullable(Of Integer)
    Private _flag_show_header_footer As Nullable(Of Integer)
    Private _invoice_balance_due As Nullable(Of Integer)
    Private _flag_inv_incmplt_slips_time As Nullable(Of Integer)
    Private _flag_inv_incmplt_slips_expense As Nullable(Of Integer)
    Private _interest_terms_days As Nullable(Of Integer)
    Private _invoice_report As Guid
    Private _pref_invoice_output As Nullable(Of Integer)
    ''' <summary>
    ''' String fields count as unset only while they are Nothing.
    ''' </summary>
    Private _invoice_number As String
    Private _billing_period_timespan As String
    Private _invoice_output_method As String
    Private _invoices_path_pc As String
    Private _invoices_path_mac As String
    Private _flag_show_detailed_draft As Nullable(Of Integer)

    Sub New()

        ' Leaves every field unset, so a new object changes no columns until properties are
        ' assigned.
        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' Reading this or any other Nullable-backed property before assigning it throws
    ''' InvalidOperationException from .Value.
    ''' </summary>
    Public Property expense_markup() As Double
        Get
            Return _expense_markup.Value
        End Get
        Set(ByVal Value As Double)
            _expense_markup = Value
        End Set
    End Property

    Public Property billing_eff_target_prcnt() As Double
        Get
            Return _billing_eff_target_prcnt.Value
        End Get
        Set(ByVal Value As Double)
            _billing_eff_target_prcnt = Value
        End Set
    End Property

    Public Property invoice_defaults_id() As Guid
        Get
            Return _invoice_defaults_id
        End Get
        Set(ByVal Value As Guid)
            _invoice_defaults_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.Value
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Guid and stored as such. Assigning the default Guid is the same, for Insert and
    ''' Update, as never assigning it.
    ''' </summary>
    Public Property payment_terms_days() As Guid
        Get
            Return _payment_terms_days
        End Get
        Set(ByVal Value As Guid)
            _payment_terms_days = Value
        End Set
    End Property

    Public Property slips_require_approval() As Integer
        Get
            Return _slips_require_approval.Value
        End Get
        Set(ByVal Value As Integer)
            _slips_require_approval = Value
        End Set
    End Property

    Public Property timer_round_to_minutes() As Integer
        Get
            Return _timer_round_to_minutes.Value
        End Get
        Set(ByVal Value As Integer)
            _timer_round_to_minutes = Value
        End Set
    End Property

    Public Property expense_markup_use_percent() As Integer
        Get
            Return _expense_markup_use_percent.Value
        End Get
        Set(ByVal Value As Integer)
            _expense_markup_use_percent = Value
        End Set
    End Property

    Public Property start_of_week_day_number() As Integer
        Get
            Return _start_of_week_day_number.Value
        End Get
        Set(ByVal Value As Integer)
            _start_of_week_day_number = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag and number properties keep whatever Integer is assigned; the class applies no range
    ''' check before the value reaches the row.
    ''' </summary>
    Public Property flag_show_header_footer() As Integer
        Get
            Return _flag_show_header_footer.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_show_header_footer = Value
        End Set
    End Property

    Public Property invoice_balance_due() As Integer
        Get
            Return _invoice_balance_due.Value
        End Get
        Set(ByVal Value As Integer)
            _invoice_balance_due = Value
        End Set
    End Property

    Public Property flag_inv_incmplt_slips_time() As Integer
        Get
            Return _flag_inv_incmplt_slips_time.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_inv_incmplt_slips_time = Value
        End Set
    End Property

    Public Property flag_inv_incmplt_slips_expense() As Integer
        Get
            Return _flag_inv_incmplt_slips_expense.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_inv_incmplt_slips_expense = Value
        End Set
    End Property

    Public Property interest_terms_days() As Integer
        Get
            Return _interest_terms_days.Value
        End Get
        Set(ByVal Value As Integer)
            _interest_terms_days = Value
        End Set
    End Property

    Public Property invoice_report() As Guid
        Get
            Return _invoice_report
        End Get
        Set(ByVal Value As Guid)
            _invoice_report = Value
        End Set
    End Property

    Public Property pref_invoice_output() As Integer
        Get
            Return _pref_invoice_output.Value
        End Get
        Set(ByVal Value As Integer)
            _pref_invoice_output = Value
        End Set
    End Property

    Public Property invoice_number() As String
        Get
            Return _invoice_number
        End Get
        Set(ByVal Value As String)
            _invoice_number = Value
        End Set
    End Property

    ''' <summary>
    ''' Strings are stored as given, with no trimming or other change before they are written to the
    ''' row.
    ''' </summary>
    Public Property billing_period_timespan() As String
        Get
            Return _billing_period_timespan
        End Get
        Set(ByVal Value As String)
            _billing_period_timespan = Value
        End Set
    End Property

    Public Property invoice_output_method() As String
        Get
            Return _invoice_output_method
        End Get
        Set(ByVal Value As String)
            _invoice_output_method = Value
        End Set
    End Property

    Public Property invoices_path_pc() As String
        Get
            Return _invoices_path_pc
        End Get
        Set(ByVal Value As String)
            _invoices_path_pc = Value
        End Set
    End Property

    Public Property invoices_path_mac() As String
        Get
            Return _invoices_path_mac
        End Get
        Set(ByVal Value As String)
            _invoices_path_mac = Value
        End Set
    End Property

    Public Property flag_show_detailed_draft() As Integer
        Get
            Return _flag_show_detailed_draft.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_show_detailed_draft = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns every field to its unset state; only the constructor calls it.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _expense_markup = Nothing
        _billing_eff_target_prcnt = Nothing
        _invoice_defaults_id = Nothing
        _ol_client_id = Nothing
        _payment_terms_days = Nothing
        _slips_require_approval = Nothing
        _timer_round_to_minutes = Nothing
        _expense_markup_use_percent = Nothing
        _start_of_week_day_number = Nothing
        _flag_show_header_footer = Nothing
        _invoice_balance_due = Nothing
        _flag_inv_incmplt_slips_time = Nothing
        _flag_inv_incmplt_slips_expense = Nothing
        _interest_terms_days = Nothing
        _invoice_report = Nothing
        _pref_invoice_output = Nothing
        _invoice_number = Nothing
        _billing_period_timespan = Nothing
        _invoice_output_method = Nothing
        _invoices_path_pc = Nothing
        _invoices_path_mac = Nothing
        _flag_show_detailed_draft = Nothing
    End Sub

    ''' <summary>
    ''' Creates one invoice_defaults row from the fields that hold a value and returns True after
    ''' the adapter writes it. A database error propagates as an exception instead of a False
    ''' result.
    ''' </summary>
    Public Function Insert() As Boolean
        ' WHERE 1=2 matches nothing, so Fill returns only the columns. NewRow relies on that
        ' layout, and the builder derives the INSERT from it. A SqlConnection has to be in the
        ' session under "cnGlobal" before this runs.
        _da_invoice_defaults = New SqlDataAdapter("SELECT * FROM invoice_defaults WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_invoice_defaults = New DataSet()
        _da_invoice_defaults.Fill(_ds_invoice_defaults)
        _cmdBuilder = New SqlCommandBuilder(_da_invoice_defaults)

        ' Any column skipped below stays DBNull in the inserted row.
        Dim drOrigNew As DataRow = _ds_invoice_defaults.Tables(0).NewRow()
        drOrigNew.BeginEdit()

        If _expense_markup.HasValue Then
            drOrigNew.Item("expense_markup") = _expense_markup
        End If
        If _billing_eff_target_prcnt.HasValue Then
            drOrigNew.Item("billing_eff_target_prcnt") = _billing_eff_target_prcnt
        End If
        ' A Guid has no HasValue, so the comparison with Nothing marks the default Guid as not
        ' set.
        If _invoice_defaults_id <> Nothing Then
            drOrigNew.Item("invoice_defaults_id") = _invoice_defaults_id
        End If
        If _ol_client_id.HasValue Then
            drOrigNew.Item("ol_client_id") = _ol_client_id
        End If
        If _payment_terms_days <> Nothing Then
            drOrigNew.Item("payment_terms_days") = _payment_terms_days
        End If
        If _slips_require_approval.HasValue Then
            drOrigNew.Item("slips_require_approval") = _slips_require_approval
        End If
        If _timer_round_to_minutes.HasValue Then
            drOrigNew.Item("timer_round_to_minutes") = _timer_round_to_minutes
        End If
        If _expense_markup_use_percent.HasValue Then
            drOrigNew.Item("expense_markup_use_percent") = _expense_markup_use_percent
        End If
        If _start_of_week_day_number.HasValue Then
            drOrigNew.Item("start_of_week_day_number") = _start_of_week_day_number
        End If
        If _flag_show_header_footer.HasValue Then
            drOrigNew.Item("flag_show_header_footer") = _flag_show_header_footer
        End If
        If _invoice_balance_due.HasValue Then
            drOrigNew.Item("invoice_balance_due") = _invoice_balance_due
        End If
        If _flag_inv_incmplt_slips_time.HasValue Then
            drOrigNew.Item("flag_inv_incmplt_slips_time") = _flag_inv_incmplt_slips_time
        End If
        If _flag_inv_incmplt_slips_expense.HasValue Then
            drOrigNew.Item("flag_inv_incmplt_slips_expense") = _flag_inv_incmplt_slips_expense
        End If
        If _interest_terms_days.HasValue Then
            drOrigNew.Item("interest_terms_days") = _interest_terms_days
        End If
        ' invoice_report, like the other Guid fields, is written only when it differs from the
        ' default Guid.
        If _invoice_report <> Nothing Then
            drOrigNew.Item("invoice_report") = _invoice_report
        End If
        If _pref_invoice_output.HasValue Then
            drOrigNew.Item("pref_invoice_output") = _pref_invoice_output
        End If
        If _invoice_number IsNot Nothing Then
            drOrigNew.Item("invoice_number") = _invoice_number
        End If
        If _billing_period_timespan IsNot Nothing Then
            drOrigNew.Item("billing_period_timespan") = _billing_period_timespan
        End If
        If _invoice_output_method IsNot Nothing Then
            drOrigNew.Item("invoice_output_method") = _invoice_output_method
        End If
        If _invoices_path_pc IsNot Nothing Then
            drOrigNew.Item("invoices_path_pc") = _invoices_path_pc
        End If
        If _invoices_path_mac IsNot Nothing Then
            drOrigNew.Item("invoices_path_mac") = _invoices_path_mac
        End If
        If _flag_show_detailed_draft.HasValue Then
            drOrigNew.Item("flag_show_detailed_draft") = _flag_show_detailed_draft
        End If

        drOrigNew.EndEdit()
        ' Adding the row to the table marks it Added, which is what makes the adapter's Update
        ' issue an INSERT for it.
        _ds_invoice_defaults.Tables(0).Rows.Add(drOrigNew)
        _da_invoice_defaults.Update(_ds_invoice_defaults)

        Return True
    End Function

    ''' <summary>
    ''' Loads the row whose invoice_defaults_id equals p_id, writes only the fields that hold a
    ''' value and saves it. Returns False when no row has that id and True after saving. A partial
    ''' update is done by setting only the properties to change.
    ''' </summary>
    Public Function Update(ByVal p_id As Guid) As Boolean
        ' For the builder to produce an UPDATE, the selected columns must contain the table's
        ' primary key or a unique column.
        _da_invoice_defaults = New SqlDataAdapter("SELECT * FROM invoice_defaults WHERE invoice_defaults_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_invoice_defaults = New DataSet()
        _da_invoice_defaults.Fill(_ds_invoice_defaults)
        _cmdBuilder = New SqlCommandBuilder(_da_invoice_defaults)

        ' With no match the table is empty, and returning here avoids indexing Rows(0).
        If _ds_invoice_defaults.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        ' If more than one row came back, only the first is changed.
        Dim r As DataRow = _ds_invoice_defaults.Tables(0).Rows(0)
        r.BeginEdit()

        If _expense_markup.HasValue Then
            r.Item("expense_markup") = _expense_markup
        End If
        If _billing_eff_target_prcnt.HasValue Then
            r.Item("billing_eff_target_prcnt") = _billing_eff_target_prcnt
        End If
        ' A set invoice_defaults_id is copied onto the loaded row, so the stored key becomes this
        ' value while p_id only chose which row to load.
        If _invoice_defaults_id <> Nothing Then
            r.Item("invoice_defaults_id") = _invoice_defaults_id
        End If
        If _ol_client_id.HasValue Then
            r.Item("ol_client_id") = _ol_client_id
        End If
        If _payment_terms_days <> Nothing Then
            r.Item("payment_terms_days") = _payment_terms_days
        End If
        If _slips_require_approval.HasValue Then
            r.Item("slips_require_approval") = _slips_require_approval
        End If
        If _timer_round_to_minutes.HasValue Then
            r.Item("timer_round_to_minutes") = _timer_round_to_minutes
        End If
        If _expense_markup_use_percent.HasValue Then
            r.Item("expense_markup_use_percent") = _expense_markup_use_percent
        End If
        If _start_of_week_day_number.HasValue Then
            r.Item("start_of_week_day_number") = _start_of_week_day_number
        End If
        If _flag_show_header_footer.HasValue Then
            r.Item("flag_show_header_footer") = _flag_show_header_footer
        End If
        If _invoice_balance_due.HasValue Then
            r.Item("invoice_balance_due") = _invoice_balance_due
        End If
        If _flag_inv_incmplt_slips_time.HasValue Then
            r.Item("flag_inv_incmplt_slips_time") = _flag_inv_incmplt_slips_time
        End If
        If _flag_inv_incmplt_slips_expense.HasValue Then
            r.Item("flag_inv_incmplt_slips_expense") = _flag_inv_incmplt_slips_expense
        End If
        If _interest_terms_days.HasValue Then
            r.Item("interest_terms_days") = _interest_terms_days
        End If
        If _invoice_report <> Nothing Then
            r.Item("invoice_report") = _invoice_report
        End If
        If _pref_invoice_output.HasValue Then
            r.Item("pref_invoice_output") = _pref_invoice_output
        End If
        If _invoice_number IsNot Nothing Then
            r.Item("invoice_number") = _invoice_number
        End If
        If _billing_period_timespan IsNot Nothing Then
            r.Item("billing_period_timespan") = _billing_period_timespan
        End If
        If _invoice_output_method IsNot Nothing Then
            r.Item("invoice_output_method") = _invoice_output_method
        End If
        If _invoices_path_pc IsNot Nothing Then
            r.Item("invoices_path_pc") = _invoices_path_pc
        End If
        If _invoices_path_mac IsNot Nothing Then
            r.Item("invoices_path_mac") = _invoices_path_mac
        End If
        If _flag_show_detailed_draft.HasValue Then
            r.Item("flag_show_detailed_draft") = _flag_show_detailed_draft
        End If

        r.EndEdit()
        ' One UPDATE is sent for the edited row; columns never assigned keep the values that were
        ' loaded.
        _da_invoice_defaults.Update(_ds_invoice_defaults)
        Return True
    End Function


    ''' <summary>
    ''' Deletes the invoice_defaults row keyed by p_id via SQLNative. ExecuteSql returning 0 gives
    ''' False, and any other result gives True.
    ''' </summary>
    Public Function Delete(ByVal p_id As Guid) As Boolean
        Dim lsSql As String
        lsSql = "DELETE FROM invoice_defaults WHERE invoice_defaults_id = '" & p_id.ToString & "';"

        Dim lNative As New SQLNative
        If 0 = lNative.ExecuteSql(lsSql, False) Then
            Return False
        Else
            Return True
        End If
    End Function


End Class

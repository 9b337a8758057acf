' Maps one row of the project_bill table onto a mutable object and moves it to and from SQL Server
' through ADO.NET. Callers set properties, then call Insert_project_bill to add a row or
' Update_project_bill with a key to rewrite an existing one. Both build a SqlDataAdapter on the
' connection stored in the ASP.NET session under "cnGlobal", let a SqlCommandBuilder derive the
' write command, and copy across only the properties that hold a value. Delete_project_bill
' removes a row by key through SQLNative, and the shared gf_GetProjectTaxDetail reads a project's
' rows on its own connection. The adapter, data set and builder fields are replaced on each insert
' or update call, so they only ever hold the state of the latest call.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
''' <summary>
''' Each property below is a plain get/set over its backing field with no validation, so any range
''' or format rule is left to the database or the caller. The Nullable fields use "no value" to mean
''' "leave this column alone", which is why the write methods test each one before copying it into
''' the DataRow.
''' </summary>
Public Class project_bill
    ''' <summary>
    ''' Row key. The write methods compare it to Nothing, which for a Guid means Guid.Empty, so an
    ''' empty Guid counts as unset and is never written.
    ''' </summary>
    Private _project_bill_id As Guid
    Private _project_id As Guid
    ''' <summary>
    ''' Flags and codes like this one are Int16 rather than Boolean, so whatever numbers the column
    ''' accepts pass through unchanged. Nothing means the column is not touched on insert or update,
    ''' while 0 is a real value and is written.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Int16)
    ''' <summary>
    ''' String fields like this are tested with "= Nothing" in both write methods. In Visual Basic
    ''' that test is true for an empty string as well as for Nothing, so "" can never be stored
    ''' through this field.
    ''' </summary>
    Private _charge_status As String
    Private _flag_compound_interest As Nullable(Of Int16)
    Private _interest_rate As Nullable(Of Double)
    ''' <summary>
    ''' On update, Nothing here does not leave the column alone: Update_project_bill writes
    ''' Guid.Empty into interest_terms instead. The same holds for _payment_terms.
    ''' </summary>
    Private _interest_terms As Nullable(Of Guid)
    Private _last_invoice_amount As Nullable(Of Double)
    Private _last_invoice_date As Nullable(Of Date)
    Private _last_invoice_no As String
    Private _payment_terms As Nullable(Of Guid)
    Private _previous_balance As Nullable(Of Double)
    Private _project_balance_adjustment As Nullable(Of Double)
    Private _invoice_method As String
    Private _flag_cap As Nullable(Of Int16)
    Private _hourly_cap_amount As Nullable(Of Double)
    Private _adjustment_type As Nullable(Of Int16)
    Private _adjustment_by As Nullable(Of Int16)
    Private _adjustment_amount As Nullable(Of Double)
    Private _adjustment_apply_to As Nullable(Of Int16)
    Private _adjustment_description As String
    Private _expense_markup_by As Nullable(Of Int16)
    Private _expense_markup_amount As Nullable(Of Double)
    Private _show_optional_report As Nullable(Of Int16)
    Private _flag_include_statement As Nullable(Of Int16)
    Private _flag_show_retainer As Nullable(Of Int16)
    ''' <summary>
    ''' A plain Guid, not Nullable, so "no report" can only be expressed as Guid.Empty, and both
    ''' write methods skip the column in that case.
    ''' </summary>
    Private _invoice_report As Guid
    ''' <summary>
    ''' Insert skips this when it is Nothing or "", but update tests only for Nothing, so assigning
    ''' "" clears the stored message on update. _invoice_title and _adjustment_description follow
    ''' the same split.
    ''' </summary>
    Private _invoice_message As String
    Private _invoice_title As String
    Private _flag_invoice_msg_top As Nullable(Of Int16)
    Private _tax_rate1 As Nullable(Of Double)
    Private _tax_rate2 As Nullable(Of Double)
    Private _unit_cost_size As Nullable(Of Double)
    Private _unit_cost_rate As Nullable(Of Double)
    Private _unit_cost_units As String
    Private _tax_method As String
    Private _tax_rate_time As Nullable(Of Double)
    Private _tax_rate_exp As Nullable(Of Double)
    Private _flag_invoice_time As Nullable(Of Int16)
    Private _flag_invoice_time_showrate As Nullable(Of Int16)
    Private _flag_invoice_exp As Nullable(Of Int16)
    Private _flag_invoice_time_showhrs As Nullable(Of Int16)
    Private _invoice_time_method As Nullable(Of Int16)
    Private _invoice_exp_method As Nullable(Of Int16)
    Private _invoice_summarize_by As Nullable(Of Int16)
    Private _flag_invoice_exp_qtyrate As Nullable(Of Int16)
    Private _flag_show_fee_calc As Nullable(Of Int16)
    Private _invoice_balance_due As Nullable(Of Int16)
    Private _dsedpe_rate As Nullable(Of Double)
    Private _dsedpe_type As String
    Private _poc_value As Nullable(Of Double)
    Private _poc_percent As Nullable(Of Double)
    Private _poc_fees_clc As Nullable(Of Double)
    Private _invoice_output As Nullable(Of Int16)
    Private _Flag_Show_Task As Nullable(Of Int16)
    Private _Flag_Show_Detailed_Draft As Nullable(Of Int16)
    Private _flag_use_project_specific_inv_num As Nullable(Of Int16)
    'copied from gql
    Private _invoice_number As String
    ''' <summary>
    ''' Tested with IsNot Nothing in both write methods, so an empty string is stored on insert as
    ''' well as on update.
    ''' </summary>
    Private _billing_note As String
    Private _flag_show_basic As Nullable(Of Int16) 'flag for cost reimbursed client reports - Project Income Statement Basic
    Private _flag_show_additional As Nullable(Of Int16) 'flag for cost reimbursed client reports - Project Income Statement Basic

    'End copy
    Private _ds_project_bill As DataSet
    ''' <summary>
    ''' Its SELECT both loads the data and gives the command builder the table and column names it
    ''' needs to write back.
    ''' </summary>
    Private _da_project_bill As SqlDataAdapter
    ''' <summary>
    ''' Created from _da_project_bill. It supplies the INSERT or UPDATE command when that adapter's
    ''' Update runs, deriving the SQL from the adapter's SELECT.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' A non-empty value is written as the key on insert. Update_project_bill also copies it into
    ''' the fetched row, even when it differs from the p_id used to find that row.
    ''' </summary>
    Public Property project_bill_id() As Guid
        Get
            Return _project_bill_id
        End Get
        Set(ByVal Value As Guid)
            _project_bill_id = Value
        End Set
    End Property
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property
    Public Property ol_client_id() As Nullable(Of Int16)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _ol_client_id = Value
        End Set
    End Property
    Public Property charge_status() As String
        Get
            Return _charge_status
        End Get
        Set(ByVal Value As String)
            _charge_status = Value
        End Set
    End Property
    Public Property flag_compound_interest() As Nullable(Of Int16)
        Get
            Return _flag_compound_interest
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_compound_interest = Value
        End Set
    End Property
    Public Property interest_rate() As Nullable(Of Double)
        Get
            Return _interest_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _interest_rate = Value
        End Set
    End Property
    ''' <summary>
    ''' Leaving this as Nothing is not neutral on update. Update_project_bill then stores Guid.Empty
    ''' in interest_terms, replacing whatever value the row held.
    ''' </summary>
    Public Property interest_terms() As Nullable(Of Guid)
        Get
            Return _interest_terms
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            _interest_terms = Value
        End Set
    End Property
    Public Property last_invoice_amount() As Nullable(Of Double)
        Get
            Return _last_invoice_amount
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _last_invoice_amount = Value
        End Set
    End Property
    Public Property last_invoice_date() As Nullable(Of Date)
        Get
            Return _last_invoice_date
        End Get
        Set(ByVal Value As Nullable(Of Date))
            _last_invoice_date = Value
        End Set
    End Property
    Public Property last_invoice_no() As String
        Get
            Return _last_invoice_no
        End Get
        Set(ByVal Value As String)
            _last_invoice_no = Value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as interest_terms: Nothing here makes Update_project_bill write Guid.Empty into
    ''' payment_terms.
    ''' </summary>
    Public Property payment_terms() As Nullable(Of Guid)
        Get
            Return _payment_terms
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            _payment_terms = Value
        End Set
    End Property
    Public Property previous_balance() As Nullable(Of Double)
        Get
            Return _previous_balance
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _previous_balance = Value
        End Set
    End Property
    Public Property project_balance_adjustment() As Nullable(Of Double)
        Get
            Return _project_balance_adjustment
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _project_balance_adjustment = Value
        End Set
    End Property
    Public Property invoice_method() As String
        Get
            Return _invoice_method
        End Get
        Set(ByVal Value As String)
            _invoice_method = Value
        End Set
    End Property
    Public Property flag_cap() As Nullable(Of Int16)
        Get
            Return _flag_cap
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_cap = Value
        End Set
    End Property
    Public Property hourly_cap_amount() As Nullable(Of Double)
        Get
            Return _hourly_cap_amount
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _hourly_cap_amount = Value
        End Set
    End Property
    Public Property adjustment_type() As Nullable(Of Int16)
        Get
            Return _adjustment_type
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _adjustment_type = Value
        End Set
    End Property
    Public Property adjustment_by() As Nullable(Of Int16)
        Get
            Return _adjustment_by
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _adjustment_by = Value
        End Set
    End Property
    Public Property adjustment_amount() As Nullable(Of Double)
        Get
            Return _adjustment_amount
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _adjustment_amount = Value
        End Set
    End Property
    Public Property adjustment_apply_to() As Nullable(Of Int16)
        Get
            Return _adjustment_apply_to
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _adjustment_apply_to = Value
        End Set
    End Property
    Public Property adjustment_description() As String
        Get
            Return _adjustment_description
        End Get
        Set(ByVal Value As String)
            _adjustment_description = Value
        End Set
    End Property
    Public Property expense_markup_by() As Nullable(Of Int16)
        Get
            Return _expense_markup_by
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _expense_markup_by = Value
        End Set
    End Property
    Public Property expense_markup_amount() As Nullable(Of Double)
        Get
            Return _expense_markup_amount
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _expense_markup_amount = Value
        End Set
    End Property
    Public Property show_optional_report() As Nullable(Of Int16)
        Get
            Return _show_optional_report
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _show_optional_report = Value
        End Set
    End Property
    Public Property flag_include_statement() As Nullable(Of Int16)
        Get
            Return _flag_include_statement
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_include_statement = Value
        End Set
    End Property
    Public Property flag_show_retainer() As Nullable(Of Int16)
        Get
            Return _flag_show_retainer
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_show_retainer = Value
        End Set
    End Property
    ''' <summary>
    ''' Guid.Empty is treated as unset by both write methods, so a stored report cannot be cleared
    ''' through this property.
    ''' </summary>
    Public Property invoice_report() As Guid
        Get
            Return _invoice_report
        End Get
        Set(ByVal Value As Guid)
            _invoice_report = Value
        End Set
    End Property
    ''' <summary>
    ''' Insert treats "" as unset, but update writes "" to the column. Callers can therefore blank
    ''' an existing message but cannot insert one as an empty string.
    ''' </summary>
    Public Property invoice_message() As String
        Get
            Return _invoice_message
        End Get
        Set(ByVal Value As String)
            _invoice_message = Value
        End Set
    End Property
    Public Property invoice_title() As String
        Get
            Return _invoice_title
        End Get
        Set(ByVal Value As String)
            _invoice_title = Value
        End Set
    End Property
    Public Property flag_invoice_msg_top() As Nullable(Of Int16)
        Get
            Return _flag_invoice_msg_top
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_invoice_msg_top = Value
        End Set
    End Property
    Public Property tax_rate1() As Nullable(Of Double)
        Get
            Return _tax_rate1
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _tax_rate1 = Value
        End Set
    End Property
    Public Property tax_rate2() As Nullable(Of Double)
        Get
            Return _tax_rate2
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _tax_rate2 = Value
        End Set
    End Property
    Public Property unit_cost_size() As Nullable(Of Double)
        Get
            Return _unit_cost_size
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _unit_cost_size = Value
        End Set
    End Property
    Public Property unit_cost_rate() As Nullable(Of Double)
        Get
            Return _unit_cost_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _unit_cost_rate = Value
        End Set
    End Property
    Public Property unit_cost_units() As String
        Get
            Return _unit_cost_units
        End Get
        Set(ByVal Value As String)
            _unit_cost_units = Value
        End Set
    End Property
    Public Property tax_method() As String
        Get
            Return _tax_method
        End Get
        Set(ByVal Value As String)
            _tax_method = Value
        End Set
    End Property
    Public Property tax_rate_time() As Nullable(Of Double)
        Get
            Return _tax_rate_time
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _tax_rate_time = Value
        End Set
    End Property
    Public Property tax_rate_exp() As Nullable(Of Double)
        Get
            Return _tax_rate_exp
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _tax_rate_exp = Value
        End Set
    End Property
    Public Property flag_invoice_time() As Nullable(Of Int16)
        Get
            Return _flag_invoice_time
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_invoice_time = Value
        End Set
    End Property
    Public Property flag_invoice_time_showrate() As Nullable(Of Int16)
        Get
            Return _flag_invoice_time_showrate
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_invoice_time_showrate = Value
        End Set
    End Property
    Public Property flag_invoice_exp() As Nullable(Of Int16)
        Get
            Return _flag_invoice_exp
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_invoice_exp = Value
        End Set
    End Property
    Public Property flag_invoice_time_showhrs() As Nullable(Of Int16)
        Get
            Return _flag_invoice_time_showhrs
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_invoice_time_showhrs = Value
        End Set
    End Property
    Public Property invoice_time_method() As Nullable(Of Int16)
        Get
            Return _invoice_time_method
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _invoice_time_method = Value
        End Set
    End Property
    Public Property invoice_exp_method() As Nullable(Of Int16)
        Get
            Return _invoice_exp_method
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _invoice_exp_method = Value
        End Set
    End Property
    Public Property invoice_summarize_by() As Nullable(Of Int16)
        Get
            Return _invoice_summarize_by
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _invoice_summarize_by = Value
        End Set
    End Property
    Public Property flag_invoice_exp_qtyrate() As Nullable(Of Int16)
        Get
            Return _flag_invoice_exp_qtyrate
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_invoice_exp_qtyrate = Value
        End Set
    End Property
    Public Property flag_show_fee_calc() As Nullable(Of Int16)
        Get
            Return _flag_show_fee_calc
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_show_fee_calc = Value
        End Set
    End Property
    Public Property invoice_balance_due() As Nullable(Of Int16)
        Get
            Return _invoice_balance_due
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _invoice_balance_due = Value
        End Set
    End Property
    Public Property dsedpe_rate() As Nullable(Of Double)
        Get
            Return _dsedpe_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _dsedpe_rate = Value
        End Set
    End Property
    Public Property dsedpe_type() As String
        Get
            Return _dsedpe_type
        End Get
        Set(ByVal Value As String)
            _dsedpe_type = Value
        End Set
    End Property
    Public Property poc_value() As Nullable(Of Double)
        Get
            Return _poc_value
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _poc_value = Value
        End Set
    End Property
    Public Property poc_percent() As Nullable(Of Double)
        Get
            Return _poc_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _poc_percent = Value
        End Set
    End Property
    Public Property poc_fees_clc() As Nullable(Of Double)
        Get
            Return _poc_fees_clc
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _poc_fees_clc = Value
        End Set
    End Property
    Public Property invoice_output() As Nullable(Of Int16)
        Get
            Return _invoice_output
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _invoice_output = Value
        End Set
    End Property
    Public Property Flag_Show_Task() As Nullable(Of Int16)
        Get
            Return _Flag_Show_Task
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _Flag_Show_Task = Value
        End Set
    End Property
    Public Property Flag_Show_Detailed_Draft() As Nullable(Of Int16)
        Get
            Return _Flag_Show_Detailed_Draft
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _Flag_Show_Detailed_Draft = Value
        End Set
    End Property
    Public Property flag_use_project_specific_inv_num() As Nullable(Of Int16)
        Get
            Return _flag_use_project_specific_inv_num
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _flag_use_project_specific_inv_num = Value
        End Set
    End Property
#Region " copied from gql"
    ''' <summary>
    ''' Tested with IsNot Nothing rather than "= Nothing", so an empty string is written to
    ''' invoice_number.
    ''' </summary>
    Public Property invoice_number As String
        Get
            Return _invoice_number
        End Get
        Set(ByVal value As String)
            _invoice_number = value
        End Set
    End Property
    Public Property billing_note As String
        Get
            Return _billing_note
        End Get
        Set(ByVal value As String)
            _billing_note = value
        End Set
    End Property
    Public Property flag_show_basic As Nullable(Of Int16)
        Get
            Return _flag_show_basic
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _flag_show_basic = value
        End Set
    End Property
    Public Property flag_show_additional As Nullable(Of Int16)
        Get
            Return _flag_show_additional
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _flag_show_additional = value
        End Set
    End Property
#End Region ' copied from gql
    ''' <summary>
    ''' Adds one project_bill row built from the properties that hold values and returns True on
    ''' success. Any exception raised while loading the schema, building the row or saving it is
    ''' caught and turned into False, and no detail about the failure is kept.
    ''' </summary>
    Function Insert_project_bill() As Boolean
        'purpose of function: insert data into project_bill
        'Input parameter(s): none
        'Output parameter(s): boolean
        '***************************************
        Try
            ' WHERE 1=2 matches no rows, so the query returns only the column layout of
            ' project_bill. That gives the DataSet a table with the right columns without loading
            ' any data, and gives the command builder a SELECT to derive its INSERT from. The
            ' connection is the one stored in the session under "cnGlobal", shared with other code
            ' in that session.
            _da_project_bill = New SqlDataAdapter("SELECT * FROM project_bill WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_bill = New DataSet
            ' Fill opens the connection if it is closed and closes it again afterwards. A
            ' connection that was already open is left open.
            _da_project_bill.Fill(_ds_project_bill)
            ' The builder must exist before Update is called, because the adapter here has no
            ' InsertCommand of its own.
            _cmdBuilder = New SqlCommandBuilder(_da_project_bill)
            Dim am_row As DataRow
            ' The table was made by Fill alone, so its columns carry no defaults and the new row
            ' starts with DBNull in every column. Any property skipped below leaves its column
            ' DBNull in this row.
            am_row = _ds_project_bill.Tables(0).NewRow
            With am_row
                .BeginEdit()
                ' Comparing a Guid with Nothing compares it with Guid.Empty. An empty key is
                ' skipped and the column stays DBNull; whether the insert then succeeds depends on
                ' the table definition.
                If Not (Me.project_bill_id = Nothing) Then .Item("project_bill_id") = Me.project_bill_id
                If Not (Me.project_id = Nothing) Then .Item("project_id") = Me.project_id
                ' Nullable values use Is Nothing, so only "no value" is skipped. For example,
                ' ol_client_id = 0 writes 0, while ol_client_id = Nothing leaves the column
                ' DBNull.
                If Not (Me.ol_client_id Is Nothing) Then .Item("ol_client_id") = Me.ol_client_id
                ' "= Nothing" on a string is also true for "", so charge_status = "" inserts NULL
                ' rather than an empty string.
                If Not (Me.charge_status = Nothing) Then .Item("charge_status") = Me.charge_status
                If Not (Me.flag_compound_interest Is Nothing) Then .Item("flag_compound_interest") = Me.flag_compound_interest
                If Not (Me.interest_rate Is Nothing) Then .Item("interest_rate") = Me.interest_rate
                If Not (Me.interest_terms Is Nothing) Then .Item("interest_terms") = Me.interest_terms
                If Not (Me.last_invoice_amount Is Nothing) Then .Item("last_invoice_amount") = Me.last_invoice_amount
                If Not (Me.last_invoice_date Is Nothing) Then .Item("last_invoice_date") = Me.last_invoice_date
                If Not (Me.last_invoice_no = Nothing) Then .Item("last_invoice_no") = Me.last_invoice_no
                If Not (Me.payment_terms Is Nothing) Then .Item("payment_terms") = Me.payment_terms
                If Not (Me.previous_balance Is Nothing) Then .Item("previous_balance") = Me.previous_balance
                If Not (Me.project_balance_adjustment Is Nothing) Then .Item("project_balance_adjustment") = Me.project_balance_adjustment
                If Not (Me.invoice_method = Nothing) Then .Item("invoice_method") = Me.invoice_method
                If Not (Me.flag_cap Is Nothing) Then .Item("flag_cap") = Me.flag_cap
                If Not (Me.hourly_cap_amount Is Nothing) Then .Item("hourly_cap_amount") = Me.hourly_cap_amount
                If Not (Me.adjustment_type Is Nothing) Then .Item("adjustment_type") = Me.adjustment_type
                If Not (Me.adjustment_by Is Nothing) Then .Item("adjustment_by") = Me.adjustment_by
                If Not (Me.adjustment_amount Is Nothing) Then .Item("adjustment_amount") = Me.adjustment_amount
                If Not (Me.adjustment_apply_to Is Nothing) Then .Item("adjustment_apply_to") = Me.adjustment_apply_to
                If Not (Me.adjustment_description = Nothing) Then .Item("adjustment_description") = Me.adjustment_description
                If Not (Me.expense_markup_by Is Nothing) Then .Item("expense_markup_by") = Me.expense_markup_by
                If Not (Me.expense_markup_amount Is Nothing) Then .Item("expense_markup_amount") = Me.expense_markup_amount
                If Not (Me.show_optional_report Is Nothing) Then .Item("show_optional_report") = Me.show_optional_report
                If Not (Me.flag_include_statement Is Nothing) Then .Item("flag_include_statement") = Me.flag_include_statement
                If Not (Me.flag_show_retainer Is Nothing) Then .Item("flag_show_retainer") = Me.flag_show_retainer
                ' invoice_report is compared with Guid.Empty, so a report is only stored when a
                ' real Guid was assigned.
                If Not (Me.invoice_report = Nothing) Then .Item("invoice_report") = Me.invoice_report
                If Not (Me.invoice_message = Nothing) Then .Item("invoice_message") = Me.invoice_message
                If Not (Me.invoice_title = Nothing) Then .Item("invoice_title") = Me.invoice_title
                If Not (Me.flag_invoice_msg_top Is Nothing) Then .Item("flag_invoice_msg_top") = Me.flag_invoice_msg_top
                If Not (Me.tax_rate1 Is Nothing) Then .Item("tax_rate1") = Me.tax_rate1
                If Not (Me.tax_rate2 Is Nothing) Then .Item("tax_rate2") = Me.tax_rate2
                If Not (Me.unit_cost_size Is Nothing) Then .Item("unit_cost_size") = Me.unit_cost_size
                If Not (Me.unit_cost_rate Is Nothing) Then .Item("unit_cost_rate") = Me.unit_cost_rate
                If Not (Me.unit_cost_units = Nothing) Then .Item("unit_cost_units") = Me.unit_cost_units
                If Not (Me.tax_method = Nothing) Then .Item("tax_method") = Me.tax_method
                If Not (Me.tax_rate_time Is Nothing) Then .Item("tax_rate_time") = Me.tax_rate_time
                If Not (Me.tax_rate_exp Is Nothing) Then .Item("tax_rate_exp") = Me.tax_rate_exp
                If Not (Me.flag_invoice_time Is Nothing) Then .Item("flag_invoice_time") = Me.flag_invoice_time
                If Not (Me.flag_invoice_time_showrate Is Nothing) Then .Item("flag_invoice_time_showrate") = Me.flag_invoice_time_showrate
                If Not (Me.flag_invoice_exp Is Nothing) Then .Item("flag_invoice_exp") = Me.flag_invoice_exp
                If Not (Me.flag_invoice_time_showhrs Is Nothing) Then .Item("flag_invoice_time_showhrs") = Me.flag_invoice_time_showhrs
                If Not (Me.invoice_time_method Is Nothing) Then .Item("invoice_time_method") = Me.invoice_time_method
                If Not (Me.invoice_exp_method Is Nothing) Then .Item("invoice_exp_method") = Me.invoice_exp_method
                If Not (Me.invoice_summarize_by Is Nothing) Then .Item("invoice_summarize_by") = Me.invoice_summarize_by
                If Not (Me.flag_invoice_exp_qtyrate Is Nothing) Then .Item("flag_invoice_exp_qtyrate") = Me.flag_invoice_exp_qtyrate
                If Not (Me.flag_show_fee_calc Is Nothing) Then .Item("flag_show_fee_calc") = Me.flag_show_fee_calc
                If Not (Me.invoice_balance_due Is Nothing) Then .Item("invoice_balance_due") = Me.invoice_balance_due
                If Not (Me.dsedpe_rate Is Nothing) Then .Item("dsedpe_rate") = Me.dsedpe_rate
                If Not (Me.dsedpe_type = Nothing) Then .Item("dsedpe_type") = Me.dsedpe_type
                If Not (Me.poc_value Is Nothing) Then .Item("poc_value") = Me.poc_value
                If Not (Me.poc_percent Is Nothing) Then .Item("poc_percent") = Me.poc_percent
                If Not (Me.poc_fees_clc Is Nothing) Then .Item("poc_fees_clc") = Me.poc_fees_clc
                If Not (Me.invoice_output Is Nothing) Then .Item("invoice_output") = Me.invoice_output
                If Not (Me.Flag_Show_Task Is Nothing) Then .Item("Flag_Show_Task") = Me.Flag_Show_Task
                If Not (Me.Flag_Show_Detailed_Draft Is Nothing) Then .Item("Flag_Show_Detailed_Draft") = Me.Flag_Show_Detailed_Draft
                If Not (Me.flag_use_project_specific_inv_num Is Nothing) Then .Item("flag_use_project_specific_inv_num") = Me.flag_use_project_specific_inv_num
                ' copied from gql
                If Me.invoice_number IsNot Nothing Then .Item("invoice_number") = Me.invoice_number
                ' IsNot Nothing lets an empty billing note through, unlike the "= Nothing" string
                ' tests above.
                If Me.billing_note IsNot Nothing Then .Item("billing_note") = Me.billing_note
                If Me.flag_show_basic IsNot Nothing Then .Item("flag_show_basic") = Me.flag_show_basic
                If Me.flag_show_additional IsNot Nothing Then .Item("flag_show_additional") = Me.flag_show_additional
                ' End Copy
                .EndEdit()
            End With
            ' Adding the row marks it as Added. Update then runs the builder's INSERT for it; this
            ' is the only row in the table, so one INSERT is issued.
            _ds_project_bill.Tables(0).Rows.Add(am_row)
            _da_project_bill.Update(_ds_project_bill)
            ' Reached only after Update returned without throwing.
            Insert_project_bill = True
        Catch ex As Exception
            ' Every exception ends here, from a missing session connection to a constraint
            ' violation, and the caller sees only False.
            Insert_project_bill = False
        End Try
    End Function
    ''' <summary>
    ''' Loads the row whose key is p_id, overlays the properties that hold values and saves it back.
    ''' It returns False when no row has that key. There is no Try block, so database and conversion
    ''' errors reach the caller instead of becoming False as in Insert_project_bill.
    ''' </summary>
    Function Update_project_bill(ByVal p_id As Guid) As Boolean
        'purpose of function: update data in project_bill
        'Input parameter(s): p_id as Guid
        'Output parameter(s): boolean
        '***************************************
        Dim cmdSelect As New SqlCommand("SELECT * FROM project_bill WHERE project_bill_id = @project_bill_id;", HttpContext.Current.Session("cnGlobal"))
        ' The key is sent as a typed uniqueidentifier parameter rather than spliced into the SQL
        ' text.
        cmdSelect.Parameters.Add("@project_bill_id", SqlDbType.UniqueIdentifier).Value = p_id
        _da_project_bill = New SqlDataAdapter(cmdSelect)
        _ds_project_bill = New DataSet
        ' Fill uses the session connection in the same way as insert: it opens the connection if
        ' needed and restores its previous state afterwards.
        _da_project_bill.Fill(_ds_project_bill)
        ' To generate an UPDATE, the builder needs the SELECT to return the table's primary key or
        ' a unique column. Without one, the Update call below throws.
        _cmdBuilder = New SqlCommandBuilder(_da_project_bill)
        ' When no row matches, the method returns False and writes nothing. The fields still hold
        ' the new adapter and the empty data set.
        If _ds_project_bill.Tables(0).Rows.Count = 0 Then
            Update_project_bill = False
        Else
            ' Only the first row is edited. The SELECT filters on project_bill_id, so more than
            ' one row appears only if that column is not unique.
            With _ds_project_bill.Tables(0).Rows(0)
                .BeginEdit()
                ' A non-empty project_bill_id overwrites the key column of the fetched row, so an
                ' object whose id differs from p_id changes that row's key.
                If Not (Me.project_bill_id = Nothing) Then .Item("project_bill_id") = Me.project_bill_id
                If Not (Me.project_id = Nothing) Then .Item("project_id") = Me.project_id
                ' Properties left as Nothing keep the values just read. For example, a fresh
                ' object with only tax_rate1 = 8.5 set changes tax_rate1, plus interest_terms and
                ' payment_terms as described below. Its empty Guids and Nothing strings are
                ' skipped.
                If Not (Me.ol_client_id Is Nothing) Then .Item("ol_client_id") = Me.ol_client_id
                If Not (Me.charge_status = Nothing) Then .Item("charge_status") = Me.charge_status
                If Not (Me.flag_compound_interest Is Nothing) Then .Item("flag_compound_interest") = Me.flag_compound_interest
                If Not (Me.interest_rate Is Nothing) Then .Item("interest_rate") = Me.interest_rate
                ' Unlike the other columns apart from payment_terms, a missing interest_terms is
                ' not skipped. The column is set to Guid.Empty, so a caller that never set this
                ' property replaces the stored value.
                If Not (Me.interest_terms Is Nothing) Then .Item("interest_terms") = Me.interest_terms Else .Item("interest_terms") = Guid.Empty
                If Not (Me.last_invoice_amount Is Nothing) Then .Item("last_invoice_amount") = Me.last_invoice_amount
                If Not (Me.last_invoice_date Is Nothing) Then .Item("last_invoice_date") = Me.last_invoice_date
                If Not (Me.last_invoice_no = Nothing) Then .Item("last_invoice_no") = Me.last_invoice_no
                ' Same rule as interest_terms: Nothing here stores Guid.Empty in payment_terms.
                If Not (Me.payment_terms Is Nothing) Then .Item("payment_terms") = Me.payment_terms Else .Item("payment_terms") = Guid.Empty
                If Not (Me.previous_balance Is Nothing) Then .Item("previous_balance") = Me.previous_balance
                If Not (Me.project_balance_adjustment Is Nothing) Then .Item("project_balance_adjustment") = Me.project_balance_adjustment
                If Not (Me.invoice_method = Nothing) Then .Item("invoice_method") = Me.invoice_method
                If Not (Me.flag_cap Is Nothing) Then .Item("flag_cap") = Me.flag_cap
                If Not (Me.hourly_cap_amount Is Nothing) Then .Item("hourly_cap_amount") = Me.hourly_cap_amount
                If Not (Me.adjustment_type Is Nothing) Then .Item("adjustment_type") = Me.adjustment_type
                If Not (Me.adjustment_by Is Nothing) Then .Item("adjustment_by") = Me.adjustment_by
                If Not (Me.adjustment_amount Is Nothing) Then .Item("adjustment_amount") = Me.adjustment_amount
                If Not (Me.adjustment_apply_to Is Nothing) Then .Item("adjustment_apply_to") = Me.adjustment_apply_to
                ' This uses Is Nothing while insert uses "= Nothing", so "" clears
                ' adjustment_description on update even though insert would skip it.
                If Not (Me.adjustment_description Is Nothing) Then .Item("adjustment_description") = Me.adjustment_description
                If Not (Me.expense_markup_by Is Nothing) Then .Item("expense_markup_by") = Me.expense_markup_by
                If Not (Me.expense_markup_amount Is Nothing) Then .Item("expense_markup_amount") = Me.expense_markup_amount
                If Not (Me.show_optional_report Is Nothing) Then .Item("show_optional_report") = Me.show_optional_report
                If Not (Me.flag_include_statement Is Nothing) Then .Item("flag_include_statement") = Me.flag_include_statement
                If Not (Me.flag_show_retainer Is Nothing) Then .Item("flag_show_retainer") = Me.flag_show_retainer
                If Not (Me.invoice_report = Nothing) Then .Item("invoice_report") = Me.invoice_report
                ' Appending "" leaves a non-null string unchanged. Because the test is Is Nothing,
                ' an empty message is saved here and replaces the stored one.
                If Not (Me.invoice_message Is Nothing) Then .Item("invoice_message") = (Me.invoice_message & "")
                ' Same Is Nothing test as the message, so an empty title is written on update.
                If Not (Me.invoice_title Is Nothing) Then .Item("invoice_title") = Me.invoice_title
                If Not (Me.flag_invoice_msg_top Is Nothing) Then .Item("flag_invoice_msg_top") = Me.flag_invoice_msg_top
                If Not (Me.tax_rate1 Is Nothing) Then .Item("tax_rate1") = Me.tax_rate1
                If Not (Me.tax_rate2 Is Nothing) Then .Item("tax_rate2") = Me.tax_rate2
                If Not (Me.unit_cost_size Is Nothing) Then .Item("unit_cost_size") = Me.unit_cost_size
                If Not (Me.unit_cost_rate Is Nothing) Then .Item("unit_cost_rate") = Me.unit_cost_rate
                ' This goes back to "= Nothing", so assigning "" cannot clear unit_cost_units; the
                ' column keeps its old value.
                If Not (Me.unit_cost_units = Nothing) Then .Item("unit_cost_units") = Me.unit_cost_units
                If Not (Me.tax_method = Nothing) Then .Item("tax_method") = Me.tax_method
                If Not (Me.tax_rate_time Is Nothing) Then .Item("tax_rate_time") = Me.tax_rate_time
                If Not (Me.tax_rate_exp Is Nothing) Then .Item("tax_rate_exp") = Me.tax_rate_exp
                If Not (Me.flag_invoice_time Is Nothing) Then .Item("flag_invoice_time") = Me.flag_invoice_time
                If Not (Me.flag_invoice_time_showrate Is Nothing) Then .Item("flag_invoice_time_showrate") = Me.flag_invoice_time_showrate
                If Not (Me.flag_invoice_exp Is Nothing) Then .Item("flag_invoice_exp") = Me.flag_invoice_exp
                If Not (Me.flag_invoice_time_showhrs Is Nothing) Then .Item("flag_invoice_time_showhrs") = Me.flag_invoice_time_showhrs
                If Not (Me.invoice_time_method Is Nothing) Then .Item("invoice_time_method") = Me.invoice_time_method
                If Not (Me.invoice_exp_method Is Nothing) Then .Item("invoice_exp_method") = Me.invoice_exp_method
                If Not (Me.invoice_summarize_by Is Nothing) Then .Item("invoice_summarize_by") = Me.invoice_summarize_by
                If Not (Me.flag_invoice_exp_qtyrate Is Nothing) Then .Item("flag_invoice_exp_qtyrate") = Me.flag_invoice_exp_qtyrate
                If Not (Me.flag_show_fee_calc Is Nothing) Then .Item("flag_show_fee_calc") = Me.flag_show_fee_calc
                If Not (Me.invoice_balance_due Is Nothing) Then .Item("invoice_balance_due") = Me.invoice_balance_due
                If Not (Me.dsedpe_rate Is Nothing) Then .Item("dsedpe_rate") = Me.dsedpe_rate
                If Not (Me.dsedpe_type = Nothing) Then .Item("dsedpe_type") = Me.dsedpe_type
                If Not (Me.poc_value Is Nothing) Then .Item("poc_value") = Me.poc_value
                If Not (Me.poc_percent Is Nothing) Then .Item("poc_percent") = Me.poc_percent
                If Not (Me.poc_fees_clc Is Nothing) Then .Item("poc_fees_clc") = Me.poc_fees_clc
                If Not (Me.invoice_output Is Nothing) Then .Item("invoice_output") = Me.invoice_output
                If Not (Me.Flag_Show_Task Is Nothing) Then .Item("Flag_Show_Task") = Me.Flag_Show_Task
                If Not (Me.Flag_Show_Detailed_Draft Is Nothing) Then .Item("Flag_Show_Detailed_Draft") = Me.Flag_Show_Detailed_Draft
                If Not (Me.flag_use_project_specific_inv_num Is Nothing) Then .Item("flag_use_project_specific_inv_num") = Me.flag_use_project_specific_inv_num
                ' copied from gql
                If Me.invoice_number IsNot Nothing Then .Item("invoice_number") = Me.invoice_number
                ' IsNot Nothing, so an empty billing note overwrites the stored one.
                If Me.billing_note IsNot Nothing Then .Item("billing_note") = Me.billing_note
                If Me.flag_show_basic IsNot Nothing Then .Item("flag_show_basic") = Me.flag_show_basic
                If Me.flag_show_additional IsNot Nothing Then .Item("flag_show_additional") = Me.flag_show_additional
                ' End Copy
                .EndEdit()
            End With
            ' Update sends the builder's UPDATE for the modified row. By default its WHERE clause
            ' compares the original values loaded above, so a row changed elsewhere between Fill
            ' and Update raises DBConcurrencyException, which passes to the caller.
            _da_project_bill.Update(_ds_project_bill)
            ' Set only when Update finished without throwing.
            Update_project_bill = True
        End If
    End Function
    ''' <summary>
    ''' Deletes the row whose key is p_id by running SQL text through SQLNative.ExecuteSql. It
    ''' returns True when that call returns a non-zero value. The key's ToString form, hyphenated
    ''' hex digits, is placed inside the quotes of the statement.
    ''' </summary>
    Function Delete_project_bill(ByVal p_id As Guid) As Boolean
        'purpose of function: delete data in project_bill
        'Input parameter(s): p_id as Guid
        'Output parameter(s): boolean
        '***************************************
        Dim sSQL As String = "DELETE FROM project_bill WHERE project_bill_id = '" & p_id.ToString & "';"
        ' Runs through SQLNative instead of the session connection that insert and update use.
        Dim class_native As New SQLNative
        ' Any non-zero result from ExecuteSql gives True and zero gives False. Exceptions thrown
        ' by ExecuteSql are not caught here.
        Delete_project_bill = (class_native.ExecuteSql(sSQL, False) <> 0)
    End Function
    ''' <summary>
    ''' Returns every column of every project_bill row with the given project_id as a DataTable, or
    ''' an empty table when the project has none. Despite the name, the query is not limited to tax
    ''' columns. As a Shared method it uses no instance fields and no session connection.
    ''' </summary>
    Public Shared Function gf_GetProjectTaxDetail(ByVal project_id As Guid) As DataTable
        Try
            ' Opens a separate connection built from SQLNative's connection string. Using closes
            ' and disposes it even when Fill throws.
            Using cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                ' A newly created connection is closed, so this always opens it here.
                If cn.State <> ConnectionState.Open Then cn.Open()
                Dim cmdSelect As SqlClient.SqlCommand = cn.CreateCommand
                cmdSelect.CommandText = "select * from project_bill where project_id=@project_id"
                cmdSelect.CommandType = CommandType.Text
                ' The query runs outside any transaction, so it cannot see uncommitted work held
                ' by another connection's transaction unless the isolation level allows it.
                cmdSelect.Transaction = Nothing
                cmdSelect.Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id
                ' The name is only a label on the returned table and has no effect on the query.
                Dim dt_sd_TaxDetail As DataTable = New DataTable("project billing_TaxDetail")
                Dim da_sd_TaxDetail As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(cmdSelect)
                ' Fill adds one DataRow per matching project_bill row, with columns taken from the
                ' SELECT *.
                da_sd_TaxDetail.Fill(dt_sd_TaxDetail)
                ' The table is fully loaded before the Using block disposes the connection, so the
                ' caller can still use it afterwards.
                Return dt_sd_TaxDetail
            End Using
        Catch ex As SqlClient.SqlException
            ' Both handlers rethrow, so this method never returns Nothing on failure; callers must
            ' handle SqlException and other errors themselves.
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class

Imports System.Web.UI.WebControls
Imports System.Data.SqlClient


Public Class Time_Expense


    ''' <summary>
    ''' Lifecycle marker. The constructor sets BoState.New and gf_GetUserLastTESlip sets Old on the
    ''' object it loads. CreateUpdateTimeExpense sets Old only after its ParamList-driven insert;
    ''' its TypeHelper update and duplicate branches return without touching it.
    ''' gf_GetTimeExpenseObject leaves a loaded object at New.
    ''' </summary>
    Private _State As BoState
    Public Property State() As BoState
        Get
            Return _State
        End Get
        Set(ByVal value As BoState)
            _State = value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the column properties below. Property names must match time_expense
    ''' column names exactly, because CreateUpdateTimeExpense finds values by reflection on the
    ''' names in its field list. The read queries also alias joined columns to these names, for
    ''' example pp.phase_name as clc_display_phasename.
    ''' </summary>
    Private _time_expense_id As Guid
	Private _ol_client_id As Integer
	Private _modified_by_id As Guid
	Private _created_by_id As Guid
	Private _user_id As Guid
	Private _phase_id As Guid
	Private _slip_date As DateTime
	Private _slip_type_id As Integer
	Private _role_id As Guid
	Private _hours As Double
	Private _rate_type_id As Integer
	Private _charge_status_id As Integer
	Private _description As String
	Private _notes As String
	Private _tax1 As Double
	Private _tax2 As Double
	Private _tax_type_id As Integer
	''' <summary>
	''' Only start_time and end_time are nullable. The other DateTime fields hold DateTime.MinValue
	''' when unset, and the duplicate insert in CreateUpdateTimeExpense sends that value as NULL.
	''' </summary>
	Private _start_time As Nullable(Of DateTime)
	Private _end_time As Nullable(Of DateTime)
	Private _flag_markup As Integer
	Private _markup As Double
    ''' <summary>
    ''' The two reimbursable flags are stored as Object but exposed as Integer. The getters convert
    ''' with CInt, which turns an unset Nothing into 0, so a new slip reads as not reimbursable
    ''' until a value is assigned.
    ''' </summary>
    Private _flag_reimbursable As Object
    Private _flag_employee_reimbursable As Object
    Private _task_id As Guid
    ''' <summary>
    ''' Same pattern with CDbl: an unset value reads as 0.0 through task_percent_complete.
    ''' </summary>
    Private _task_percent_complete As Object
    Private _project_id As Guid
    Private _job_code_id As Guid
    Private _create_date As DateTime
    Private _modify_date As DateTime
    Private _completion_image As String
    Private _bill_rate As Double
	Private _total As Double
	Private _total_with_tax As Double
	Private _account_code_id As Guid
	Private _flag_approved As Integer
	Private _approved_by_id As Guid
	Private _approved_date As DateTime
	Private _cost_rate As Double
	Private _clc_project_principle As Integer
	Private _clc_project_status As String
	Private _clc_project_type As Integer
	Private _clc_project_name As String
	Private _clc_project_number As String
	Private _clc_invoice_number As String
	Private _invoice_id As Guid
	Private _clc_project_requires_approval As Integer
	Private _clc_total As Double
	Private _clc_slip_code As String
	Private _flag_tax1 As Integer
	Private _flag_tax2 As Integer
	Private _clc_time_hours As Double
	Private _clc_time_total As Double
	Private _clc_exp_total As Double
	Private _clc_display_phasename As String
	Private _clc_display_jobcodename As String
	Private _clc_display_taskname As String
    Private _clc_completion_image As String
    Private _tax_method As String
	Private _clc_display_user_name As String
	Private _clc_display_role_name As String
    Private _clc_display_slip_value As String
    Private _flag_receipt As Integer
	Private _document_id As Guid
	Private _clc_display_receipt_attached As String
	Private _flag_employee_paid_out As Integer
	Private _clc_exp_qty As Double
    Private _invoiced_amount As Double
    Private _employee_role As String
    Private _qblinkid As String
    Private _end_time_entry As String
	Private _start_time_entry As String
	Private _start_datetime As DateTime
	Private _end_datetime As DateTime
    Private _old_phase_id As Guid
	Private _flag_hourly_fee As Integer

    ''' <summary>
    ''' Counts every row of time_expense, not only the current user's, over the connection kept in
    ''' Session("cnGlobal"). The scalar is parsed as Decimal before CDbl. Any failure, such as no
    ''' current HttpContext, a missing session or a non-numeric result, yields 0 rather than an
    ''' exception.
    ''' </summary>
    Public Shared ReadOnly Property TotalSlips() As Double
        Get
            Try
                Return CDbl(Decimal.Parse(gf_ExecuteQueryScalar("select count(*) from time_expense", Web.HttpContext.Current.Session("cnGlobal"))))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public Property time_expense_id() As Guid
        Get
            Return _time_expense_id
        End Get
        Set(ByVal value As Guid)
            _time_expense_id = value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As Guid)
            _modified_by_id = value
        End Set
    End Property

    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal value As Guid)
            _created_by_id = value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property

    Public Property phase_id() As Guid
        Get
            Return _phase_id
        End Get
        Set(ByVal value As Guid)
            _phase_id = value
        End Set
    End Property

    Public Property slip_date() As DateTime
        Get
            Return _slip_date
        End Get
        Set(ByVal value As DateTime)
            _slip_date = value
        End Set
    End Property

    Public Property role_id() As Guid
        Get
            Return _role_id
        End Get
        Set(ByVal value As Guid)
            _role_id = value
        End Set
    End Property

    Public Property hours() As Double
        Get
            Return _hours
        End Get
        Set(ByVal value As Double)
            _hours = value
        End Set
    End Property

    Public Property slip_type_id() As Integer
        Get
            Return _slip_type_id
        End Get
        Set(ByVal value As Integer)
            _slip_type_id = value
        End Set
    End Property

    Public Property charge_status_id() As Integer
        Get
            Return _charge_status_id
        End Get
        Set(ByVal value As Integer)
            _charge_status_id = value
        End Set
    End Property

    Public Property description() As String
        Get
            If _description IsNot Nothing Then
                ' The getter, not the setter, caps the text at 480 characters. The field keeps the
                ' full value, but every reader of the property sees at most 480, including
                ' CreateUpdateTimeExpense when it builds its parameters. A 500-character
                ' description comes back as its first 480 characters, and Nothing comes back as
                ' Nothing.
                Return If(_description.Length > 480, _description.Substring(0, 480), _description)
            Else
                Return _description
            End If
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property notes() As String
        Get
            If _notes IsNot Nothing Then
                ' Same 480-character cap as description, applied only when the property is read.
                Return If(_notes.Length > 480, _notes.Substring(0, 480), _notes)
            Else
                Return _notes
            End If
        End Get
        Set(ByVal value As String)
            _notes = value
        End Set
    End Property

    Public Property tax1() As Double
        Get
            Return _tax1
        End Get
        Set(ByVal value As Double)
            _tax1 = value
        End Set
    End Property

    Public Property clc_slip_code() As String
        Get
            Return _clc_slip_code
        End Get
        Set(ByVal value As String)
            _clc_slip_code = value
        End Set
    End Property

    Public Property tax2() As Double
        Get
            Return _tax2
        End Get
        Set(ByVal value As Double)
            _tax2 = value
        End Set
    End Property

    Public Property tax_type_id() As Integer
        Get
            Return _tax_type_id
        End Get
        Set(ByVal value As Integer)
            _tax_type_id = value
        End Set
    End Property

    Public Property start_time() As Nullable(Of DateTime)
        Get
            Return _start_time
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _start_time = value
        End Set
    End Property

    Public Property end_time() As Nullable(Of DateTime)
        Get
            Return _end_time
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _end_time = value
        End Set
    End Property

    Public Property flag_markup() As Integer
        Get
            Return _flag_markup
        End Get
        Set(ByVal value As Integer)
            _flag_markup = value
        End Set
    End Property

    Public Property markup() As Double
        Get
            Return _markup
        End Get
        Set(ByVal value As Double)
            _markup = value
        End Set
    End Property

    Public Property flag_reimbursable() As Integer
        Get
            Return CInt(_flag_reimbursable)
        End Get
        Set(ByVal value As Integer)
            _flag_reimbursable = value
        End Set
    End Property

    Public Property flag_employee_reimbursable() As Integer
        Get
            Return CInt(_flag_employee_reimbursable)
        End Get
        Set(ByVal value As Integer)
            _flag_employee_reimbursable = value
        End Set
    End Property

    Public Property task_id() As Guid
        Get
            Return _task_id
        End Get
        Set(ByVal value As Guid)
            _task_id = value
        End Set
    End Property

    Public Property task_percent_complete() As Double
        Get
            Return CDbl(_task_percent_complete)
        End Get
        Set(ByVal value As Double)
            _task_percent_complete = value
        End Set
    End Property

    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property

    Public Property job_code_id() As Guid
        Get
            Return _job_code_id
        End Get
        Set(ByVal value As Guid)
            _job_code_id = value
        End Set
    End Property

    Public Property create_date() As DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal value As DateTime)
            _create_date = value
        End Set
    End Property

    Public Property modify_date() As DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal value As DateTime)
            _modify_date = value
        End Set
    End Property

    Public Property completion_image() As String
        Get
            Return _completion_image
        End Get
        Set(ByVal value As String)
            _completion_image = value
        End Set
    End Property

    Public Property bill_rate() As Double
        Get
            Return _bill_rate
        End Get
        Set(ByVal value As Double)
            _bill_rate = value
        End Set
    End Property

    Public Property total() As Double
        Get
            Return _total
        End Get
        Set(ByVal value As Double)
            _total = value
        End Set
    End Property

    Public Property total_with_tax() As Double
        Get
            Return _total_with_tax
        End Get
        Set(ByVal value As Double)
            _total_with_tax = value
        End Set
    End Property

    Public Property account_code_id() As Guid
        Get
            Return _account_code_id
        End Get
        Set(ByVal value As Guid)
            _account_code_id = value
        End Set
    End Property

    Public Property flag_approved() As Integer
        Get
            Return _flag_approved
        End Get
        Set(ByVal value As Integer)
            _flag_approved = value
        End Set
    End Property

    Public Property approved_by_id() As Guid
        Get
            Return _approved_by_id
        End Get
        Set(ByVal value As Guid)
            _approved_by_id = value
        End Set
    End Property

    Public Property approved_date() As DateTime
        Get
            Return _approved_date
        End Get
        Set(ByVal value As DateTime)
            _approved_date = value
        End Set
    End Property

    Public Property cost_rate() As Double
        Get
            Return _cost_rate
        End Get
        Set(ByVal value As Double)
            _cost_rate = value
        End Set
    End Property

    Public Property clc_project_principle() As Integer
        Get
            Return _clc_project_principle
        End Get
        Set(ByVal value As Integer)
            _clc_project_principle = value
        End Set
    End Property

    Public Property clc_project_status() As String
        Get
            Return _clc_project_status
        End Get
        Set(ByVal value As String)
            _clc_project_status = value
        End Set
    End Property

    Public Property clc_project_type() As Integer
        Get
            Return _clc_project_type
        End Get
        Set(ByVal value As Integer)
            _clc_project_type = value
        End Set
    End Property

    Public Property clc_project_name() As String
        Get
            Return _clc_project_name
        End Get
        Set(ByVal value As String)
            _clc_project_name = value
        End Set
    End Property

    Public Property clc_project_number() As String
        Get
            Return _clc_project_number
        End Get
        Set(ByVal value As String)
            _clc_project_number = value
        End Set
    End Property

    Public Property clc_invoice_number() As String
        Get
            Return _clc_invoice_number
        End Get
        Set(ByVal value As String)
            _clc_invoice_number = value
        End Set
    End Property

    Public Property invoice_id() As Guid
        Get
            Return _invoice_id
        End Get
        Set(ByVal value As Guid)
            _invoice_id = value
        End Set
    End Property

    Public Property clc_project_requires_approval() As Integer
        Get
            Return _clc_project_requires_approval
        End Get
        Set(ByVal value As Integer)
            _clc_project_requires_approval = value
        End Set
    End Property

    Public Property clc_total() As Double
        Get
            Return _clc_total
        End Get
        Set(ByVal value As Double)
            _clc_total = value
        End Set
    End Property

    Public Property flag_tax1() As Integer
        Get
            Return _flag_tax1
        End Get
        Set(ByVal value As Integer)
            _flag_tax1 = value
        End Set
    End Property

    Public Property flag_tax2() As Integer
        Get
            Return _flag_tax2
        End Get
        Set(ByVal value As Integer)
            _flag_tax2 = value
        End Set
    End Property

    Public Property clc_time_hours() As Double
        Get
            Return _clc_time_hours
        End Get
        Set(ByVal value As Double)
            _clc_time_hours = value
        End Set
    End Property

    Public Property clc_time_total() As Double
        Get
            Return _clc_time_total
        End Get
        Set(ByVal value As Double)
            _clc_time_total = value
        End Set
    End Property

    Public Property clc_exp_total() As Double
        Get
            Return _clc_exp_total
        End Get
        Set(ByVal value As Double)
            _clc_exp_total = value
        End Set
    End Property

    Public Property clc_display_phasename() As String
        Get
            Return _clc_display_phasename
        End Get
        Set(ByVal value As String)
            _clc_display_phasename = value
        End Set
    End Property

    Public Property clc_display_jobcodename() As String
        Get
            Return _clc_display_jobcodename
        End Get
        Set(ByVal value As String)
            _clc_display_jobcodename = value
        End Set
    End Property

    Public Property clc_display_taskname() As String
        Get
            Return _clc_display_taskname
        End Get
        Set(ByVal value As String)
            _clc_display_taskname = value
        End Set
    End Property

    Public Property clc_completion_image() As String
        Get
            Return _clc_completion_image
        End Get
        Set(ByVal value As String)
            _clc_completion_image = value
        End Set
    End Property

    Public Property tax_method() As String
        Get
            Return _tax_method
        End Get
        Set(ByVal value As String)
            _tax_method = value
        End Set
    End Property

    Public Property clc_display_user_name() As String
        Get
            Return _clc_display_user_name
        End Get
        Set(ByVal value As String)
            _clc_display_user_name = value
        End Set
    End Property

    Public Property clc_display_role_name() As String
        Get
            Return _clc_display_role_name
        End Get
        Set(ByVal value As String)
            _clc_display_role_name = value
        End Set
    End Property

    Public Property clc_display_slip_value() As String
        Get
            Return _clc_display_slip_value
        End Get
        Set(ByVal value As String)
            _clc_display_slip_value = value
        End Set
    End Property

    Public Property flag_receipt() As Integer
        Get
            Return _flag_receipt
        End Get
        Set(ByVal value As Integer)
            _flag_receipt = value
        End Set
    End Property

    Public Property document_id() As Guid
        Get
            Return _document_id
        End Get
        Set(ByVal value As Guid)
            _document_id = value
        End Set
    End Property

    Public Property clc_display_receipt_attached() As String
        Get
            Return _clc_display_receipt_attached
        End Get
        Set(ByVal value As String)
            _clc_display_receipt_attached = value
        End Set
    End Property

    Public Property flag_employee_paid_out() As Integer
        Get
            Return _flag_employee_paid_out
        End Get
        Set(ByVal value As Integer)
            _flag_employee_paid_out = value
        End Set
    End Property

    Public Property clc_exp_qty() As Double
        Get
            Return _clc_exp_qty
        End Get
        Set(ByVal value As Double)
            _clc_exp_qty = value
        End Set
    End Property

    Public Property invoiced_amount() As Double
        Get
            Return _invoiced_amount
        End Get
        Set(ByVal value As Double)
            _invoiced_amount = value
        End Set
    End Property

    Public Property employee_role() As String
        Get
            Return _employee_role
        End Get
        Set(ByVal value As String)
            _employee_role = value
        End Set
    End Property

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property

    Public Property end_time_entry() As String
        Get
            Return _end_time_entry
        End Get
        Set(ByVal value As String)
            _end_time_entry = value
        End Set
    End Property

    Public Property start_time_entry() As String
        Get
            Return _start_time_entry
        End Get
        Set(ByVal value As String)
            _start_time_entry = value
        End Set
    End Property

    Public Property start_datetime() As DateTime
        Get
            Return _start_datetime
        End Get
        Set(ByVal value As DateTime)
            _start_datetime = value
        End Set
    End Property

    Public Property end_datetime() As DateTime
        Get
            Return _end_datetime
        End Get
        Set(ByVal value As DateTime)
            _end_datetime = value
        End Set
    End Property

    Public Property rate_type_id() As Integer
        Get
            Return _rate_type_id
        End Get
        Set(ByVal value As Integer)
            _rate_type_id = value
        End Set
    End Property

    Public Property old_phase_id() As Guid
        Get
            Return _old_phase_id
        End Get
        Set(ByVal value As Guid)
            _old_phase_id = value
        End Set
    End Property

    Public Property flag_hourly_fee() As Integer
        Get
            Return _flag_hourly_fee
        End Get
        Set(ByVal value As Integer)
            _flag_hourly_fee = value
        End Set
    End Property


    ''' <summary>
    ''' Not in either column list used by CreateUpdateTimeExpense, so that method writes it only if
    ''' an update's ParamList names it.
    ''' </summary>
    Private _ApprovedBy_Initials As String = Nothing
    Public Property ApprovedBy_Initials() As String
        Get
            Return _ApprovedBy_Initials
        End Get
        Set(ByVal value As String)
            _ApprovedBy_Initials = value
        End Set
    End Property


    ''' <summary>
    ''' Opens its own connection and delegates to the overload that takes a connection and a
    ''' transaction, passing no transaction. Using then closes the connection; the filled DataTable
    ''' stays usable because it holds its rows in memory.
    ''' </summary>
    Public Shared Function gf_GetTimeExpenseDetail(ByVal _slipID As Guid) As DataTable
        Dim dtSlipsDetail As DataTable
        Using con = New SqlConnection(New SQLNative().ConnectionString)

            If Not con.State = ConnectionState.Open Then
                con.Open()
            End If
           
            dtSlipsDetail = gf_GetTimeExpenseDetail(_slipID, con, Nothing)
        End Using
        Return dtSlipsDetail
    End Function

    ''' <summary>
    ''' Same wrapper pattern as gf_GetTimeExpenseDetail: it uses its own connection and no
    ''' transaction, and the connection is closed on return.
    ''' </summary>
    Public Shared Function gf_GetHoursRemaining(ByVal phaseid As Guid, ByVal sliptypeid As Int16) As DataTable
        Dim dtSlipsDetail As DataTable
        Using con = New SqlConnection(New SQLNative().ConnectionString)

            If Not con.State = ConnectionState.Open Then
                con.Open()
            End If

            dtSlipsDetail = gf_GetHoursRemaining(phaseid, sliptypeid, con, Nothing)
        End Using
        Return dtSlipsDetail
    End Function


    ''' <summary>
    ''' Wraps the reader-based overload in its own connection. The object is fully populated before
    ''' Using closes the connection, so the caller gets a detached object. When no slip matches, the
    ''' result is an empty object rather than Nothing.
    ''' </summary>
    Public Shared Function gf_GetTimeExpenseObject(ByVal _slipID As Guid) As Time_Expense
        Dim eSlipslist As Time_Expense
        Using con = New SqlConnection(New SQLNative().ConnectionString)

            If Not con.State = ConnectionState.Open Then
                con.Open()
            End If

            eSlipslist = gf_GetTimeExpenseObject(_slipID, con, Nothing)
        End Using
        Return eSlipslist
    End Function

	''' <summary>
	''' Every new instance starts as BoState.New; loaders that want to mark a persisted slip must
	''' set State themselves.
	''' </summary>
	Public Sub New()
		State = BoState.New
    End Sub

    ''' <summary>
    ''' Column names that drive CreateUpdateTimeExpense. On update they replace the full field list,
    ''' with duplicates removed; on the plain insert, each column is written only if its name is in
    ''' this list. That insert branch calls Contains without a null check, so ParamList must be set
    ''' first; otherwise the call fails inside the Try and returns 0.
    ''' </summary>
    Private _ParamList As ArrayList
    Public Property ParamList As ArrayList
        Get
            Return _ParamList
        End Get
        Set(ByVal value As ArrayList)
            _ParamList = value
        End Set
    End Property

    ''' <summary>
    ''' Applies one bulk change to every slip id listed in Session("CheckedTEList"). In direct mode
    ''' the caller's SQL runs once against those ids. Otherwise the rows are loaded into a DataSet
    ''' and each row is filtered by status and ownership. Each remaining row is edited inside
    ''' BeginEdit and EndEdit according to updatType, and the whole set is saved by one adapter
    ''' Update. Afterwards, if any task was carried to a new project, that project is flagged to use
    ''' tasks for time, and actual hours are recomputed for every phase collected in teDrop. A
    ''' failure on one row cancels only that row's edits.
    ''' </summary>
    Public Shared Sub gf_Update(sender As Web.UI.Page, updatType As UpdateType, param As UpdateParamValue, Optional ByVal sSenderSQL As String = "", Optional ByVal executeUpdateSQLDirect As Boolean = False)

        ' Charge status changes are gated once for the whole call. The other update types are
        ' checked later, per row (edit_all) or per case (rate permissions, approver membership).
        If updatType = UpdateType.CHARGESTATUS Then
            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_charge_status") Then Return
        End If
        Dim strSQL As String = String.Empty
        ' lf_GuidList keeps only tokens that parse as GUIDs and re-quotes them, so the list can be
        ' spliced into an IN clause. The session entry must exist, because ToString on a missing
        ' entry throws before any row is touched.
        Dim strList As String = lf_GuidList(sender.Session("CheckedTEList").ToString())
        If executeUpdateSQLDirect Then
            ' Direct mode: sSenderSQL must end in a WHERE clause that this AND condition can
            ' extend. This path returns before the billed/draft filter, the edit_all ownership
            ' check and the phase-hours recalculation that the DataSet path applies.
            strSQL = sSenderSQL & " And time_expense_id in(" & strList & ")"
            gf_ExecuteQuery(sender.Session("cnGlobal"), strSQL)
            Exit Sub
        End If

        ' In DataSet mode, sSenderSQL is only an extra condition ANDed onto the id filter.
        strSQL = "SELECT * FROM time_expense WHERE time_expense_id in(" & strList & ")"
        If Not String.IsNullOrEmpty(sSenderSQL) Then strSQL &= " And " & sSenderSQL
        Dim cmdSeletTE As New SqlClient.SqlDataAdapter(strSQL, DirectCast(sender.Session("cnGlobal"), SqlClient.SqlConnection))
        Dim dsTE As New DataSet
        cmdSeletTE.Fill(dsTE)
        ' SqlCommandBuilder derives the UPDATE command from this single-table SELECT, which works
        ' because SELECT * includes the time_expense key. OverwriteChanges makes each UPDATE match
        ' on the key alone. A row changed by someone else since the Fill is therefore overwritten
        ' instead of raising a concurrency error.
        Dim cmdTEUpate As New SqlClient.SqlCommandBuilder(cmdSeletTE)
        cmdTEUpate.ConflictOption = ConflictOption.OverwriteChanges
        Dim teUpdateOne As Object = Nothing
        ' Query templates with [USERID], [PROJECTID] and [ACCOUNTCODE] placeholders. Replace
        ' returns a string with the placeholders gone, so both templates are reassigned at the top
        ' of every row. Without that reset, the second slip would run the first slip's
        ' already-filled query.
        Dim strSQLProjects = "SELECT isnull(project_member.bill_rate,0) as bill_rate  FROM project_member WHERE project_member.user_id = '[USERID]'AND project_member.project_id = '[PROJECTID]'"
        Dim strSQLAccount_code = "SELECT isnull( default_amount,0) as default_amount FROM account_code WHERE account_code_id ='[ACCOUNTCODE]'"

        Dim tetphID As Guid
        Dim tephID As Guid
        Dim teStage As String
        ' teDrop gathers phase ids, each added once, whose actual hours must be recomputed after
        ' the save. jobcodeDrop gathers, per row, the job codes that checkForJobCode found or
        ' created and that must be joined to the slip's new phase.
        Dim teDrop = New List(Of Guid)
        Dim jobcodeDrop As New List(Of Guid)
        Dim taskUpdate As Boolean = False
        Dim anyTaskUpdate As Boolean = False
        ' Rate permissions are read once for the whole batch and are consulted only by the
        ' BILLRATE case.
        Dim updateTimeRate As Boolean = Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_time_rate")
        Dim updateExpRate As Boolean = Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_expense_rate")
        ' tasktypeID is an output of checkForTask (ByRef) and is not cleared between rows, unlike
        ' the ids reset at the top of the loop.
        Dim tasktypeID As Guid
        Dim taskID As Guid

        For Each r As DataRow In dsTE.Tables(0).Rows

            Try

                Dim activitiy As String = String.Empty

                ' Billed or draft slips (matched case-insensitively in the image path) are left
                ' alone, except by BILL, UNBILL and Role, which must be able to act on billed
                ' slips. For example, a PHASE change skips a slip whose image ends in
                ' slip_billed.png.
                If (Not (updatType = UpdateType.UNBILL OrElse updatType = UpdateType.BILL OrElse updatType = UpdateType.Role)) AndAlso (r.Item("completion_image").ToString().ToUpper().Contains("slip_billed.png".ToUpper()) OrElse r.Item("completion_image").ToString.ToUpper.Contains("slip_Draft.png".ToUpper)) Then Continue For

                taskUpdate = False
                ' taskUpdate marks a slip whose image already shows complete, approved, no-charge
                ' or hold. Such slips keep their image in the PHASE, BOTHPHJB and JOBCODE cases,
                ' and APPROVE acts only on them. CHARGESTATUS uses the flag to choose between
                ' hold, no-charge and complete. This Contains test is case-sensitive, unlike the
                ' billed check above.
                If r.Item("completion_image").ToString.Contains("slip_complete.png") OrElse r.Item("completion_image").ToString.Contains("slip_approved.png") OrElse r.Item("completion_image").ToString.Contains("slip_nocharge.png") OrElse r.Item("completion_image").ToString.Contains("slip_hold.png") Then
                    taskUpdate = True
                End If
                tetphID = Guid.Empty
                tephID = Guid.Empty
                teStage = String.Empty
                jobcodeDrop = New List(Of Guid)
                taskID = Guid.Empty
                strSQLProjects = "SELECT isnull(project_member.bill_rate,0) as bill_rate  FROM project_member WHERE project_member.user_id = '[USERID]'AND project_member.project_id = '[PROJECTID]'"
                strSQLAccount_code = "SELECT isnull( default_amount,0) as default_amount FROM account_code WHERE account_code_id ='[ACCOUNTCODE]'"

                ' Without edit_all, a user may change only slips whose user_id equals the session
                ' user id; both sides are compared as GUID strings.
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_all") Then
                    If Not sender.Session("gs_user_id").ToString = r.Item("user_id").ToString Then Continue For
                End If


                ' Edits are proposed inside BeginEdit so that CancelEdit in the catch can drop
                ' them. CancelEdit does not undo database work the helpers already did for this
                ' row, such as inserted memberships, phases, job codes or tasks.
                r.BeginEdit()
                Select Case updatType
                    ' Moves the slip to param.NewProjectID and brings its context along: the
                    ' user's membership, the phase, the job codes with their phase joins, and the
                    ' task with its type and user assignment. Each of these is matched by name in
                    ' the new project or copied in.
                    Case UpdateType.PROJECT
                        Dim projectID As Guid


                        ' Slips with no current project are left unchanged. projectID is also
                        ' needed as the source project when the membership is copied.
                        Guid.TryParse(r.Item("Project_ID").ToString(), projectID)
                        If projectID <> Guid.Empty Then
                            r.Item("Project_ID") = param.NewProjectID
                            Guid.TryParse(r.Item("user_id").ToString(), tetphID)

                            If tetphID <> Guid.Empty Then
                                checkForUser(sender, tetphID, param.NewProjectID, projectID)
                            End If

                            Guid.TryParse(r.Item("Phase_id").ToString(), tetphID)
                            If tetphID <> Guid.Empty Then

                                ' checkForPhase returns the same-named phase in the new project or
                                ' a newly created copy. It returns Guid.Empty if anything fails,
                                ' and that value is written to the row. Only this new phase id is
                                ' queued in teDrop, so this case does not recompute the old
                                ' phase's hours.
                                tephID = checkForPhase(sender, tetphID, param.NewProjectID, r)
                                r.Item("Phase_id") = tephID
                                If Not teDrop.Contains(tephID) Then teDrop.Add(tephID)
                            End If

                            Guid.TryParse(r.Item("job_code_id").ToString(), tetphID)
                            If tetphID <> Guid.Empty Then
                                ' checkForJobCode fills jobcodeDrop with the matched or created
                                ' job code and, when it walks parents, their ids as well. Each of
                                ' these is then joined to the new phase, so the slip's phase and
                                ' job code pair exists in project_phase_job_code.
                                tetphID = checkForJobCode(sender, tetphID, param.NewProjectID, r, jobcodeDrop)
                                r.Item("job_code_id") = tetphID
                                If tephID <> Guid.Empty Then
                                    For Each jcid As Guid In jobcodeDrop
                                        If jcid <> Guid.Empty Then
                                            checkForPhaseCodeJoin(sender, tephID, jcid)
                                        End If
                                    Next
                                End If
                            End If

                            ' A DBNull task_id prints as an empty string, so slips without a task
                            ' skip the whole task block.
                            If Not r.Item("task_id").ToString() = "" Then
                                Guid.TryParse(r.Item("task_id").ToString(), tetphID)
                                If tetphID <> Guid.Empty Then
                                    ' Finding or copying the task sets taskUpdate, so the image is
                                    ' not recomputed later in this row. It also sets
                                    ' anyTaskUpdate, which after the save turns on
                                    ' flag_use_tasks_for_time for the new project.
                                    taskID = checkForTask(sender, tetphID, param.NewProjectID, tephID, tasktypeID)
                                    taskUpdate = True
                                    anyTaskUpdate = True
                                End If
                                ' The source task type is matched by description under the new
                                ' phase or copied there. The task row is then updated with a
                                ' direct statement, not through the DataSet, so that change is
                                ' kept even if this slip's edits are later cancelled.
                                If tephID <> Guid.Empty AndAlso tasktypeID <> Guid.Empty Then
                                    tetphID = checkForTaskType(sender, tephID, tasktypeID)
                                    If tetphID <> Guid.Empty Then
                                        gf_ExecuteQuery(sender.Session("cnGlobal"), "update project_task set project_task_type_id='" & tetphID.ToString & "' where project_task_id='" & taskID.ToString & "'")
                                    End If
                                End If
                                ' The slip's user is then attached to the task in
                                ' project_task_user, unless already assigned.
                                Guid.TryParse(r.Item("user_id").ToString(), tetphID)
                                If tetphID <> Guid.Empty AndAlso taskID <> Guid.Empty Then
                                    checkForTaskUser(sender, tetphID, taskID)
                                End If
                            End If
                            ' Reads whether the new project requires slip approval. When it does
                            ' not (0, or no result), approved slips become complete. Incomplete
                            ' slips become complete only if the CASE query below returns 1.
                            teUpdateOne = gf_ExecuteQueryScalar("select isnull(flag_slip_approval,0) as flag_slip_approval from project where project_id='" & param.NewProjectID.ToString() & "'", sender.Session("cnGlobal"))
                            If teUpdateOne Is Nothing OrElse teUpdateOne.ToString() = "0" Then

                                ' The nested CASE yields 1 only when user, phase, job code,
                                ' non-zero hours and non-zero bill rate are all present. It reads
                                ' the stored database row, which still holds the values from
                                ' before this batch, because the adapter Update runs only after
                                ' the loop.
                                teUpdateOne = gf_ExecuteQueryScalar("SELECT CASE WHEN user_id IS NULL THEN 0 ELSE " & _
                                                                    "		CASE WHEN phase_id IS NULL THEN 0 ELSE " & _
                                                                    "			CASE WHEN job_code_id IS NULL THEN 0 ELSE " & _
                                                                    "					CASE WHEN ISNULL(hours,0)= 0 THEN 0 ELSE " & _
                                                                    "						CASE WHEN ISNULL(bill_rate,0)= 0 THEN 0 ELSE " & _
                                                                    "						1 " & _
                                                                    "					END " & _
                                                                    "				END " & _
                                                                    "			END " & _
                                                                    "		END	 END, Te.[hours], te.bill_rate FROM time_expense TE INNER JOIN project P ON TE.project_id = P.project_id WHERE TE.time_expense_id = '" & r.Item("time_expense_id").ToString() & "'  ", sender.Session("cnGlobal"))
                                ' Compares the whole image path rather than using Contains, so
                                ' only paths stored exactly in this form are converted.
                                If r.Item("completion_image") = "../AO_Images/slip_approved.png" Or
                                    (r.Item("completion_image") = "../AO_Images/slip_Incomplete.png" And teUpdateOne = "1") Then
                                    r.Item("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            End If

                        End If


                    ' The phase id is queued before and after UpdatePhases, so both the old and
                    ' the new phase have their actual hours recomputed. When the phase does not
                    ' change, the list still holds it only once.
                    Case UpdateType.PHASE
                        Guid.TryParse(r.Item("phase_id").ToString(), tephID)

                        If Not teDrop.Contains(tephID) Then teDrop.Add(tephID)
                        UpdatePhases(sender, r, param)
                        Guid.TryParse(r.Item("phase_id").ToString(), tephID)

                        If Not teDrop.Contains(tephID) Then teDrop.Add(tephID)
                        ' Image recalculation shared by PHASE, BOTHPHJB and JOBCODE, for slips not
                        ' already complete-like. When isSlipComplete passes, the slip becomes
                        ' complete, or stays no-charge if its path already says so in any casing;
                        ' otherwise it becomes incomplete.
                        If taskUpdate = False Then
                            If isSlipComplete(r) Then
                                If r.Item("completion_image").ToString.ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                    r.Item("completion_image") = "../AO_Images/slip_nocharge.png"
                                Else
                                    r.Item("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            Else
                                r.Item("completion_image") = "../AO_Images/slip_Incomplete.png"
                            End If
                        End If
                    ' Like PHASE, but sets phase and job code together through
                    ' UpdatePhasesJobCode, which does not create the project_phase_job_code join.
                    ' updateBillRate then fills a bill rate that is still zero.
                    Case UpdateType.BOTHPHJB
                        Guid.TryParse(r.Item("phase_id").ToString(), tephID)
                        If Not teDrop.Contains(tephID) Then teDrop.Add(tephID)
                        UpdatePhasesJobCode(r, param)
                        Guid.TryParse(r.Item("phase_id").ToString(), tephID)
                        If Not teDrop.Contains(tephID) Then teDrop.Add(tephID)
                        ' updateBillRate acts only when bill_rate is empty or zero, so a rate just
                        ' taken from the new job code is kept.
                        updateBillRate(r, param)
                        If taskUpdate = False Then
                            If isSlipComplete(r) Then
                                If r.Item("completion_image").ToString.ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                    r.Item("completion_image") = "../AO_Images/slip_nocharge.png"
                                Else
                                    r.Item("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            Else
                                r.Item("completion_image") = "../AO_Images/slip_Incomplete.png"
                            End If
                        End If
                    ' Role changes are allowed even on billed and draft slips (see the skip rule
                    ' above) and do not touch the image.
                    Case UpdateType.Role
                        r.Item("role_id") = param.NewRoleID
                        r.Item("employee_role") = param.NewEmployee_Role
                    Case UpdateType.JOBCODE
                        ' Only a real change of job code resets the rate. For time slips (type 1),
                        ' the new job code's rate replaces bill_rate when it parses and is neither
                        ' -1 nor 0, which both mean the code has no rate of its own. For example,
                        ' a rate of 85 on a 2-hour slip of rate type 1 gives bill_rate 85 and,
                        ' through SetTotals, total 170.
                        If Not r.Item("job_code_id").ToString() = param.NewJobCodeID.ToString() Then

                            r.Item("job_code_id") = param.NewJobCodeID
                            r.Item("clc_display_jobcodename") = param.NewJobCodeName
                            If r.Item("slip_type_id").ToString() = "1" Then
                                Dim bilRate = project_job_code.gf_GetBillRate(param.NewJobCodeID)
                                teStage = bilRate.ToString()
                                Dim deTest As Decimal = 0
                                If Decimal.TryParse(teStage, deTest) AndAlso teStage <> "-1" AndAlso teStage <> "0" Then
                                    r.Item("bill_rate") = Decimal.Parse(teStage)
                                    SetTotals(r)
                                End If
                            End If


                        End If
                        ' Runs even when the job code did not change. It fills a still-zero bill
                        ' rate from the account code, job code, membership or HR fallbacks.
                        updateBillRate(r, param)
                        If taskUpdate = False Then
                            If isSlipComplete(r) Then
                                If r.Item("completion_image").ToString.ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                    r.Item("completion_image") = "../AO_Images/slip_nocharge.png"
                                Else
                                    r.Item("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            Else
                                r.Item("completion_image") = "../AO_Images/slip_Incomplete.png"
                            End If
                        End If
                    ' Slips on hold (charge status -1) are skipped. The slip takes the invoice id
                    ' and number from param.NewID and param.NewValue, plus the billed image that
                    ' the skip rule above keys on.
                    Case UpdateType.BILL
                        If r.Item("charge_status_id").ToString = "-1" Then Continue For
                        r.Item("invoice_id") = param.NewID
                        r.Item("clc_invoice_number") = param.NewValue
                        r.Item("completion_image") = "../AO_Images/slip_billed.png"

                    ' Slips on invoices whose method is HOURLY RATE stay billed. For any other
                    ' method, including an invoice lookup that returns nothing (If turns the null
                    ' into ""), the invoice link and invoiced_amount are cleared. A billed image
                    ' then goes back to approved or complete, according to flag_approved.
                    Case UpdateType.UNBILL

                        If Not If(gf_ExecuteQueryScalar("SELECT invoice_method FROM invoice WHERE invoice_id = '" & r.Item("invoice_id").ToString & "';", sender.Session("cnGlobal")), "").ToUpper() = "HOURLY RATE" Then
                            r.Item("invoice_id") = DBNull.Value
                            r.Item("clc_invoice_number") = DBNull.Value
                            r.Item("invoiced_amount") = 0
                            If r.Item("completion_image").ToString.ToUpper().Contains("slip_billed.png".ToUpper()) Then
                                If r.Item("flag_approved").ToString() = "1" Then
                                    r.Item("completion_image") = "../AO_Images/slip_approved.png"
                                Else
                                    r.Item("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            End If

                        End If
                    ' Approval requires three conditions: the slip is not on hold, it is already
                    ' complete-like (taskUpdate), and the current user has flag_approve_slips set
                    ' on the slip's project. The project must also have flag_slip_approval on;
                    ' otherwise the row passes through unchanged.
                    Case UpdateType.APPROVE
                        If r.Item("charge_status_id").ToString = "-1" OrElse Not taskUpdate Then Continue For
                        Dim sProjectID As String = r.Item("project_id").ToString
                        Dim projectGuid As Guid
                        If Guid.TryParse(sProjectID, projectGuid) Then
                            ' The membership query runs twice, once for the empty test and once
                            ' for the "0" test. A missing membership row gives an empty result and
                            ' skips the slip. A slip whose project_id does not parse skips this
                            ' membership check.
                            If String.IsNullOrEmpty(gf_ExecuteQueryScalar("select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & r.Item("project_id").ToString() & "' and user_id='" & sender.Session("gs_user_id").ToString() & "'", sender.Session("cnGlobal"))) OrElse gf_ExecuteQueryScalar("select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & r.Item("project_id").ToString() & "' and user_id='" & sender.Session("gs_user_id").ToString() & "'", sender.Session("cnGlobal")) = "0" Then
                                Continue For
                            End If
                        End If
                        teUpdateOne = gf_ExecuteQueryScalar("select isnull(flag_slip_approval,0) as flag_slip_approval from project where project_id='" & r.Item("Project_id").ToString() & "'", sender.Session("cnGlobal"))
                        If Not teUpdateOne Is Nothing AndAlso teUpdateOne.ToString() <> "0" Then
                            r.Item("completion_image") = "../AO_Images/slip_approved.png"
                            r.Item("flag_approved") = 1
                            r.Item("approved_by_id") = New Guid(sender.Session("gs_user_id").ToString())
                            r.Item("approved_date") = DateTime.Now
                        End If
                    ' Unapproval has the same hold and approver-membership checks as APPROVE, but
                    ' does not require the slip to be complete-like.
                    Case UpdateType.UNAPPROVE
                        If r.Item("charge_status_id").ToString = "-1" Then Continue For
                        Dim sProjectID As String = r.Item("project_id").ToString
                        Dim projectGuid As Guid
                        Dim team As String

                        If Guid.TryParse(sProjectID, projectGuid) Then
                            team = gf_ExecuteQueryScalar("select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & r.Item("project_id").ToString() & "' and user_id='" & sender.Session("gs_user_id").ToString() & "'", sender.Session("cnGlobal"))
                            If String.IsNullOrEmpty(team) OrElse team = "0" Then
                                Continue For
                            End If
                        End If
                        ' A slip counts as approved by either its image (compared upper-cased) or
                        ' flag_approved = 1. It returns to no-charge when charge_status_id is 0
                        ' and to complete otherwise, and its approval fields are set to null.
                        If r.Item("completion_image").ToString.ToUpper = "../AO_IMAGES/SLIP_APPROVED.PNG" OrElse r.Item("flag_approved").ToString() = "1" Then
                            If r.Item("charge_status_id").ToString() = "0" Then
                                r.Item("completion_image") = "../AO_Images/slip_nocharge.png"
                            Else
                                r.Item("completion_image") = "../AO_Images/slip_complete.png"
                            End If
                            r.Item("flag_approved") = DBNull.Value
                            r.Item("approved_by_id") = DBNull.Value
                            r.Item("approved_date") = DBNull.Value
                        End If
                    ' Needs at least one of the two rate permissions, plus both a user and a
                    ' project. Time slips (type 1) take the user's project_member bill rate, which
                    ' the ISNULL makes 0 when the member row has none. Expense slips (type 2) take
                    ' the account code's default_amount when it is numeric. Unlike the phase and
                    ' job-code cases, the image is then recomputed even for complete-like slips,
                    ' so a slip that no longer passes isSlipComplete becomes incomplete.
                    Case UpdateType.BILLRATE
                        If Not updateExpRate AndAlso Not updateTimeRate Then Continue For
                        If r.Item("user_id").ToString() = "" OrElse r.Item("project_id").ToString() = "" Then Continue For
                        ' Each slip type needs its own permission. A user with only the
                        ' expense-rate right leaves a time slip's rate as it is, but that slip's
                        ' image is still recomputed below.
                        If r.Item("slip_type_id").ToString() = "1" AndAlso updateTimeRate Then

                            strSQLProjects = strSQLProjects.Replace("[USERID]", r.Item("user_id").ToString())
                            strSQLProjects = strSQLProjects.Replace("[PROJECTID]", r.Item("Project_id").ToString())
                            r.Item("bill_rate") = gf_ExecuteQueryScalar(strSQLProjects, sender.Session("cnGlobal"))
                            SetTotals(r)
                        ElseIf r.Item("slip_type_id").ToString() = "2" AndAlso updateExpRate Then
                            If r.Item("account_code_id").ToString() = "" Then
                                Continue For
                            End If
                            strSQLAccount_code = strSQLAccount_code.Replace("[ACCOUNTCODE]", r.Item("account_code_id").ToString())
                            teUpdateOne = gf_ExecuteQueryScalar(strSQLAccount_code, sender.Session("cnGlobal"))
                            ' A numeric default_amount replaces the rate; any other result leaves
                            ' the rate and totals as they were.
                            If Not String.IsNullOrEmpty(teUpdateOne.ToString()) AndAlso IsNumeric(teUpdateOne) Then
                                r.Item("bill_rate") = Decimal.Parse(teUpdateOne)
                                SetTotals(r)
                            End If
                        End If
                        If isSlipComplete(r) Then

                        If r.Item("completion_image").ToString.ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                r.Item("completion_image") = "../AO_Images/slip_nocharge.png"
                            Else
                                r.Item("completion_image") = "../AO_Images/slip_complete.png"
                            End If
                        Else
                            r.Item("completion_image") = "../AO_Images/slip_Incomplete.png"
                        End If

                    ' Slips whose image shows approved keep their charge status; otherwise
                    ' charge_status_id becomes param.NewValue. A complete-like slip put on hold
                    ' (-1) gets the hold image and loses any approval. Other complete-like slips
                    ' become no-charge for 0 and complete for any other value. A slip that is not
                    ' complete-like keeps its image if isSlipComplete passes and becomes
                    ' incomplete if not. Example: NewValue "0" on a slip showing slip_complete.png
                    ' gives slip_nocharge.png.
                    Case UpdateType.CHARGESTATUS
                        If Not r.Item("completion_image").ToString().Contains("slip_approved.png") Then
                            r.Item("charge_status_id") = param.NewValue
                            If taskUpdate AndAlso param.NewValue = "-1" Then
                                r.Item("completion_image") = "../AO_Images/slip_hold.png"
                                r.Item("approved_by_id") = DBNull.Value
                                r.Item("approved_date") = DBNull.Value
                                r.Item("flag_approved") = 0
                            ElseIf (Not r.Item("completion_image").ToString.ToUpper.Contains("APPROVED")) Then
                                If taskUpdate OrElse isSlipComplete(r) Then
                                    If taskUpdate AndAlso param.NewValue = "0" Then
                                        r.Item("completion_image") = "../AO_Images/slip_nocharge.png"
                                    ElseIf taskUpdate Then
                                        r.Item("completion_image") = "../AO_Images/slip_complete.png"
                                    End If
                                Else
                                    r.Item("completion_image") = "../AO_Images/slip_Incomplete.png"
                                End If
                            End If
                        End If
                    ' Decimal.Parse throws for a non-numeric NewValue. The catch then cancels the
                    ' edit on every row, so nothing changes.
                    Case UpdateType.COSTRATE
                        r.Item("cost_rate") = Decimal.Parse(param.NewValue)
                    ' These six flag cases apply only to expense slips (type 2); time slips in the
                    ' selection keep their flags.
                    Case UpdateType.EMP_PAIDOUT
                        If r.Item("slip_type_id").ToString() = "2" Then r.Item("flag_employee_paid_out") = 1
                    Case UpdateType.EMP_NOTPAIDOUT
                        If r.Item("slip_type_id").ToString() = "2" Then r.Item("flag_employee_paid_out") = 0
                    Case UpdateType.EMP_REIMBURSABLE
                        If r.Item("slip_type_id").ToString() = "2" Then r.Item("flag_employee_reimbursable") = 1
                    Case UpdateType.EMP_NONRREIMBURSABLE
                        If r.Item("slip_type_id").ToString() = "2" Then r.Item("flag_employee_reimbursable") = 0
                    Case UpdateType.REIMBURSABLE
                        If r.Item("slip_type_id").ToString() = "2" Then r.Item("flag_reimbursable") = 1
                    Case UpdateType.NONREIMBURSABLE
                        If r.Item("slip_type_id").ToString() = "2" Then r.Item("flag_reimbursable") = 0
                    ' Markup is switched on or off for every selected slip regardless of type;
                    ' totals are not recomputed here.
                    Case UpdateType.APPLYMARKUP
                        r.Item("flag_markup") = 1
                    Case UpdateType.REMOVEMARKUP
                        r.Item("flag_markup") = 0
                End Select
                r.EndEdit()

            Catch ex As Exception
                ' Reverts this row's proposed values, so the adapter Update below does not write a
                ' half-edited slip.
                r.CancelEdit()
            End Try
        Next
        ' Writes every modified row in one call over the session connection, using the commands
        ' SqlCommandBuilder generated. Rows that were skipped or cancelled are unchanged and are
        ' not sent.
        cmdSeletTE.Update(dsTE)
        ' param.NewProjectID is meaningful here because PROJECT is the only case that sets
        ' anyTaskUpdate.
        If anyTaskUpdate Then
            anyTaskUpdate = False
            gf_ExecuteQuery(sender.Session("cnGlobal"), "update project set flag_use_tasks_for_time=1 where project_id='" & param.NewProjectID.ToString() & "'")
        End If
        ' Recalculation runs after the save, so the stored slips already carry their new phase ids
        ' when hours are summed.
        For Each grdroptphID As Guid In teDrop
            project_phase.gf_SetPhaseActualHours(grdroptphID)
        Next
    End Sub

    ''' <summary>
    ''' Turns a comma-separated id list into a quoted list for an IN clause. Each token is trimmed
    ''' of spaces and single quotes and kept only if it parses as a GUID; it is re-emitted in
    ''' lower-case D format. Example: " '3F2504E0-4F89-11D3-9A0C-0305E82C3301' ,abc" becomes
    ''' "'3f2504e0-4f89-11d3-9a0c-0305e82c3301'". A list with no valid token gives an empty string.
    ''' </summary>
    Private Shared Function lf_GuidList(ByVal list As String) As String
        Dim ids As New List(Of String)
        For Each part As String In list.Split(","c)
            Dim id As Guid
            If Guid.TryParse(part.Trim().Trim("'"c).Trim(), id) Then ids.Add("'" & id.ToString() & "'")
        Next
        Return String.Join(",", ids)
    End Function

    ''' <summary>
    ''' Fills this slip's tax fields from its project's billing settings; see TEDetail.ApplyTax.
    ''' </summary>
    Public Function ApplyTax() As Boolean
        Return TEDetail.ApplyTax(Me)
    End Function

    ''' <summary>
    ''' Sets this slip's total and total_with_tax from its rate, hours and tax; see TEDetail.SetTotals.
    ''' </summary>
    Public Sub SetTotals()
        TEDetail.SetTotals(Me)
    End Sub

    ''' <summary>
    ''' Recomputes total and total_with_tax on a DataRow, first setting blank money columns to 0.
    ''' Rate type 1 multiplies hours by bill_rate, rate type 2 uses bill_rate as a flat amount, and
    ''' any other type keeps the existing total. Example: 2.5 hours at 100 with rate type 1 gives
    ''' 250. With tax1 0.05 and a tax method other than NO_TAX and TWO_RATES, total_with_tax is
    ''' 262.5; TWO_RATES with tax2 0.07 adds another 17.5, for 280. Any exception is swallowed,
    ''' leaving whatever columns were already set.
    ''' </summary>
    Public Shared Sub SetTotals(ByRef oTimeExpense As DataRow)
        'set total 
        Try
            Dim taxTotal As Decimal = 0.00
            ' DBNull.ToString returns an empty string, so these checks catch nulls as well as
            ' empty text.
            If oTimeExpense.Item("total").ToString() = "" Then
                oTimeExpense.Item("total") = 0
            End If
            If oTimeExpense.Item("hours").ToString() = "" Then
                oTimeExpense.Item("hours") = 0
            End If
            If oTimeExpense.Item("bill_rate").ToString() = "" Then
                oTimeExpense.Item("bill_rate") = 0
            End If
            If oTimeExpense.Item("tax1").ToString() = "" Then
                oTimeExpense.Item("tax1") = 0
            End If
            If oTimeExpense.Item("tax2").ToString() = "" Then
                oTimeExpense.Item("tax2") = 0
            End If
            If oTimeExpense.Item("total_with_tax").ToString() = "" Then
                oTimeExpense.Item("total_with_tax") = 0
            End If


            If oTimeExpense.Item("rate_type_id").ToString() = "1" Then
                oTimeExpense.Item("total") = oTimeExpense.Item("hours") * oTimeExpense.Item("bill_rate")
            ElseIf oTimeExpense.Item("rate_type_id") = 2 Then
                oTimeExpense.Item("total") = oTimeExpense.Item("bill_rate")
            End If
            ' A blank tax method is stored as no_tax, so the row leaves with an explicit method.
            If oTimeExpense.Item("tax_method").ToString() = "" Then
                oTimeExpense.Item("tax_method") = "no_tax"
            End If
            ' Tax rates are applied as fractions of the total, so a tax1 of 0.05 adds 5 percent.
            If oTimeExpense.Item("tax_method").ToString().ToUpper() <> "NO_TAX" Then
                taxTotal = oTimeExpense.Item("tax1") * oTimeExpense.Item("total")
            End If
            If oTimeExpense.Item("tax_method").ToString().ToUpper() = "TWO_RATES" Then
                taxTotal += oTimeExpense.Item("tax2") * oTimeExpense.Item("total")
            End If

            oTimeExpense.Item("total_with_tax") = oTimeExpense.Item("total") + taxTotal
            ' Rounding comes after total_with_tax is computed, so tax is based on the unrounded
            ' total. Both values are kept to three decimals.
            oTimeExpense.Item("total") = Math.Round(oTimeExpense.Item("total"), 3)
            oTimeExpense.Item("total_with_tax") = Math.Round(oTimeExpense.Item("total_with_tax"), 3)

            ' SetTotals can only demote a slip to incomplete; promoting a slip to complete is left
            ' to the callers.
            If Not isSlipComplete(oTimeExpense) Then
                oTimeExpense.Item("completion_image") = "../AO_Images/slip_Incomplete.png"
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Updates Bill rate to project of user if current bill rate is zero / empty.
    ''' For slip type expense gets associated account code bill rate else gets the job code bill rate.
    ''' </summary>
    ''' <param name="oTimeExpense">
    ''' TimeExense Slip Row Object
    ''' </param>
    Public Shared Sub updateBillRate(ByRef oTimeExpense As DataRow, ByVal param As UpdateParamValue)
        ' Leaves the row untouched when bill_rate already parses as a non-zero number. Otherwise,
        ' for expense slips, it first tries the default_amount of the account code given in
        ' param.NewValue. Next come the job code's rate, the user's project_member rate, the
        ' user's HR cost rate, the client default cost rate and finally 0. Example: a zero rate, a
        ' job code rate of -1 and a member rate of 120 give bill_rate 120. When the row has no job
        ' code, none of the job-code, member or HR fallbacks apply. Errors are swallowed.
        Try
            Dim billRateAmount As Decimal = 0
            Dim BillRate As String = oTimeExpense.Item("bill_rate")
            If Decimal.TryParse(BillRate, billRateAmount) AndAlso Decimal.Parse(oTimeExpense.Item("bill_rate")) <> 0 Then
                Return
            End If

            ' Fetched before the branches because the member rate is the fallback for a job code
            ' without a rate. Guid.Parse throws when user_id or project_id is blank, and the catch
            ' then ends the method with no change.
            Dim dtUserMember As DataTable = project_member.gf_GetMemberDetail(Guid.Parse(oTimeExpense.Item("user_id").ToString()), Guid.Parse(oTimeExpense.Item("project_id").ToString()))


            Dim NewGuid As Guid
            If oTimeExpense.Item("slip_type_id").ToString() = "2" Then
                If Guid.TryParse(oTimeExpense.Item("account_code_id").ToString(), NewGuid) Then

                    ' The account code used is param.NewValue, not the slip's own account_code_id,
                    ' which only has to be present. A missing, non-GUID or empty NewValue returns
                    ' without recomputing totals.
                    If Not Guid.TryParse(param.NewValue, NewGuid) OrElse param.NewValue = Guid.Empty.ToString() Then
                        Return
                    End If
                    'expense use account code default bill rate
                    Dim dtAccountCode As DataTable = account_code.gf_GetAccountCodeBillRate(Guid.Parse(param.NewValue))
                    If Not dtAccountCode Is Nothing AndAlso dtAccountCode.Rows.Count > 0 Then
                        Dim acBillRate = dtAccountCode.Rows(0).Item("default_amount").ToString()
                        billRateAmount = 0
                        If Decimal.TryParse(acBillRate, billRateAmount) Then
                            oTimeExpense.Item("bill_rate") = dtAccountCode.Rows(0).Item("default_amount")
                            SetTotals(oTimeExpense)
                            Return
                        End If
                    End If
                End If
            End If

            If Guid.TryParse(oTimeExpense.Item("job_code_id").ToString(), NewGuid) Then
                'get job bill rate
                Dim jobBillRate As Decimal = project_job_code.gf_GetBillRate(Guid.Parse(oTimeExpense.Item("job_code_id").ToString()))
                BillRate = oTimeExpense.Item("bill_rate")
                billRateAmount = 0
                If Decimal.TryParse(BillRate, billRateAmount) AndAlso Decimal.Parse(oTimeExpense.Item("bill_rate")) = 0 Then
                    ' -1 and 0 both mean the job code carries no rate, so the member rate is used
                    ' instead. A member rate that does not parse sets 0.
                    If jobBillRate = -1 OrElse jobBillRate = 0 Then
                        If Not dtUserMember Is Nothing AndAlso dtUserMember.Rows.Count > 0 Then
                            Dim default_amount As String = dtUserMember.Rows(0).Item("bill_rate")
                            billRateAmount = 0
                            If Decimal.TryParse(default_amount, billRateAmount) Then
                                oTimeExpense.Item("bill_rate") = dtUserMember.Rows(0).Item("bill_rate")
                            Else
                                oTimeExpense.Item("bill_rate") = 0
                            End If
                        End If
                    Else
                        oTimeExpense.Item("bill_rate") = jobBillRate
                    End If
                    ' Last resort when every earlier source left 0: the user's HR cost rate, or,
                    ' if that is not numeric, the default cost rate from preferences_user_defaults
                    ' for ol_client_id 1. The three tables are joined in the WHERE clause, and
                    ' only the first row is read.
                    If Decimal.Parse(oTimeExpense.Item("bill_rate")) = 0 Then
                        dtUserMember = TypeHelper.gf_GetDataTable(" SELECT user_hr.cost_rate, preferences_user_defaults.cost_rate as default_cost_rate " & _
                                                                  "  FROM user_table as usertable, user_hr, preferences_user_defaults " & _
                                                                  "  WHERE usertable.user_id = '" + oTimeExpense.Item("user_id").ToString() + "' " & _
                                                                  "  AND user_hr.user_hr_id = usertable.user_hr_id  " & _
                                                                  "  AND preferences_user_defaults.ol_client_id = 1")

                        If Not dtUserMember Is Nothing AndAlso dtUserMember.Rows.Count > 0 Then
                            Dim hr_cost_rate As String = dtUserMember.Rows(0).Item("cost_rate").ToString()
                            billRateAmount = 0
                            If Decimal.TryParse(hr_cost_rate, billRateAmount) Then
                                oTimeExpense.Item("bill_rate") = dtUserMember.Rows(0).Item("cost_rate")
                            Else
                                Dim default_cost_rate As String = dtUserMember.Rows(0).Item("default_cost_rate").ToString()
                                billRateAmount = 0
                                If Decimal.TryParse(default_cost_rate, billRateAmount) Then
                                    oTimeExpense.Item("bill_rate") = dtUserMember.Rows(0).Item("default_cost_rate")
                                Else
                                    oTimeExpense.Item("bill_rate") = 0
                                End If
                            End If

                        End If
                    End If
                End If
            End If

            SetTotals(oTimeExpense)

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' When the phase changes, first makes sure the new phase is joined to the slip's current job
    ''' code in project_phase_job_code, then sets the phase id and display name. Failures are
    ''' swallowed here, so gf_Update's per-row catch never sees them.
    ''' </summary>
    Public Shared Sub UpdatePhases(sender As Web.UI.Page, ByRef teDataRow As DataRow, ByVal param As UpdateParamValue)
        Try

            If teDataRow.Item("phase_id").ToString() <> param.NewPhaseID.ToString() Then
                Dim tephID, tetjcID As Guid

                Guid.TryParse(teDataRow.Item("phase_id").ToString(), tephID)
                Guid.TryParse(teDataRow.Item("job_code_id").ToString(), tetjcID)

                checkForPhaseCodeJoin(sender, param.NewPhaseID, tetjcID)

                teDataRow.Item("phase_id") = param.NewPhaseID
                teDataRow.Item("clc_display_phasename") = param.NewPhaseName

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Unlike UpdatePhases, it creates no phase and job code join and has no catch, so an exception
    ''' reaches gf_Update's per-row catch and cancels the row. A changed job code also resets
    ''' bill_rate from the code's rate when that rate parses and is neither -1 nor 0.
    ''' </summary>
    Public Shared Sub UpdatePhasesJobCode(ByRef teDataRow As DataRow, Param As UpdateParamValue)
        If teDataRow.Item("phase_id").ToString() <> Param.NewPhaseID.ToString() Then
            teDataRow.Item("phase_id") = Param.NewPhaseID
            teDataRow.Item("clc_display_phasename") = Param.NewPhaseName
        End If

        If teDataRow.Item("job_code_id").ToString() <> Param.NewJobCodeID.ToString() Then

            teDataRow.Item("job_code_id") = Param.NewJobCodeID
            teDataRow.Item("clc_display_jobcodename") = Param.NewJobCodeName
            Dim bilRate = project_job_code.gf_GetBillRate(Param.NewJobCodeID)
            Dim BillRate As String = bilRate.ToString()
            Dim billRateAmount As Decimal = 0
            If Decimal.TryParse(BillRate, billRateAmount) AndAlso BillRate <> "-1" AndAlso BillRate <> "0" Then
                teDataRow.Item("bill_rate") = Decimal.Parse(BillRate)
                SetTotals(teDataRow)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the user's project_member_id in ProjectID. When none exists, it inserts a bare
    ''' membership carrying only a new id, the user, the project and ol_client_id 1. user_ID is
    ''' ByRef but is never reassigned.
    ''' </summary>
    Public Shared Function checkForUser(sender As Web.UI.Page, ByRef user_ID As Guid, ProjectID As Guid) As Guid
        'Check user have project member entry or not.If not same project member is created and it's id is returned
        Dim objUserProjectMember As Object = gf_ExecuteQueryScalar("SELECT project_member_id FROM project_member WHERE  Project_ID = '" & ProjectID.ToString & "' AND  user_id  = '" & user_ID.ToString & "'", sender.Session("cnGlobal"))
        ' A null scalar and an empty string both mean there is no membership row.
        If String.IsNullOrEmpty(objUserProjectMember) Then

            Dim objPM As New Project_member
            objPM.project_member_id = Guid.NewGuid
            objPM.user_id = user_ID
            objPM.project_id = ProjectID
            objPM.ol_client_id = 1
            objPM.Insert_project_member()
            Return objPM.project_member_id
        Else
            Return Guid.Parse(objUserProjectMember)
        End If
    End Function
    ''' <summary>
    ''' A slip is complete only when user, project, phase, job code and slip date are present, and
    ''' bill rate and hours are present and not the string "0". An expense slip (type 2) also needs
    ''' an account code. For example, a type-1 slip with every id set and 2 hours at 100 passes; the
    ''' same slip with hours DBNull fails. A missing column raises inside the Try and yields False.
    ''' </summary>
    Public Shared Function isSlipComplete(ByVal teRow As DataRow) As Boolean
        Try
            If teRow.Item("user_id").ToString() = "" Then
                Return False
            End If
            If teRow.Item("Project_id").ToString() = "" Then
                Return False
            End If
            If teRow.Item("Phase_id").ToString() = "" Then
                Return False
            End If
            If teRow.Item("Job_code_id").ToString() = "" Then
                Return False
            End If
            If teRow.Item("slip_date").ToString() = "" Then
                Return False
            End If
            If teRow.Item("bill_rate").ToString() = "" OrElse teRow.Item("bill_rate").ToString() = "0" Then
                Return False
            End If
            If teRow.Item("hours").ToString() = "" OrElse teRow.Item("hours").ToString() = "0" Then
                Return False
            End If
            If teRow.Item("slip_type_id").ToString() = "2" AndAlso teRow.Item("account_code_id").ToString() = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overload used when moving slips. If the user already belongs to ProjectID, it returns that
    ''' membership id (the last row read). Otherwise it copies the fields of the user's membership
    ''' in oldProjectID onto a new row for ProjectID. The copy gets a new id, current dates and the
    ''' session user as creator and modifier, and its id is returned after the first copy. Returns
    ''' Guid.Empty when the user had no old membership or anything fails.
    ''' </summary>
    Public Shared Function checkForUser(sender As Web.UI.Page, user_id As Guid, ProjectID As Guid, oldProjectID As Guid) As Guid
        Try
            Dim dtProjectMember As DataTable = TypeHelper.gf_GetDataTable("SELECT * FROM project_Member WHERE  project_id = '" & ProjectID.ToString & "' and user_id='" & user_id.ToString() & "'")
            Dim projectMemberID As Guid = Guid.Empty
            For Each r As DataRow In dtProjectMember.Rows
                Guid.TryParse(r.Item("project_member_id").ToString(), projectMemberID)
            Next
            If projectMemberID = Guid.Empty Then
                dtProjectMember = TypeHelper.gf_GetDataTable("SELECT * FROM project_Member WHERE  project_id = '" & oldProjectID.ToString & "' and user_id='" & user_id.ToString() & "'")
                Dim oPMember As Project_member = Nothing
                For Each r As DataRow In dtProjectMember.Rows
                    oPMember = New Project_member
                    TypeHelper.gf_FillObjectProperties(oPMember, r)
                    oPMember.project_id = ProjectID
                    oPMember.project_member_id = Guid.NewGuid
                    oPMember.modify_date = DateTime.Now
                    oPMember.create_date = DateTime.Now

                    ' VB passes the property ByRef through a temporary and writes it back.
                    ' created_by_id therefore ends as the parsed session user, or as Guid.Empty if
                    ' the session value does not parse.
                    Guid.TryParse(sender.Session("gs_user_id").ToString(), oPMember.created_by_id)
                    oPMember.modified_by_id = oPMember.created_by_id
                    oPMember.Insert_project_member()

                    Return oPMember.project_member_id
                Next
            Else
                Return projectMemberID
            End If
            Return Guid.Empty
        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function
    ''' <summary>
    ''' Maps a phase to the new project by name. It looks up the source phase, then a phase in
    ''' NewProjectID whose upper-cased name matches. If none exists, a copy with its parent chain is
    ''' created, and its id and name are written into teRow. If the source phase row is missing,
    ''' queryScalar stays Nothing, its ToString throws, and Guid.Empty is returned.
    ''' </summary>
    Public Shared Function checkForPhase(sender As Web.UI.Page, project_phase_id As Guid, NewProjectID As Guid, ByRef teRow As DataRow) As Guid
        Try
            Dim sqlstring As String = "SELECT * FROM project_phase WHERE ol_client_id = 1 AND project_phase_id = '" & project_phase_id.ToString & "'"
            Dim dtProjectPhases As DataTable = TypeHelper.gf_GetDataTable(sqlstring)
            Dim queryScalar As Object = Nothing
            Dim resultPhaseID As Guid = Guid.Empty
            For Each r As DataRow In dtProjectPhases.Rows
                ' Single quotes in the name are doubled so it fits inside the SQL string literal.
                ' The loop runs at most once because the source lookup is by primary key.
                queryScalar = gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE ol_client_id = 1 AND upper(phase_name) = '" & r.Item("phase_name").ToString.ToUpper.Replace("'", "''") & "' AND project_id = '" & NewProjectID.ToString & "'", sender.Session("cnGlobal"))
            Next
            If String.IsNullOrEmpty(queryScalar.ToString()) Then

                Dim oPhase As project_phase = createPhaseWithParentPhase(sender, project_phase_id, NewProjectID, False)
                teRow.Item("Phase_id") = oPhase.project_phase_id
                teRow.Item("clc_display_phasename") = oPhase.phase_name
                Return oPhase.project_phase_id
            Else

                Return Guid.Parse(queryScalar)
            End If

        Catch ex As Exception
            Return Guid.Empty
        End Try

    End Function
    ''' <summary>
    ''' Copies a phase into projectid and recurses up Parent_id, so each ancestor is copied too and
    ''' marked as having children. The child's parent_id is then set to the ancestor's copy.
    ''' Ancestors are always created anew, even when a same-named phase already exists in the
    ''' target. The final Update stores parent_id, which was not yet known when CreatePhase inserted
    ''' the row. Returns Nothing when phase_id is not found.
    ''' </summary>
    Public Shared Function createPhaseWithParentPhase(sender As Web.UI.Page, phase_id As Guid, projectid As Guid, isparent As Boolean) As project_phase
        Dim dtProjectPhases As DataTable
        dtProjectPhases = TypeHelper.gf_GetDataTable("SELECT * FROM project_phase WHERE ol_client_id = 1 AND project_phase_id = '" & phase_id.ToString & "'")
        Dim tOBject As project_phase
        For Each row As DataRow In dtProjectPhases.Rows

            tOBject = CreatePhase(sender, dtProjectPhases, projectid, isparent)
            If Not row.Item("Parent_id").ToString() = "" Then
                Dim parent_phase = createPhaseWithParentPhase(sender, Guid.Parse(row.Item("Parent_id").ToString()), projectid, True)
                If Not parent_phase Is Nothing Then
                    tOBject.parent_id = parent_phase.project_phase_id
                End If

            End If
            tOBject.Update_project_phase(tOBject.project_phase_id, False)
        Next
        Return tOBject
    End Function
    ''' <summary>
    ''' Builds a new active phase for newProjectID from the first row of tTable and inserts it. The
    ''' phase gets a new id, ol_client_id 1, node_has_children 1 when it is a parent, and the next
    ''' sort order. Returns after the first row, or Nothing for an empty table.
    ''' </summary>
    Public Shared Function CreatePhase(sender As Web.UI.Page, tTable As DataTable, newProjectID As Guid, isparent As Boolean) As project_phase
        For Each row As DataRow In tTable.Rows
            Dim oPhase As New project_phase
            TypeHelper.gf_FillObjectProperties(oPhase, row)
            oPhase.project_id = newProjectID
            oPhase.project_phase_id = Guid.NewGuid()
            oPhase.phase_name = row.Item("phase_name")
            oPhase.flag_active = 1
            oPhase.ol_client_id = 1
            If isparent Then
                oPhase.node_has_children = 1
            End If
            ' The sort order is one past the current maximum in the target project: a maximum of 7
            ' gives 8, and a blank result gives 1.
            Dim sSortOrder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & newProjectID.ToString() & "';", sender.Session("cnGlobal"))
            If sSortOrder = "" Then
                oPhase.sort_order = 1
            Else
                oPhase.sort_order = CInt(sSortOrder) + 1
            End If
            oPhase.Insert_project_phase(True)
            Return oPhase
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Maps a job code to the new project by trimmed, upper-cased name. When a match exists, its id
    ''' goes into jobcodelist. If the source code also has a parent, checkjobCodeParent walks the
    ''' parent chain and adds or creates the parents there. When no match exists,
    ''' createJobCodeWithParent copies the code and its ancestors, writes the new id and name onto
    ''' TRow, and records them in jobcodelist. Any failure returns Guid.Empty.
    ''' </summary>
    Public Shared Function checkForJobCode(sender As Web.UI.Page, project_job_code_id As Guid, NewProjectID As Guid, ByRef TRow As DataRow, ByRef jobcodelist As List(Of Guid)) As Guid
        Try
            Dim dtJobCode As DataTable = TypeHelper.gf_GetDataTable("SELECT *  FROM project_job_code WHERE ol_client_id = 1 AND project_job_code_id  = '" & project_job_code_id.ToString & "'")
            Dim tempstring As String = String.Empty
            Dim queryScalar As Object = Nothing
            Dim parsedGuid As Guid
            For Each r As DataRow In dtJobCode.Rows

                tempstring = gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE rtrim(ltrim(upper(job_code_name))) =  '" & r.Item("job_code_name").ToString.ToUpper.Trim.Replace("'", "''") & "' AND project_id = '" & NewProjectID.ToString & "'", sender.Session("cnGlobal"))
                queryScalar = tempstring
                If Guid.TryParse(tempstring, parsedGuid) Then
                    If Guid.TryParse(r.Item("Parent_id").ToString(), parsedGuid) Then
                        checkjobCodeParent(sender, Guid.Parse(r.Item("Parent_id").ToString()), r.Item("job_code_name").ToString(), NewProjectID, jobcodelist)
                    End If
                End If


            Next
            If String.IsNullOrEmpty(queryScalar) Then
                Dim jobcode = createJobCodeWithParent(project_job_code_id, NewProjectID, False, jobcodelist)
                TRow.Item("job_code_id") = jobcode.project_job_code_id
                TRow.Item("clc_display_jobcodename") = jobcode.job_code_name
                Return jobcode.project_job_code_id
            Else
                If Guid.TryParse(tempstring, parsedGuid) AndAlso Not jobcodelist.Contains(New Guid(tempstring)) Then
                    jobcodelist.Add(Guid.Parse(tempstring))
                End If

                Return Guid.Parse(queryScalar)
            End If

        Catch ex As Exception
            Return Guid.Empty
        End Try

    End Function
    ''' <summary>
    ''' Walks up the source job code's ancestors: project_job_code_id is the parent to check and
    ''' codeName the child name expected under it. If the target has a same-named parent with
    ''' node_has_children = 1 and a child named codeName, the parent is added to jobcodelist and the
    ''' walk moves one level up. A missing parent, or a parent without that child, makes
    ''' createJobCodeWithParent copy this source parent together with its own ancestors.
    ''' checkForJobCode ignores the return value; the useful result is what lands in jobcodelist.
    ''' </summary>
    Public Shared Function checkjobCodeParent(sender As Web.UI.Page, project_job_code_id As Guid, codeName As String, projectid As Guid, ByRef jobcodelist As List(Of Guid)) As Guid
        Try
            Dim dtJobCode As DataTable = TypeHelper.gf_GetDataTable("SELECT *  FROM project_job_code WHERE  project_job_code_id  = '" & project_job_code_id.ToString & "'")
            Dim tempstring As String = String.Empty
            For Each r As DataRow In dtJobCode.Rows
                tempstring = gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE node_has_children=1 and rtrim(ltrim(upper(job_code_name))) =  '" & r.Item("job_code_name").ToString.ToUpper.Trim.Replace("'", "''") & "' AND project_id = '" & projectid.ToString & "'", sender.Session("cnGlobal"))
                Dim parsedGuid As Guid
                If Guid.TryParse(tempstring, parsedGuid) Then
                    Dim newtempid = gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE Parent_ID='" & tempstring & "' and rtrim(ltrim(upper(job_code_name))) =  '" & codeName.ToUpper.Trim.Replace("'", "''") & "' AND project_id = '" & projectid.ToString & "'", sender.Session("cnGlobal"))
                    If Not Guid.TryParse(newtempid, parsedGuid) Then
                        Return createJobCodeWithParent(project_job_code_id, projectid, False, jobcodelist).project_job_code_id
                    Else
                        If Not jobcodelist.Contains(New Guid(tempstring)) Then
                            jobcodelist.Add(New Guid(tempstring))
                        End If
                        Dim tParentId = r.Item("parent_id").ToString()
                        If Guid.TryParse(tParentId, parsedGuid) Then
                            Return checkjobCodeParent(sender, Guid.Parse(r.Item("parent_id").ToString()), r.Item("job_code_name").ToString(), projectid, jobcodelist)
                        End If

                    End If

                Else
                    Return createJobCodeWithParent(project_job_code_id, projectid, False, jobcodelist).project_job_code_id

                End If

            Next
            If String.IsNullOrEmpty(tempstring) Then
                Return createJobCodeWithParent(project_job_code_id, projectid, False, jobcodelist).project_job_code_id

            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Same recursive copy as createPhaseWithParentPhase, for job codes. The code and each ancestor
    ''' are copied into projectid, parents are marked with node_has_children, and parent_id is fixed
    ''' by a second write. Each recursion level adds its own created id to jobcodelist once, so the
    ''' whole created chain ends up in the list.
    ''' </summary>
    Public Shared Function createJobCodeWithParent(project_job_code_id As Guid, projectid As Guid, isparent As Boolean, ByRef jobcodelist As List(Of Guid)) As project_job_code
        Dim dtJobCodes As DataTable = TypeHelper.gf_GetDataTable("SELECT *  FROM project_job_code WHERE ol_client_id = 1 AND project_job_code_id  = '" & project_job_code_id.ToString & "'")
        Dim tOBject As project_job_code
        For Each row As DataRow In dtJobCodes.Rows

            tOBject = createJobCode(dtJobCodes, projectid, isparent)
            If Not row.Item("Parent_id").ToString() = "" Then
                Dim parent_job_code = createJobCodeWithParent(Guid.Parse(row.Item("Parent_id").ToString()), projectid, True, jobcodelist)

                If Not parent_job_code Is Nothing Then
                    tOBject.parent_id = parent_job_code.project_job_code_id
                End If

            End If
            tOBject.Update_project_job_code(tOBject.project_job_code_id)
        Next
        If Not jobcodelist.Contains(tOBject.project_job_code_id) Then

            jobcodelist.Add(tOBject.project_job_code_id)
        End If
        Return tOBject

    End Function
    ''' <summary>
    ''' Has no declared return type, so it returns Object, which callers assign to project_job_code.
    ''' It copies the first row only, as an active code of the target project with a new id and
    ''' ol_client_id 1.
    ''' </summary>
    Public Shared Function createJobCode(tTable As DataTable, newProjectID As Guid, isparent As Boolean)
        For Each row As DataRow In tTable.Rows
            Dim oJob As New project_job_code
            TypeHelper.gf_FillObjectProperties(oJob, row)
            oJob.flag_active = 1
            oJob.project_id = newProjectID
            oJob.job_code_name = row.Item("job_code_name")
            oJob.project_job_code_id = Guid.NewGuid
            oJob.modify_date = DateTime.Now
            oJob.ol_client_id = 1
            ' flag_cap becomes exactly 1 or 0, so a NULL or any other value in the source is
            ' stored as 0, which gf_GetHoursRemaining counts as no cap.
            If row.Item("flag_cap").ToString() = "1" Then
                oJob.flag_cap = 1
            Else
                oJob.flag_cap = 0
            End If
            If isparent Then
                oJob.node_has_children = 1
            End If
            oJob.Insert_project_job_code()
            Return oJob
        Next
    End Function

    ''' <summary>
    ''' Ensures the phase and job code pair exists in project_phase_job_code, inserting it with
    ''' ol_client_id 1 if missing, and returns its id. Returns Guid.Empty on any failure.
    ''' </summary>
    Public Shared Function checkForPhaseCodeJoin(sender As Web.UI.Page, Phase_id As Guid, jobcode_ID As Guid) As Guid
        Try
            Dim pphaseJobcodeId As Object = gf_ExecuteQueryScalar("SELECT project_phase_job_code_id FROM project_phase_job_code WHERE  project_phase_id = '" & Phase_id.ToString & "' AND  project_job_code_id  = '" & jobcode_ID.ToString & "'", sender.Session("cnGlobal"))
            If String.IsNullOrEmpty(pphaseJobcodeId) Then
                Dim pPhaseJobcode As New project_phase_job_code
                pPhaseJobcode.project_phase_job_code_id = Guid.NewGuid
                pPhaseJobcode.project_job_code_id = jobcode_ID
                pPhaseJobcode.ol_client_id = 1
                pPhaseJobcode.project_phase_id = Phase_id
                pPhaseJobcode.Insert_project_phase_job_code()
                Return pPhaseJobcode.project_phase_job_code_id
            Else
                Return Guid.Parse(pphaseJobcodeId)
            End If

        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function

    ''' <summary>
    ''' Maps a task to NewProjectID by upper-cased name and reports the source task's type through
    ''' taskTypeID. When no match exists, the source is copied with a new id, status Pending, sort
    ''' order 0, the session user as creator and modifier, the session client id, and phase
    ''' newPhaseID. There is no catch, so failures reach gf_Update's per-row handler.
    ''' </summary>
    Public Shared Function checkForTask(sender As Web.UI.Page, project_task_id As Guid, NewProjectID As Guid, newPhaseID As Guid, ByRef taskTypeID As Guid) As Guid
        Dim sQuery As String = "SELECT *  FROM project_task WHERE ol_client_id = 1 AND project_task_id   = '" & project_task_id.ToString & "'"
        Dim dt As DataTable = TypeHelper.gf_GetDataTable(sQuery)
        Dim dr As DataRow
        Dim queryScalar As Object = Nothing
        For Each dr In dt.Rows

            'Check origin task have same(Name) already exist in new project or not.If same name exist then existing task is returned otherwise new task is created and return
            sQuery = "SELECT project_task_id FROM project_task WHERE ol_client_id = 1 AND   upper(task) =  '" & dr.Item("task").ToString.ToUpper.Replace("'", "''") & "' AND project_id = '" & NewProjectID.ToString & "'"

            Guid.TryParse(dr.Item("project_task_type_id").ToString(), taskTypeID)
            queryScalar = gf_ExecuteQueryScalar(sQuery, sender.Session("cnGlobal"))

        Next
        ' queryScalar stays Nothing when the source task row is missing, and ToString then throws
        ' to the caller.
        If String.IsNullOrEmpty(queryScalar.ToString()) Then
            Dim oTask As project_task = Nothing
            For Each dr In dt.Rows
                oTask = New project_task
                TypeHelper.gf_FillObjectProperties(oTask, dr)
                oTask.project_id = NewProjectID
                oTask.project_task_id = Guid.NewGuid
                oTask.sort_order = 0
                oTask.status = "Pending"
                oTask.create_date = DateTime.Now
                oTask.modify_date = DateTime.Now

                ' Guid.Parse throws if the session user id is missing or malformed; the same user
                ' is recorded as creator and modifier.
                oTask.created_by_id = Guid.Parse(sender.Session("gs_user_id"))
                oTask.modified_by_id = Guid.Parse(sender.Session("gs_user_id"))
                oTask.ol_client_id = sender.Session("gs_ol_client").ToString()
                taskTypeID = oTask.project_task_type_id
                oTask.phase_id = newPhaseID
                oTask.Insert_project_task()
                Return oTask.project_task_id
            Next

        Else
            Return Guid.Parse(queryScalar)
        End If


    End Function

    ''' <summary>
    ''' Maps a task type into a phase by upper-cased description. A match under project_phase_id
    ''' returns its id. Otherwise the source row is copied to that phase with a new id, and the
    ''' copy's id is returned. A missing source type or any failure returns Guid.Empty.
    ''' </summary>
    Public Shared Function checkForTaskType(sender As Web.UI.Page, project_phase_id As Guid, tasktypeid As Guid) As Guid
        Try

            Dim dtTaskTypes As DataTable = TypeHelper.gf_GetDataTable("SELECT * FROM project_task_type WHERE ol_client_id = 1 AND project_task_type_id = '" & tasktypeid.ToString() & "'")
            Dim queryScalar As Object = Nothing
            For Each row As DataRow In dtTaskTypes.Rows

                queryScalar = gf_ExecuteQueryScalar("SELECT project_task_type_id FROM project_task_type WHERE    upper(description) =  '" & row.Item("description").ToString.ToUpper.Replace("'", "''") & "' AND project_phase_id = '" & project_phase_id.ToString & "'", sender.Session("cnGlobal"))

            Next
            If String.IsNullOrEmpty(queryScalar.ToString()) Then
                For Each row As DataRow In dtTaskTypes.Rows
                    Dim nTaskType As New project_task_type
                    TypeHelper.gf_FillObjectProperties(nTaskType, row)
                    nTaskType.project_phase_id = project_phase_id
                    nTaskType.project_task_type_id = Guid.NewGuid
                    nTaskType.Insert_project_task_type()
                    Return nTaskType.project_task_type_id
                Next
            Else
                Return Guid.Parse(queryScalar)
            End If

            Return Guid.Empty
        Catch ex As Exception
            Return Guid.Empty
        End Try

    End Function

    ''' <summary>
    ''' Ensures the user is assigned to the task in project_task_user and returns that assignment's
    ''' id, inserting one when none exists.
    ''' </summary>
    Public Shared Function checkForTaskUser(sender As Web.UI.Page, user_id As Guid, taskid As Guid) As Guid

        Dim sQuery As String = "SELECT project_task_user_id FROM project_task_user WHERE  user_id = '" & user_id.ToString & "' AND task_id = '" & taskid.ToString & "'"
        Dim scalarValue As Object = gf_ExecuteQueryScalar(sQuery, sender.Session("cnGlobal"))
        If String.IsNullOrEmpty(scalarValue) Then
            Dim pTu As New project_task_user
            pTu.project_task_user_id = Guid.NewGuid
            pTu.task_id = taskid
            pTu.user_id = user_id
            pTu.Insert_project_task_user()
            Return pTu.project_task_user_id
        Else
            Return Guid.Parse(scalarValue)
        End If
    End Function

    ''' <summary>
    ''' Lists the project's finalized invoices, newest first, and adds an InvoiceDtl display column
    ''' of the form [date]:[number];[amount]. The date and amount are formatted by AOCulture, the
    ''' amount to two decimals. Returns Nothing on any failure.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesForTEUpdate(projectID As Guid) As DataTable
        Dim dtInvoices As DataTable
        Try
            dtInvoices = TypeHelper.gf_GetDataTable("SELECT invoice.invoice_id, invoice.invoice_number,invoice_date, invoice.invoice_amount, invoice.invoice_id " & _
                                             " FROM Invoice WHERE invoice.project_id = '" & projectID.ToString & "' AND invoice.flag_finalized = 1 " & _
                                             " ORDER BY invoice.invoice_date DESC")

            dtInvoices.Columns.Add(New DataColumn("InvoiceDtl", GetType(String)))

            ' r is untyped here, so the Item calls are late-bound.
            For Each r In dtInvoices.Rows
                r.Item("InvoiceDtl") = "[" & AOCulture.gf_ApplyDateFormat(r.Item("invoice_date").ToString) & "]:" & _
                                            "[" & r.Item("invoice_number").ToString & "];" & _
                                            "[" & AOCulture.gf_ApplyCurrencyFormat(r.Item("invoice_amount").ToString, 2) & "]"
            Next


            Return dtInvoices
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Returns the active projects (status compared upper-cased) of ol_client_id 1, labeled number:
    ''' name and ordered by project_name. Returns Nothing on failure.
    ''' </summary>
    Public Shared Function gf_GetProjectForTEUpdate() As DataTable
        Dim dtProjects As DataTable
        Try
            dtProjects = TypeHelper.gf_GetDataTable("SELECT DISTINCT(project_id) as project_id, project_number + ': ' + project_name as project_name " & _
                                             "FROM project WHERE ol_client_id = 1 AND upper(status) = 'ACTIVE' ORDER BY project_name ASC")
            Return dtProjects
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores the primary keys of tabe in Session("slipsNavigationID") as a quoted comma list. When
    ''' the table is empty or Nothing, it stores the string form of Guid.Empty instead. With
    ''' filllist set, it also collects each distinct parsable project and phase id. ProjectList and
    ''' PhaseList are replaced by new lists whenever the table has rows, even when filllist is
    ''' False, in which case they come back empty. Errors are swallowed.
    ''' </summary>
    Public Shared Sub gf_SetSessionSlipsID(ByRef sender As Web.UI.Page, ByRef tabe As DataTable, Optional ByVal PK As String = "time_expense_id", Optional filllist As Boolean = False, Optional ByRef ProjectList As List(Of String) = Nothing, Optional ByRef PhaseList As List(Of String) = Nothing)
        Try
            If tabe Is Nothing OrElse tabe.Rows.Count = 0 Then
                sender.Session("slipsNavigationID") = Guid.Empty.ToString()
            ElseIf tabe.Rows.Count > 0 Then

                ' A lambda cannot capture ByRef parameters, so the lists are passed into it as
                ' arguments and the locals are copied back to ProjectList and PhaseList
                ' afterwards.
                Dim fillRow = Function(r As DataRow, filllists As Boolean, ByRef ProjectList1 As List(Of String), ByRef PhaseList1 As List(Of String)) As String
                                  If filllists Then
                                      Dim sProjectID As String = r.Item("project_id").ToString()
                                      Dim parsedGuid As Guid = Guid.Empty
                                      If Guid.TryParse(sProjectID, parsedGuid) AndAlso Not ProjectList1.Contains(r.Item("project_id").ToString()) Then ProjectList1.Add(r.Item("project_id").ToString().Trim())
                                      Dim sPhaseID As String = r.Item("phase_id").ToString()
                                      parsedGuid = Guid.Empty
                                      If Guid.TryParse(sPhaseID, parsedGuid) AndAlso Not PhaseList1.Contains(r.Item("phase_id").ToString()) Then PhaseList1.Add(r.Item("phase_id").ToString().Trim())
                                  End If
                                  ' A null key gives an empty Guid? string, so that slip appears
                                  ' in the list as ''.
                                  Return "'" & r.Field(Of Guid?)(PK).ToString & "'"
                              End Function
                Dim projects As New List(Of String)
                Dim phases As New List(Of String)
                Dim RowList As String = String.Join(",", tabe.AsEnumerable().Select(Function(r As DataRow) fillRow(r, filllist, projects, phases)).ToArray())
                ProjectList = projects
                PhaseList = phases
                If Not String.IsNullOrEmpty(RowList) Then sender.Session("slipsNavigationID") = RowList

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends a readable label to each Time/Expense security entry and writes all entries, joined
    ''' by #, into the page's hdnsec hidden field. For example, an entry whose first ;-separated
    ''' part is edit_all gains ";Edit All User Time/Expense(s)". A key not in the dictionary throws
    ''' KeyNotFoundException, which is caught, so that entry stays as it was. A missing hdnsec
    ''' control ends the method through the outer catch.
    ''' </summary>
    Public Shared Sub SetUserSecurity(ByRef sender As Web.UI.Page)
        Try
            Dim te_security = Security.gf_getSecurity(Security.SecModules.TimeExpense)
            Dim dicTimeExpenses As New Dictionary(Of String, String)
            dicTimeExpenses.Add("delete", "Delete Time/Expense Slip(s)")
            dicTimeExpenses.Add("view_values", "View Time/Expense Values")
            dicTimeExpenses.Add("no_change", "No Change Employee Warning")
            dicTimeExpenses.Add("mark_unbilled", "Mark Time/Expense(s) as Unbilled")
            dicTimeExpenses.Add("mark_billed", "Mark Time/Expense(s) as Billed")
            dicTimeExpenses.Add("mark_reimbursable", "Mark Time/Expense(s) as Employee Reimbursable")
            dicTimeExpenses.Add("mark_approved", "Mark Time/Expense(s) as Approved")
            dicTimeExpenses.Add("edit_team", "Select Project Team Members to Approve Time/Expense(s)")
            dicTimeExpenses.Add("edit_tax", "Edit Time/Expense Slip Tax")
            dicTimeExpenses.Add("edit_time_rate", "Edit Time Slip(s) Bill Rate")
            dicTimeExpenses.Add("edit_time_cost", "Edit Time Slip(s) Cost Rate")
            dicTimeExpenses.Add("edit_expense_cost", "Edit Expense Slip(s) Cost Rate")
            dicTimeExpenses.Add("edit_all", "Edit All User Time/Expense(s)")
            dicTimeExpenses.Add("edit_charge", "Mark Time/Expense(s) as Non Reimbursable")
            dicTimeExpenses.Add("mark_paid_out", "Mark as Paid Out to Employee")
            dicTimeExpenses.Add("mark_apply_markup", "Apply Markup")

            dicTimeExpenses.Add("change_phase_code", "Change Phase & Code")
            dicTimeExpenses.Add("delete_all", "Delete Time/Expenses (others)")
            dicTimeExpenses.Add("delete_list", "Delete Time/Expenses (entire foundset)")
            dicTimeExpenses.Add("view_all", "View Time/Expenses (others)")
            dicTimeExpenses.Add("view_hours_all", "View Hours (others)")
            dicTimeExpenses.Add("edit_charge_status", "Edit Time/Expense(s) Charge Status")
            dicTimeExpenses.Add("edit_expense_rate", "Edit Expense Slip(s) Bill Rate")
            dicTimeExpenses.Add("mark_reimbursable_after_AB", "Mark Time/Expense(s) as Employee Reimbursable After Approval/Billed")
            dicTimeExpenses.Add("mark_paid_out_after_AB", "Mark Time/Expense(s) as Employee Paid Out After Approval/Billed")


            For s As Int16 = 0 To te_security.Length - 1
                If Not te_security(s) Is Nothing Then
                    Try
                        te_security(s) &= ";" & dicTimeExpenses.Item(te_security(s).Split(";")(0))
                    Catch ex As Exception

                    End Try
                End If
            Next
            DirectCast(sender.FindControl("hdnsec"), HiddenField).Value = String.Join("#", te_security)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns earned fees over budget for one phase, as a fraction. The fees are the sum of total
    ''' over the phase's time slips and reimbursable expense slips. The divisor is budget_fees_fixed
    ''' for a non-hourly phase with a fixed budget, or budget_fees_hourly for an hourly phase with
    ''' an hourly budget; otherwise the result is 0. Example: 2,500 of slip totals on a fixed budget
    ''' of 10,000 gives 0.25. A phase with no qualifying slips has no joined row, so the result is
    ''' 0, as it is for any error.
    ''' </summary>
    Public Shared Function gf_GetPhasePercentComplete(projectid As String, phaseID As String) As Single
        Using cn = New SqlConnection(New SQLNative().ConnectionString)
            If cn.State = ConnectionState.Closed Then
                cn.Open()
            End If
            Dim tran As SqlTransaction = cn.BeginTransaction
            Try
                Dim tGuid As Guid = Guid.NewGuid()
                Dim cmd As SqlCommand = cn.CreateCommand()
                With cmd
                    .CommandText = " SELECT top(1) CASE WHEN ISNULL(budget_fees_fixed,0) > 0 AND ISNULL(flag_hourly_fee,0) = 0 " &
                                    "THEN ISNULL(te.FeeExp,0)/budget_fees_fixed " &
                                    "ELSE CASE WHEN ISNULL(budget_fees_hourly,0) > 0 AND ISNULL(flag_hourly_fee,0) = 1 " &
                                    "THEN ISNULL(te.FeeExp,0)/budget_fees_hourly ELSE 0 END END  As ActPerc " &
                                    "From project_phase pp " &
                                    "Inner JOIN (SELECT SUM(ISNULL(total, 0)) As FeeExp, phase_id FROM time_expense " &
                                    "WHERE (slip_type_id = 1) OR  (slip_type_id = 2 AND flag_reimbursable=1) GROUP BY phase_id) te " &
                                    "ON pp.project_phase_id=te.phase_id Where pp.project_phase_id = @phase_id And  pp.Project_id=@project_id ORDER BY sort_order"


                    .CommandType = CommandType.Text
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@phase_id", phaseID)
                    .Parameters.AddWithValue("@project_id", projectid)

                    .Transaction = tran
                End With
                Dim isPercetComplete = cmd.ExecuteScalar()
                ' ExecuteScalar returns Nothing when there is no row; a numeric result is
                ' converted to Single on return.
                Return If(Not isPercetComplete Is Nothing AndAlso IsNumeric(isPercetComplete), isPercetComplete, 0)
            Catch ex As Exception
                Return 0
            End Try
        End Using
    End Function


    ''' <summary>
    ''' Loads the user's most recent slip that has a project, by create_date, limited to one slip
    ''' type when sliptypeid is non-zero. Display columns are joined in as in
    ''' gf_GetTimeExpenseDetail. Returns Nothing when no slip matches or anything fails; a found
    ''' slip comes back with State Old.
    ''' </summary>
    Public Shared Function gf_GetUserLastTESlip(userID As Guid, Optional ByVal sliptypeid As Int32 = 0) As Time_Expense
        Dim te As Time_Expense

        Using cn = New SqlConnection(New SQLNative().ConnectionString)
            If cn.State = ConnectionState.Closed Then
                cn.Open()
            End If
            Dim tran As SqlTransaction = cn.BeginTransaction
            Try
                Dim cmd As SqlCommand = cn.CreateCommand()
                With cmd
                    ' Unlike gf_GetTimeExpenseDetail, this query does not join Invoice or select
                    ' flag_hourly_fee, so clc_invoice_number is the value stored on the slip
                    ' itself.
                    .CommandText = "select top(1) time_expense_id, time_expense.ol_client_id, time_expense.modified_by_id, time_expense.created_by_id, user_table.user_id, time_expense.phase_id, " & _
                                    "slip_date, slip_type_id, role_id, hours, rate_type_id, " & _
                                   "   charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable,  " & _
                                    " flag_employee_reimbursable, task_id, task_percent_complete, time_expense.project_id, job_code_id, time_expense.create_date, time_expense.modify_date, completion_image, time_expense.bill_rate, total,  " & _
                                     "  total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, " & _
                                     "   p.project_name as clc_project_name, p.project_number as clc_project_number, clc_invoice_number, invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, " & _
                                     "   clc_time_hours, clc_time_total, clc_exp_total, pp.phase_name as clc_display_phasename, pjc.job_code_name as clc_display_jobcodename , pt.task as  clc_display_taskname, clc_completion_image, " & _
                                     "   tax_method, user_table.clc_user_name as clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, " & _
                                     "   flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, time_expense.qblinkid, end_time_entry, start_time_entry, start_datetime,end_datetime,  " & _
                                     " p.project_name, p.project_number, p.flag_slip_approval  from time_expense " & _
                                    " left join project p on p.project_id=time_expense.project_id " & _
                                    "   left join project_phase pp on time_expense.phase_id=pp.project_phase_id " & _
                                    "   left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id " & _
                                    "   left join project_task pt on time_expense.task_id=pt.project_task_id " & _
                                    "   left join user_table  on time_expense.user_id=user_table.user_id " & _
                                    "   where time_expense.user_id='" & userID.ToString() & "' and time_expense.project_id is not null " & If(sliptypeid <> 0, " and slip_type_id=" & sliptypeid.ToString(), "") & " order by create_date desc"
                    .CommandType = CommandType.Text

                    .Transaction = tran
                End With

                Dim dtSlip = New DataTable, adp = New SqlDataAdapter(cmd)
                adp.Fill(dtSlip)
                te = Nothing


                ' top(1) leaves at most one row, so the loop fills a single object.
                For Each r In dtSlip.Rows
                    te = New Time_Expense()
                    TypeHelper.gf_FillObjectProperties(te, r)
                    te.State = BoState.Old
                Next
                Return te
            Catch ex As Exception
                Return Nothing
            End Try
        End Using


    End Function


    ''' <summary>
    ''' Maps a display format code to a template with [Project_name] and [Project_Number]
    ''' placeholders: 1 is name, 2 is number, 3 is number : name, and 4 is name : number. Any other
    ''' code falls back to the name.
    ''' </summary>
    Public Shared Function gf_GetProjectDisplayListFormat(project_vl_format_Code As Integer) As String
        If project_vl_format_Code = 1 Then
            Return "[Project_name]"
        ElseIf project_vl_format_Code = 2 Then
            Return "[Project_Number]"
        ElseIf project_vl_format_Code = 3 Then
            Return "[Project_Number] : [Project_name]"
        ElseIf project_vl_format_Code = 4 Then
            Return "[Project_name] : [Project_Number]"
        End If

        Return "[Project_name]"
    End Function
    ''' <summary>
    ''' Reads the iSecurityBit-th Time/Expense security entry and returns False only when its value
    ''' is "0". An entry of the form key;value is reduced to its value part, so "x;0" gives False
    ''' and "x;1" gives True. An index beyond the array gives False. An entry that is Nothing
    ''' compares like an empty string, not "0", so it gives True, as does any exception.
    ''' </summary>
    Public Shared Function gf_getSecurity(iSecurityBit As Integer) As Boolean
        Try
            Dim strSecurityArray() As String = Security.gf_getSecurity(Security.SecModules.TimeExpense)
            'Checks given authority is present in "dcp_security table" or not 
            Dim sSecValue As String = If(strSecurityArray.Length > iSecurityBit, strSecurityArray(iSecurityBit), "0")
            If strSecurityArray.Length > iSecurityBit AndAlso strSecurityArray(iSecurityBit) IsNot Nothing Then
                sSecValue = strSecurityArray(iSecurityBit)
                If sSecValue.Contains(";") AndAlso sSecValue.Split(";").Length >= 2 Then
                    sSecValue = sSecValue.Split(";")(1)
                End If
            End If
            'If result is "0" then no rights fro that authory else full access
            If sSecValue = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Persists this slip and returns 1 on success or 0 on any exception. pIsUpdate builds an
    ''' UPDATE through TypeHelper from ParamList or the full field list. createduplicate inserts a
    ''' row from every field in the list, read by reflection. With neither flag set, an INSERT is
    ''' built through SQLNative from the columns named in ParamList. In all three cases the Finally
    ''' block recomputes actual hours for the current phase, and also for old_phase_id when it is
    ''' set and differs.
    ''' </summary>
    Public Function CreateUpdateTimeExpense(ByVal pIsUpdate As Boolean, Optional ByVal createduplicate As Boolean = False) As Int16
        Dim objDB As New SQLNative
        Dim sFields As New System.Text.StringBuilder

        Try
            Dim sSQL As String

            If pIsUpdate OrElse createduplicate Then
                Using cn = New SqlConnection(New SQLNative().ConnectionString)

                    Dim cmd As SqlCommand = cn.CreateCommand()
                    Dim fieldnames = " time_expense_id, ol_client_id, modified_by_id, created_by_id, user_id, phase_id, slip_date, slip_type_id, role_id, hours, rate_type_id, " & _
                    " charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable, flag_employee_reimbursable, task_id, task_percent_complete, project_id, job_code_id, create_date, modify_date, completion_image, bill_rate, total, total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, clc_project_name, clc_project_number, clc_invoice_number, invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, clc_time_hours, clc_time_total, clc_exp_total, clc_display_phasename, clc_display_jobcodename, clc_display_taskname, clc_completion_image, tax_method, clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, qblinkid, end_time_entry, start_time_entry, start_datetime, end_datetime"

                    cmd.Parameters.Clear()

                    If pIsUpdate = True Then
                        If ParamList IsNot Nothing AndAlso ParamList.Count > 0 Then
                            ' ParamList replaces the default list here, deduplicated with
                            ' Distinct, so an update touches only the named columns.
                            fieldnames = String.Join(",", ParamList.Cast(Of Object).Select(Function(Plst) Plst).Distinct.ToArray())
                        End If

                        TypeHelper.gf_InitilizeUpdateCommand(cmd, "time_expense", fieldnames, "time_expense_id", Me)

                    ElseIf createduplicate Then
                        ' Duplicate insert. For each name in the field list, the same-named
                        ' property is read by reflection, TypeHelper.gf_SetPrmSQlTypeAndValue sets
                        ' its SQL type and value, and an @name parameter is added. Names without a
                        ' matching property add no parameter. time_expense_id is taken from the
                        ' object as is, so it must already hold the id wanted for the new row.
                        Dim ptprops = Me.[GetType]()
                        Dim fieldNamesIncmd = fieldnames.Split(",")
                        Dim psqlDbType = SqlDbType.Variant
                        Dim pValue As Object = DBNull.Value
                        cmd.Parameters.Clear()
                        Dim prm As New System.Data.SqlClient.SqlParameter
                        Dim strParamNameList As String = ""
                        For Each strfieldname As String In fieldNamesIncmd
                            Dim pInfo As System.Reflection.PropertyInfo = ptprops.GetProperty(strfieldname.Trim)
                            If Not pInfo Is Nothing Then

                                psqlDbType = SqlDbType.Variant
                                ' Nothing becomes DBNull. A DateTime still at DateTime.MinValue,
                                ' such as an approved_date that was never set, is also sent as
                                ' NULL.
                                pValue = If(pInfo.GetValue(Me, Nothing), DBNull.Value)
                                TypeHelper.gf_SetPrmSQlTypeAndValue(Me, pInfo, psqlDbType, pValue)
                                If TypeOf pValue Is DateTime AndAlso CDate(pValue) = DateTime.MinValue Then pValue = DBNull.Value
                                prm = New System.Data.SqlClient.SqlParameter
                                prm.SqlDbType = psqlDbType
                                prm.ParameterName = "@" & strfieldname.Trim
                                prm.Value = pValue
                                cmd.Parameters.Add(prm)

                                strParamNameList &= prm.ParameterName & ","
                            End If
                        Next
                        ' Drops the trailing comma, so "@a,@b," becomes "@a,@b".
                        strParamNameList = If(strParamNameList.EndsWith(","), strParamNameList.Substring(0, strParamNameList.Length - 1), strParamNameList)
                        cmd.CommandText = "insert " & "into time_expense ( " & fieldnames & " ) values ( " & strParamNameList & " )"
                    End If

                    ' The command was created from cn, which is opened only here, after the
                    ' parameters are built.
                    If Not cmd.Connection.State = ConnectionState.Open Then
                        cmd.Connection.Open()
                    End If
                    ' An unset task_id is stored as NULL rather than as a Guid value.
                    If fieldnames.ToUpper().Contains("TASK_ID") Then
                        Dim tskid As Guid = cmd.Parameters("@task_id").Value
                        If tskid = Guid.Empty Then cmd.Parameters("@task_id").Value = DBNull.Value
                    End If

                    ' ClearAllPools empties every connection pool before each write; connections
                    ' still in use are discarded when they are returned.
                    SqlConnection.ClearAllPools()
                    cmd.ExecuteNonQuery()
                End Using
                Return 1
            Else

				' Plain insert, reached only when neither flag is set. Each block adds a parameter
				' and an @name entry only for columns in ParamList. time_expense_id is the only
				' entry appended without a leading comma, so it must be in ParamList; otherwise
				' the list starts with a comma.
				If Me.ParamList.Contains("time_expense_id") Then
					objDB.AddParameter("@time_expense_id", SqlDbType.UniqueIdentifier, Me.time_expense_id)
					If Not pIsUpdate Then
						sFields.Append("@time_expense_id")
					Else
						sFields.Append("time_expense_id = @time_expense_id")
					End If
				End If
				If Me.ParamList.Contains("ol_client_id") Then
					objDB.AddParameter("@ol_client_id", SqlDbType.Int, Me.ol_client_id)
					If Not pIsUpdate Then
						sFields.Append(", @ol_client_id")
					Else
						sFields.Append(",ol_client_id = @ol_client_id")
					End If
				End If
				If Me.ParamList.Contains("modified_by_id") Then
					objDB.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, Me.modified_by_id)
					If Not pIsUpdate Then
						sFields.Append(", @modified_by_id")
					Else
						sFields.Append(",modified_by_id =  @modified_by_id")
					End If
				End If
				If Me.ParamList.Contains("created_by_id") Then
					objDB.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, Me.created_by_id)
					If Not pIsUpdate Then
						sFields.Append(", @created_by_id")
					Else
						sFields.Append(", created_by_id = @created_by_id")
					End If
				End If
				If Me.ParamList.Contains("user_id") Then
					objDB.AddParameter("@user_id", SqlDbType.UniqueIdentifier, Me.user_id)
					If Not pIsUpdate Then
						sFields.Append(", @user_id")
					Else
						sFields.Append(",user_id= @user_id")
					End If
				End If
				If Me.ParamList.Contains("phase_id") Then
					objDB.AddParameter("@phase_id", SqlDbType.UniqueIdentifier, Me.phase_id)
					If Not pIsUpdate Then
						sFields.Append(", @phase_id")
					Else
						sFields.Append(",phase_id= @phase_id")
					End If
				End If
				If Me.ParamList.Contains("slip_date") Then
					objDB.AddParameter("@slip_date", SqlDbType.DateTime, Me.slip_date)
					If Not pIsUpdate Then
						sFields.Append(", @slip_date")
					Else
						sFields.Append(",slip_date= @slip_date")
					End If
				End If
				If Me.ParamList.Contains("slip_type_id") Then
					objDB.AddParameter("@slip_type_id", SqlDbType.Int, Me.slip_type_id)
					If Not pIsUpdate Then
						sFields.Append(", @slip_type_id")
					Else
						sFields.Append(",slip_type_id= @slip_type_id")
					End If
				End If
				If Me.ParamList.Contains("role_id") Then
					objDB.AddParameter("@role_id", SqlDbType.UniqueIdentifier, Me.role_id)
					If Not pIsUpdate Then
						sFields.Append(", @role_id")
					Else
						sFields.Append(",role_id= @role_id")
					End If
				End If
				If Me.ParamList.Contains("hours") Then
					objDB.AddParameter("@hours", SqlDbType.Float, Me.hours)
					If Not pIsUpdate Then
						sFields.Append(" ,@hours")
					Else
						sFields.Append(" ,hours=@hours")
					End If
				End If
				If Me.ParamList.Contains("rate_type_id") Then
					objDB.AddParameter("@rate_type_id", SqlDbType.Int, Me.rate_type_id)
					If Not pIsUpdate Then
						sFields.Append(", @rate_type_id")
					Else
						sFields.Append(", rate_type_id=@rate_type_id")
					End If
				End If
				If Me.ParamList.Contains("charge_status_id") Then
					objDB.AddParameter("@charge_status_id", SqlDbType.Int, Me.charge_status_id)
					If Not pIsUpdate Then
						sFields.Append(", @charge_status_id")
					Else
						sFields.Append(", charge_status_id=@charge_status_id")
					End If
				End If
				If Me.ParamList.Contains("description") Then
					objDB.AddParameter("@description", SqlDbType.NText, Me.description)
					If Not pIsUpdate Then
						sFields.Append(", @description")
					Else
						sFields.Append(",description= @description")
					End If
				End If
				If Me.ParamList.Contains("notes") Then
					objDB.AddParameter("@notes", SqlDbType.NText, Me.notes)
					If Not pIsUpdate Then
						sFields.Append(", @notes")
					Else
						sFields.Append(",notes= @notes")
					End If
				End If
				If Me.ParamList.Contains("tax1") Then
					objDB.AddParameter("@tax1", SqlDbType.Float, Me.tax1)
					If Not pIsUpdate Then
						sFields.Append(", @tax1")
					Else
						sFields.Append(",tax1= @tax1")
					End If
				End If
				If Me.ParamList.Contains("tax2") Then
					objDB.AddParameter("@tax2", SqlDbType.Float, Me.tax2)
					If Not pIsUpdate Then
						sFields.Append(", @tax2")
					Else
						sFields.Append(",tax2= @tax2")
					End If
				End If
				If Me.ParamList.Contains("tax_type_id") Then
					objDB.AddParameter("@tax_type_id", SqlDbType.Int, Me.tax_type_id)
					If Not pIsUpdate Then
						sFields.Append(", @tax_type_id")
					Else
						sFields.Append(",tax_type_id= @tax_type_id")
					End If
				End If
				If Me.ParamList.Contains("start_time") Then
					objDB.AddParameter("@start_time", SqlDbType.DateTime, Me.start_time)
					If Not pIsUpdate Then
						sFields.Append(", @start_time")
					Else
						sFields.Append(",start_time= @start_time")
					End If
				End If
				If Me.ParamList.Contains("end_time") Then
					objDB.AddParameter("@end_time", SqlDbType.DateTime, Me.end_time)
					If Not pIsUpdate Then
						sFields.Append(", @end_time")
					Else
						sFields.Append(",end_time= @end_time")
					End If
				End If
				If Me.ParamList.Contains("flag_markup") Then
					objDB.AddParameter("@flag_markup", SqlDbType.Int, Me.flag_markup)
					If Not pIsUpdate Then
						sFields.Append(", @flag_markup")
					Else
						sFields.Append(",flag_markup= @flag_markup")
					End If
				End If
				If Me.ParamList.Contains("markup") Then
					objDB.AddParameter("@markup", SqlDbType.Float, Me.markup)
					If Not pIsUpdate Then
						sFields.Append(", @markup")
					Else
						sFields.Append(",markup= @markup")
					End If
				End If
				If Me.ParamList.Contains("flag_reimbursable") Then
					objDB.AddParameter("@flag_reimbursable", SqlDbType.Int, flag_reimbursable)
					If Not pIsUpdate Then
						sFields.Append(", @flag_reimbursable")
					Else
						sFields.Append(", flag_reimbursable=@flag_reimbursable")
					End If
				End If
				If Me.ParamList.Contains("flag_employee_reimbursable") Then
					objDB.AddParameter("@flag_employee_reimbursable", SqlDbType.Int, Me.flag_employee_reimbursable)
					If Not pIsUpdate Then
						sFields.Append(", @flag_employee_reimbursable")
					Else
						sFields.Append(", flag_employee_reimbursable=@flag_employee_reimbursable")
					End If
				End If
				If Me.ParamList.Contains("task_id") Then
					objDB.AddParameter("@task_id", SqlDbType.UniqueIdentifier, Me.task_id)
					If Not pIsUpdate Then
						sFields.Append(", @task_id")
					Else
						sFields.Append(", task_id=@task_id")
					End If
				End If
                If Me.ParamList.Contains("task_percent_complete") Then
                    objDB.AddParameter("@task_percent_complete", SqlDbType.Float, Me.task_percent_complete)
                    If Not pIsUpdate Then
                        sFields.Append(", @task_percent_complete")
                    Else
                        sFields.Append(", task_percent_complete=@task_percent_complete")
                    End If
                End If
                If Me.ParamList.Contains("project_id") Then
					objDB.AddParameter("@project_id", SqlDbType.UniqueIdentifier, Me.project_id)
					If Not pIsUpdate Then
						sFields.Append(", @project_id")
					Else
						sFields.Append(",project_id= @project_id")
					End If
				End If
				If Me.ParamList.Contains("job_code_id") Then
					objDB.AddParameter("@job_code_id", SqlDbType.UniqueIdentifier, Me.job_code_id)
					If Not pIsUpdate Then
						sFields.Append(", @job_code_id")
					Else
						sFields.Append(", job_code_id=@job_code_id")
					End If
				End If
				If Me.ParamList.Contains("create_date") Then
					objDB.AddParameter("@create_date", SqlDbType.DateTime, Me.create_date)
					If Not pIsUpdate Then
						sFields.Append(", @create_date")
					Else
						sFields.Append(",create_date= @create_date")
					End If
				End If
                If Me.ParamList.Contains("modify_date") Then
                    objDB.AddParameter("@modify_date", SqlDbType.DateTime, Me.modify_date)
                    If Not pIsUpdate Then
                        sFields.Append(", @modify_date")
                    Else
                        sFields.Append(",modify_date= @modify_date")
                    End If
                End If

                If Me.ParamList.Contains("completion_image") Then
					objDB.AddParameter("@completion_image", SqlDbType.Text, Me.completion_image)
					If Not pIsUpdate Then
						sFields.Append(", @completion_image")
					Else
						sFields.Append(",completion_image= @completion_image")
					End If
				End If
				If Me.ParamList.Contains("bill_rate") Then
					objDB.AddParameter("@bill_rate", SqlDbType.Float, Me.bill_rate)
					If Not pIsUpdate Then
						sFields.Append(", @bill_rate")
					Else
						sFields.Append(",bill_rate= @bill_rate")
					End If
				End If
				If Me.ParamList.Contains("total") Then
					objDB.AddParameter("@total", SqlDbType.Float, Me.total)
					If Not pIsUpdate Then
						sFields.Append(", @total")
					Else
						sFields.Append(",total= @total")
					End If
				End If
				If Me.ParamList.Contains("total_with_tax") Then
					objDB.AddParameter("@total_with_tax", SqlDbType.Float, Me.total_with_tax)
					If Not pIsUpdate Then
						sFields.Append(", @total_with_tax")
					Else
						sFields.Append(", total_with_tax=@total_with_tax")
					End If
				End If
				If Me.ParamList.Contains("account_code_id") Then
					objDB.AddParameter("@account_code_id", SqlDbType.UniqueIdentifier, Me.account_code_id)
					If Not pIsUpdate Then
						sFields.Append(", @account_code_id")
					Else
						sFields.Append(", account_code_id=@account_code_id")
					End If
				End If
				If Me.ParamList.Contains("flag_approved") Then
					objDB.AddParameter("@flag_approved", SqlDbType.Int, Me.flag_approved)
					If Not pIsUpdate Then
						sFields.Append(", @flag_approved")
					Else
						sFields.Append(", flag_approved=@flag_approved")
					End If
				End If
				If Me.ParamList.Contains("approved_by_id") Then
					objDB.AddParameter("@approved_by_id", SqlDbType.UniqueIdentifier, Me.approved_by_id)
					If Not pIsUpdate Then
						sFields.Append(", @approved_by_id")
					Else
						sFields.Append(",approved_by_id= @approved_by_id")
					End If
				End If
				If Me.ParamList.Contains("approved_date") Then
					objDB.AddParameter("@approved_date", SqlDbType.DateTime, Me.approved_date)
					If Not pIsUpdate Then
						sFields.Append(", @approved_date")
					Else
						sFields.Append(",approved_date= @approved_date")
					End If
				End If
				If Me.ParamList.Contains("cost_rate") Then
					objDB.AddParameter("@cost_rate", SqlDbType.Float, Me.cost_rate)
					If Not pIsUpdate Then
						sFields.Append(", @cost_rate")
					Else
						sFields.Append(", cost_rate=@cost_rate")
					End If
				End If
				If Me.ParamList.Contains("clc_project_principle") Then
					objDB.AddParameter("@clc_project_principle", SqlDbType.Int, Me.clc_project_principle)
					If Not pIsUpdate Then
						sFields.Append(", @clc_project_principle")
					Else
						sFields.Append(",clc_project_principle= @clc_project_principle")
					End If
				End If
				If Me.ParamList.Contains("clc_project_status") Then
					objDB.AddParameter("@clc_project_status", SqlDbType.NText, Me.clc_project_status)
					If Not pIsUpdate Then
						sFields.Append(", @clc_project_status")
					Else
						sFields.Append(",clc_project_status= @clc_project_status")
					End If
				End If
				If Me.ParamList.Contains("clc_project_type") Then
					objDB.AddParameter("@clc_project_type", SqlDbType.Int, Me.clc_project_type)
					If Not pIsUpdate Then
						sFields.Append(", @clc_project_type")
					Else
						sFields.Append(", clc_project_type=@clc_project_type")
					End If
				End If
				If Me.ParamList.Contains("clc_project_name") Then
					objDB.AddParameter("@clc_project_name", SqlDbType.NText, Me.clc_project_name)
					If Not pIsUpdate Then
						sFields.Append(", @clc_project_name")
					Else
						sFields.Append(", clc_project_name=@clc_project_name")
					End If
				End If
				If Me.ParamList.Contains("clc_project_number") Then
					objDB.AddParameter("@clc_project_number", SqlDbType.NText, Me.clc_project_number)
					If Not pIsUpdate Then
						sFields.Append(", @clc_project_number")
					Else
						sFields.Append(", clc_project_number=@clc_project_number")
					End If
				End If
				If Me.ParamList.Contains("clc_invoice_number") Then
					objDB.AddParameter("@clc_invoice_number", SqlDbType.NText, Me.clc_invoice_number)
					If Not pIsUpdate Then
						sFields.Append(", @clc_invoice_number")
					Else
						sFields.Append(", clc_invoice_number=@clc_invoice_number")
					End If
				End If
				If Me.ParamList.Contains("invoice_id") Then
					objDB.AddParameter("@invoice_id", SqlDbType.UniqueIdentifier, Me.invoice_id)
					If Not pIsUpdate Then
						sFields.Append(", @invoice_id")
					Else
						sFields.Append(",invoice_id= @invoice_id")
					End If
				End If
				If Me.ParamList.Contains("clc_project_requires_approval") Then
					objDB.AddParameter("@clc_project_requires_approval", SqlDbType.Int, Me.clc_project_requires_approval)
					If Not pIsUpdate Then
						sFields.Append(", @clc_project_requires_approval")
					Else
						sFields.Append(",clc_project_requires_approval= @clc_project_requires_approval")
					End If
				End If
				If Me.ParamList.Contains("clc_total") Then
					objDB.AddParameter("@clc_total", SqlDbType.Float, Me.clc_total)
					If Not pIsUpdate Then
						sFields.Append(", @clc_total")
					Else
						sFields.Append(",clc_total= @clc_total")
					End If
				End If
				If Me.ParamList.Contains("clc_slip_code") Then
					objDB.AddParameter("@clc_slip_code", SqlDbType.NText, Me.clc_slip_code)
					If Not pIsUpdate Then
						sFields.Append(", @clc_slip_code")
					Else
						sFields.Append(",clc_slip_code= @clc_slip_code")
					End If
				End If
				If Me.ParamList.Contains("flag_tax1") Then
					objDB.AddParameter("@flag_tax1", SqlDbType.Int, Me.flag_tax1)
					If Not pIsUpdate Then
						sFields.Append(", @flag_tax1")
					Else
						sFields.Append(",flag_tax1= @flag_tax1")
					End If
				End If
				If Me.ParamList.Contains("flag_tax2") Then
					objDB.AddParameter("@flag_tax2", SqlDbType.Int, Me.flag_tax2)
					If Not pIsUpdate Then
						sFields.Append(", @flag_tax2")
					Else
						sFields.Append(", flag_tax2=@flag_tax2")
					End If
				End If
				If Me.ParamList.Contains("clc_time_hours") Then
					objDB.AddParameter("@clc_time_hours", SqlDbType.Float, Me.clc_time_hours)
					If Not pIsUpdate Then
						sFields.Append(", @clc_time_hours")
					Else
						sFields.Append(", clc_time_hours=@clc_time_hours")
					End If
				End If
				If Me.ParamList.Contains("clc_time_total") Then
					objDB.AddParameter("@clc_time_total", SqlDbType.Float, Me.clc_time_total)
					If Not pIsUpdate Then
						sFields.Append(", @clc_time_total")
					Else
						sFields.Append(",clc_time_total= @clc_time_total")
					End If
				End If
				If Me.ParamList.Contains("clc_exp_total") Then
					objDB.AddParameter("@clc_exp_total", SqlDbType.Float, Me.clc_exp_total)
					If Not pIsUpdate Then
						sFields.Append(", @clc_exp_total")
					Else
						sFields.Append(",clc_exp_total= @clc_exp_total")
					End If
				End If
				If Me.ParamList.Contains("clc_display_phasename") Then
					objDB.AddParameter("@clc_display_phasename", SqlDbType.NText, Me.clc_display_phasename)
					If Not pIsUpdate Then
						sFields.Append(", @clc_display_phasename")
					Else
						sFields.Append(", clc_display_phasename=@clc_display_phasename")
					End If
				End If
				If Me.ParamList.Contains("clc_display_jobcodename") Then
					objDB.AddParameter("@clc_display_jobcodename", SqlDbType.NText, Me.clc_display_jobcodename)
					If Not pIsUpdate Then
						sFields.Append(", @clc_display_jobcodename")
					Else
						sFields.Append(",clc_display_jobcodename= @clc_display_jobcodename")
					End If
				End If
				If Me.ParamList.Contains("clc_display_taskname") Then
					objDB.AddParameter("@clc_display_taskname", SqlDbType.NText, Me.clc_display_taskname)
					If Not pIsUpdate Then
						sFields.Append(", @clc_display_taskname")
					Else
						sFields.Append(",clc_display_taskname= @clc_display_taskname")
					End If
				End If
				If Me.ParamList.Contains("clc_completion_image") Then
					objDB.AddParameter("@clc_completion_image", SqlDbType.Text, Me.clc_completion_image)
					If Not pIsUpdate Then
						sFields.Append(", @clc_completion_image")
					Else
						sFields.Append(",clc_completion_image= @clc_completion_image")
					End If
				End If
				If Me.ParamList.Contains("tax_method") Then
					objDB.AddParameter("@tax_method", SqlDbType.Text, Me.tax_method)
					If Not pIsUpdate Then
						sFields.Append(", @tax_method")
					Else
						sFields.Append(",tax_method= @tax_method")
					End If
				End If
				If Me.ParamList.Contains("clc_display_user_name") Then
					objDB.AddParameter("@clc_display_user_name", SqlDbType.NText, Me.clc_display_user_name)
					If Not pIsUpdate Then
						sFields.Append(", @clc_display_user_name")
					Else
						sFields.Append(",clc_display_user_name= @clc_display_user_name")
					End If
				End If
				If Me.ParamList.Contains("clc_display_role_name") Then
					objDB.AddParameter("@clc_display_role_name", SqlDbType.NText, Me.clc_display_role_name)
					If Not pIsUpdate Then
						sFields.Append(", @clc_display_role_name")
					Else
						sFields.Append(",clc_display_role_name= @clc_display_role_name")
					End If
				End If
                If Me.ParamList.Contains("clc_display_slip_value") Then
                    objDB.AddParameter("@clc_display_slip_value", SqlDbType.NText, Me.clc_display_slip_value)
                    If Not pIsUpdate Then
                        sFields.Append(", @clc_display_slip_value")
                    Else
                        sFields.Append(",clc_display_slip_value= @clc_display_slip_value")
                    End If
                End If

				If Me.ParamList.Contains("flag_receipt") Then
					objDB.AddParameter("@flag_receipt", SqlDbType.Int, Me.flag_receipt)
					If Not pIsUpdate Then
						sFields.Append(", @flag_receipt")
					Else
						sFields.Append(",flag_receipt= @flag_receipt")
					End If
				End If
				If Me.ParamList.Contains("document_id") Then
					objDB.AddParameter("@document_id", SqlDbType.UniqueIdentifier, Me.document_id)
					If Not pIsUpdate Then
						sFields.Append(", @document_id")
					Else
						sFields.Append(",document_id= @document_id")
					End If
				End If
				If Me.ParamList.Contains("clc_display_receipt_attached") Then
					objDB.AddParameter("@clc_display_receipt_attached", SqlDbType.Text, Me.clc_display_receipt_attached)
					If Not pIsUpdate Then
						sFields.Append(", @clc_display_receipt_attached")
					Else
						sFields.Append(",clc_display_receipt_attached= @clc_display_receipt_attached")
					End If
				End If
				If Me.ParamList.Contains("flag_employee_paid_out") Then
					objDB.AddParameter("@flag_employee_paid_out", SqlDbType.Int, Me.flag_employee_paid_out)
					If Not pIsUpdate Then
						sFields.Append(", @flag_employee_paid_out")
					Else
						sFields.Append(", flag_employee_paid_out= @flag_employee_paid_out")
					End If
				End If
				If Me.ParamList.Contains("clc_exp_qty") Then
					objDB.AddParameter("@clc_exp_qty", SqlDbType.Int, Me.clc_exp_qty)
					If Not pIsUpdate Then
						sFields.Append(", @clc_exp_qty")
					Else
						sFields.Append(", clc_exp_qty= @clc_exp_qty")
					End If
				End If
				If Me.ParamList.Contains("invoiced_amount") Then
					objDB.AddParameter("@invoiced_amount", SqlDbType.Float, Me.invoiced_amount)
					If Not pIsUpdate Then
						sFields.Append(", @invoiced_amount")
					Else
						sFields.Append(",invoiced_amount= @invoiced_amount")
					End If
				End If
				If Me.ParamList.Contains("employee_role") Then
					objDB.AddParameter("@employee_role", SqlDbType.NText, Me.employee_role)
					If Not pIsUpdate Then
						sFields.Append(", @employee_role")
					Else
						sFields.Append(",employee_role= @employee_role")
					End If
				End If
				If Me.ParamList.Contains("qblinkid") Then
					objDB.AddParameter("@qblinkid", SqlDbType.NText, Me.qblinkid)
					If Not pIsUpdate Then
						sFields.Append(", @qblinkid")
					Else
						sFields.Append(",qblinkid= @qblinkid")
					End If
				End If
				If Me.ParamList.Contains("end_time_entry") Then
					objDB.AddParameter("@end_time_entry", SqlDbType.NText, Me.end_time_entry)
					If Not pIsUpdate Then
						sFields.Append(", @end_time_entry")
					Else
						sFields.Append(", end_time_entry=@end_time_entry")
					End If
				End If
				If Me.ParamList.Contains("start_time_entry") Then
					objDB.AddParameter("@start_time_entry", SqlDbType.NText, Me.start_time_entry)
					If Not pIsUpdate Then
						sFields.Append(", @start_time_entry")
					Else
						sFields.Append(",start_time_entry= @start_time_entry")
					End If
				End If
				If Me.ParamList.Contains("start_datetime") Then
					objDB.AddParameter("@start_datetime", SqlDbType.DateTime, Me.start_datetime)
					If Not pIsUpdate Then
						sFields.Append(", @start_datetime")
					Else
						sFields.Append(", start_datetime=@start_datetime")
					End If
				End If
				If Me.ParamList.Contains("end_datetime") Then
					objDB.AddParameter("@end_datetime", SqlDbType.DateTime, Me.end_datetime)
					If Not pIsUpdate Then
						sFields.Append(", @end_datetime")
					Else
						sFields.Append(",end_datetime= @end_datetime")
					End If
				End If

				' The column list is the parameter list with @ removed: "@time_expense_id, @hours"
				' gives "time_expense_id, hours".
				If Not pIsUpdate Then
					sSQL = String.Format("Insert Into time_expense ({0}) Values ({1})",
										 sFields.ToString.Replace("@", ""), _
										 sFields.ToString)
				Else
					sSQL = String.Format("Update time_expense Set {0} Where time_expense_id = @time_expense_id",
										 sFields.ToString)
				End If

				objDB.ExecuteSql(sSQL, True)
				' State becomes Old only after ExecuteSql returns without throwing.
				Me.State = BoState.Old
			End If

			Return 1
		Catch ex As Exception
			Return 0
		Finally
			' Runs on success and failure alike, so phase hours are recomputed even when the write
			' was rejected. The caller must set old_phase_id before a phase change for the old
			' phase to be refreshed.
			If Me.old_phase_id <> Guid.Empty AndAlso Me.old_phase_id <> Me.phase_id Then
				project_phase.gf_SetPhaseActualHours(Me.old_phase_id)
			End If
			project_phase.gf_SetPhaseActualHours(Me.phase_id)
		End Try
	End Function
	''' <summary>
	''' Deletes one slip. It reads the slip's project, phase and receipt columns, passes the project
	''' id and clc_display_receipt_attached to TEDetail.lf_DeleteRecipt, and then deletes the row by
	''' parameter. The Finally block recomputes the phase's actual hours, using Guid.Empty when the
	''' slip was not found. Exceptions are rethrown after the Finally block runs.
	''' </summary>
	Public Shared Sub DeleteTE(id As Guid)
        Dim phID As Guid
        Try
			
				Dim objDB As New SQLNative
            objDB.AddParameter("@time_expense_id", SqlDbType.UniqueIdentifier, id)
            ' If the receipt call throws, the row delete below never runs.
            Dim dtTe = TypeHelper.gf_GetDataTable("SELECT project_id,phase_id, isnull(flag_receipt,0) as flag_receipt,clc_display_receipt_attached from time_expense where time_expense_id='" & id.ToString() & "'")
            For Each row As DataRow In dtTe.Rows
                Guid.TryParse(row.Item("phase_id").ToString(), phID)
                TEDetail.lf_DeleteRecipt(row.Item("project_id").ToString(), row.Item("clc_display_receipt_attached").ToString(), False)
                Exit For
            Next
            objDB.ExecuteSql("Delete time_expense Where time_expense_id = @time_expense_id", True)
        Catch ex As Exception
            Throw
        Finally
            project_phase.gf_SetPhaseActualHours(phID)
        End Try

    End Sub

	''' <summary>
	''' Returns the slip as a one-row DataTable named Time_ExpenseDetail, or with no rows when the
	''' id is unknown. Left joins keep the slip even when its project, phase, job code, task, user
	''' or invoice row is gone, leaving those display columns null. The caller supplies the
	''' connection and an optional transaction; Fill opens a closed connection and closes it again.
	''' </summary>
	Public Shared Function gf_GetTimeExpenseDetail(_slipID As Guid, _con As SqlConnection, _trn As SqlTransaction) As DataTable
		Dim cmdAdmins As SqlCommand = _con.CreateCommand
		cmdAdmins.CommandText = "select time_expense_id, time_expense.ol_client_id, time_expense.modified_by_id, time_expense.created_by_id, user_table.user_id, time_expense.phase_id, " & _
								"slip_date, slip_type_id, role_id, hours, rate_type_id, " & _
								"   charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable,  " & _
								" flag_employee_reimbursable, task_id, task_percent_complete, time_expense.project_id, job_code_id, time_expense.create_date, time_expense.modify_date, completion_image, time_expense.bill_rate, total,  " & _
								"  total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, " & _
								"   p.project_name as clc_project_name, p.project_number as clc_project_number, invoice.invoice_number as clc_invoice_number, time_expense.invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, " & _
								"   clc_time_hours, clc_time_total, clc_exp_total, pp.phase_name as clc_display_phasename, pjc.job_code_name as clc_display_jobcodename , pt.task as  clc_display_taskname, clc_completion_image, " & _
								"   tax_method, user_table.clc_user_name as clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, " & _
								"   flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, time_expense.qblinkid, end_time_entry, start_time_entry, start_datetime,end_datetime,  " & _
								" p.project_name, p.project_number, p.flag_slip_approval, pp.flag_hourly_fee    from time_expense " & _
							   " left join project p on p.project_id=time_expense.project_id " & _
								"   left join project_phase pp on time_expense.phase_id=pp.project_phase_id " & _
								"   left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id " & _
								"   left join project_task pt on time_expense.task_id=pt.project_task_id " & _
								"   left join user_table  on time_expense.user_id=user_table.user_id " & _
								"   left join Invoice  on time_expense.invoice_id=Invoice.invoice_id " & _
								"   where time_expense_id = @time_expense_id"
		cmdAdmins.CommandType = CommandType.Text
		cmdAdmins.Transaction = _trn
		With cmdAdmins
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@time_expense_id", SqlDbType.UniqueIdentifier)).Value = _slipID

		End With

		Dim dtSlip = New DataTable("Time_ExpenseDetail"), adp = New SqlDataAdapter(cmdAdmins)
		adp.Fill(dtSlip)

		Return dtSlip
	End Function

	''' <summary>
	''' Reads one slip into a new Time_Expense through a DataReader. ExecuteReader needs _con
	''' already open, and a non-null _trn must belong to that connection. Each non-null column is
	''' copied, and null columns leave the field at its default. If no row matches, the empty object
	''' is returned; in either case State stays New.
	''' </summary>
	Public Shared Function gf_GetTimeExpenseObject(_slipID As Guid, _con As SqlConnection, _trn As SqlTransaction) As Time_Expense
		Dim cmdAdmins As SqlCommand = _con.CreateCommand
		cmdAdmins.CommandText = "select time_expense_id, time_expense.ol_client_id, time_expense.modified_by_id, time_expense.created_by_id, user_table.user_id, time_expense.phase_id, " & _
								"slip_date, slip_type_id, role_id, hours, rate_type_id, " & _
							   "   charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable,  " & _
								" flag_employee_reimbursable, task_id, task_percent_complete, time_expense.project_id, job_code_id, time_expense.create_date, time_expense.modify_date, completion_image, time_expense.bill_rate, total,  " & _
								"  total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, " & _
								"   p.project_name as clc_project_name, p.project_number as clc_project_number, invoice.invoice_number as clc_invoice_number, time_expense.invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, " & _
								"   clc_time_hours, clc_time_total, clc_exp_total, pp.phase_name as clc_display_phasename, pjc.job_code_name as clc_display_jobcodename , pt.task as  clc_display_taskname, clc_completion_image, " & _
								"   tax_method, user_table.clc_user_name as clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, " & _
								"   flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, time_expense.qblinkid, end_time_entry, start_time_entry, start_datetime,end_datetime,  " & _
								" p.project_name, p.project_number, p.flag_slip_approval, pp.flag_hourly_fee    from time_expense " & _
							   " left join project p on p.project_id=time_expense.project_id " & _
								"   left join project_phase pp on time_expense.phase_id=pp.project_phase_id " & _
								"   left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id " & _
								"   left join project_task pt on time_expense.task_id=pt.project_task_id " & _
								"   left join user_table  on time_expense.user_id=user_table.user_id " & _
								"   left join Invoice  on time_expense.invoice_id=Invoice.invoice_id " & _
								"   where time_expense_id = @time_expense_id"
		cmdAdmins.CommandType = CommandType.Text
		cmdAdmins.Transaction = _trn
		With cmdAdmins
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@time_expense_id", SqlDbType.UniqueIdentifier)).Value = _slipID
		End With
		Dim o As New Time_Expense
		Dim rdrAdmin As SqlDataReader = cmdAdmins.ExecuteReader()
		If rdrAdmin.HasRows Then
			While rdrAdmin.Read
				' Each assignment is a late-bound conversion from the reader's Object value to the
				' property's type.
				If Not Convert.IsDBNull(rdrAdmin("time_expense_id")) Then
					o.time_expense_id = rdrAdmin("time_expense_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("ol_client_id")) Then
					o.ol_client_id = rdrAdmin("ol_client_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("modified_by_id")) Then
					o.modified_by_id = rdrAdmin("modified_by_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("created_by_id")) Then
					o.created_by_id = rdrAdmin("created_by_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("user_id")) Then
					o.user_id = rdrAdmin("user_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("phase_id")) Then
					o.phase_id = rdrAdmin("phase_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("slip_date")) Then
					o.slip_date = rdrAdmin("slip_date")
				End If
				If Not Convert.IsDBNull(rdrAdmin("slip_type_id")) Then
					o.slip_type_id = rdrAdmin("slip_type_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("role_id")) Then
					o.role_id = rdrAdmin("role_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("hours")) Then
					o.hours = rdrAdmin("hours")
				End If
				If Not Convert.IsDBNull(rdrAdmin("rate_type_id")) Then
					o.rate_type_id = rdrAdmin("rate_type_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("charge_status_id")) Then
					o.charge_status_id = rdrAdmin("charge_status_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("description")) Then
					o.description = rdrAdmin("description")
				End If
				If Not Convert.IsDBNull(rdrAdmin("notes")) Then
					o.notes = rdrAdmin("notes")
				End If
				If Not Convert.IsDBNull(rdrAdmin("tax1")) Then
					o.tax1 = rdrAdmin("tax1")
				End If
				If Not Convert.IsDBNull(rdrAdmin("tax2")) Then
					o.tax2 = rdrAdmin("tax2")
				End If
				If Not Convert.IsDBNull(rdrAdmin("tax_type_id")) Then
					o.tax_type_id = rdrAdmin("tax_type_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("start_time")) Then
					o.start_time = rdrAdmin("start_time")
				End If
				If Not Convert.IsDBNull(rdrAdmin("end_time")) Then
					o.end_time = rdrAdmin("end_time")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_markup")) Then
					o.flag_markup = rdrAdmin("flag_markup")
				End If
				If Not Convert.IsDBNull(rdrAdmin("markup")) Then
					o.markup = rdrAdmin("markup")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_reimbursable")) Then
					o.flag_reimbursable = rdrAdmin("flag_reimbursable")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_employee_reimbursable")) Then
					o.flag_employee_reimbursable = rdrAdmin("flag_employee_reimbursable")
				End If
				If Not Convert.IsDBNull(rdrAdmin("task_id")) Then
					o.task_id = rdrAdmin("task_id")
				End If
                If Not Convert.IsDBNull(rdrAdmin("task_percent_complete")) Then
                    o.task_percent_complete = rdrAdmin("task_percent_complete")
                End If
                If Not Convert.IsDBNull(rdrAdmin("project_id")) Then
					o.project_id = rdrAdmin("project_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("job_code_id")) Then
					o.job_code_id = rdrAdmin("job_code_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("create_date")) Then
					o.create_date = rdrAdmin("create_date")
				End If
				If Not Convert.IsDBNull(rdrAdmin("modify_date")) Then
					o.modify_date = rdrAdmin("modify_date")
				End If
				If Not Convert.IsDBNull(rdrAdmin("completion_image")) Then
					o.completion_image = rdrAdmin("completion_image")
				End If
				If Not Convert.IsDBNull(rdrAdmin("bill_rate")) Then
					o.bill_rate = rdrAdmin("bill_rate")
				End If
				If Not Convert.IsDBNull(rdrAdmin("total")) Then
					o.total = rdrAdmin("total")
				End If
				If Not Convert.IsDBNull(rdrAdmin("total_with_tax")) Then
					o.total_with_tax = rdrAdmin("total_with_tax")
				End If
				If Not Convert.IsDBNull(rdrAdmin("account_code_id")) Then
					o.account_code_id = rdrAdmin("account_code_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_approved")) Then
					o.flag_approved = rdrAdmin("flag_approved")
				End If
				If Not Convert.IsDBNull(rdrAdmin("approved_by_id")) Then
					o.approved_by_id = rdrAdmin("approved_by_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("approved_date")) Then
					o.approved_date = rdrAdmin("approved_date")
				End If
				If Not Convert.IsDBNull(rdrAdmin("cost_rate")) Then
					o.cost_rate = rdrAdmin("cost_rate")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_project_principle")) Then
					o.clc_project_principle = rdrAdmin("clc_project_principle")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_project_status")) Then
					o.clc_project_status = rdrAdmin("clc_project_status")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_project_type")) Then
					o.clc_project_type = rdrAdmin("clc_project_type")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_project_name")) Then
					o.clc_project_name = rdrAdmin("clc_project_name")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_project_number")) Then
					o.clc_project_number = rdrAdmin("clc_project_number")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_invoice_number")) Then
					o.clc_invoice_number = rdrAdmin("clc_invoice_number")
				End If
				If Not Convert.IsDBNull(rdrAdmin("invoice_id")) Then
					o.invoice_id = rdrAdmin("invoice_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_project_requires_approval")) Then
					o.clc_project_requires_approval = rdrAdmin("clc_project_requires_approval")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_total")) Then
					o.clc_total = rdrAdmin("clc_total")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_slip_code")) Then
					o.clc_slip_code = rdrAdmin("clc_slip_code")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_tax1")) Then
					o.flag_tax1 = rdrAdmin("flag_tax1")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_tax2")) Then
					o.flag_tax2 = rdrAdmin("flag_tax2")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_time_hours")) Then
					o.clc_time_hours = rdrAdmin("clc_time_hours")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_time_total")) Then
					o.clc_time_total = rdrAdmin("clc_time_total")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_exp_total")) Then
					o.clc_exp_total = rdrAdmin("clc_exp_total")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_display_phasename")) Then
					o.clc_display_phasename = rdrAdmin("clc_display_phasename")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_display_jobcodename")) Then
					o.clc_display_jobcodename = rdrAdmin("clc_display_jobcodename")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_display_taskname")) Then
					o.clc_display_taskname = rdrAdmin("clc_display_taskname")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_completion_image")) Then
					o.clc_completion_image = rdrAdmin("clc_completion_image")
				End If
				If Not Convert.IsDBNull(rdrAdmin("tax_method")) Then
					o.tax_method = rdrAdmin("tax_method")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_display_user_name")) Then
					o.clc_display_user_name = rdrAdmin("clc_display_user_name")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_display_role_name")) Then
					o.clc_display_role_name = rdrAdmin("clc_display_role_name")
				End If
                If Not Convert.IsDBNull(rdrAdmin("clc_display_slip_value")) Then
                    o.clc_display_slip_value = rdrAdmin("clc_display_slip_value")
                End If
               
                If Not Convert.IsDBNull(rdrAdmin("flag_receipt")) Then
					o.flag_receipt = rdrAdmin("flag_receipt")
				End If
				If Not Convert.IsDBNull(rdrAdmin("document_id")) Then
					o.document_id = rdrAdmin("document_id")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_display_receipt_attached")) Then
					o.clc_display_receipt_attached = rdrAdmin("clc_display_receipt_attached")
				End If
				If Not Convert.IsDBNull(rdrAdmin("flag_employee_paid_out")) Then
					o.flag_employee_paid_out = rdrAdmin("flag_employee_paid_out")
				End If
				If Not Convert.IsDBNull(rdrAdmin("clc_exp_qty")) Then
					o.clc_exp_qty = rdrAdmin("clc_exp_qty")
				End If
                If Not Convert.IsDBNull(rdrAdmin("invoiced_amount")) Then
                    o.invoiced_amount = rdrAdmin("invoiced_amount")
                End If
                If Not Convert.IsDBNull(rdrAdmin("employee_role")) Then
                    o.employee_role = rdrAdmin("employee_role")
                End If
                If Not Convert.IsDBNull(rdrAdmin("qblinkid")) Then
                    o.qblinkid = rdrAdmin("qblinkid")
                End If
                If Not Convert.IsDBNull(rdrAdmin("end_time_entry")) Then
					o.end_time_entry = rdrAdmin("end_time_entry")
				End If
				If Not Convert.IsDBNull(rdrAdmin("start_time_entry")) Then
					o.start_time_entry = rdrAdmin("start_time_entry")
				End If
				If Not Convert.IsDBNull(rdrAdmin("start_datetime")) Then
					o.start_datetime = rdrAdmin("start_datetime")
				End If
				If Not Convert.IsDBNull(rdrAdmin("end_datetime")) Then
					o.end_datetime = rdrAdmin("end_datetime")
				End If
                ' flag_hourly_fee comes from the joined phase, so it holds the phase's setting
                ' rather than a slip column.
                If Not Convert.IsDBNull(rdrAdmin("flag_hourly_fee")) Then
                    o.flag_hourly_fee = rdrAdmin("flag_hourly_fee")
                End If
            End While
		End If
		Return o
	End Function
	''' <summary>
	''' Returns the latest slip created by the user, in a table named T_EDetail, with all raw
	''' time_expense columns and no joins. It filters on created_by_id, unlike gf_GetUserLastTESlip,
	''' which filters on user_id.
	''' </summary>
	Public Shared Function gf_GetUserLastTEDetail(_userid As Guid) As DataTable
		Using conRead = New SqlConnection(New SQLNative().ConnectionString)
			Dim cmdDetail = conRead.CreateCommand
			If Not conRead.State = ConnectionState.Open Then
				conRead.Open()
			End If
			cmdDetail.CommandText = "select top(1)* from time_expense Where created_by_id = @user_id order by create_date desc"
			cmdDetail.CommandType = CommandType.Text
			cmdDetail.Transaction = Nothing
			With cmdDetail
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = _userid
			End With
			Dim dtTEDetail = New DataTable("T_EDetail"), adp = New SqlDataAdapter(cmdDetail)
			adp.Fill(dtTEDetail)
			Return dtTEDetail

		End Using
	End Function

	''' <summary>
	''' Returns tHours and the phase's budget_hours. tHours is the sum of hours of time slips
	''' (slip_type_id 1, fixed in the SQL) posted to the phase under its joined job codes. Hours
	''' count only for job codes whose flag_cap is not 0. Example: a capped code with 10 hours and
	''' an uncapped one with 5 hours, on a 40-hour phase, give tHours 10 and budget_hours 40. A
	''' phase with no joined job codes returns no rows.
	''' </summary>
	Public Shared Function gf_GetHoursRemaining(phaseid As Guid, sliptypeid As Int16, _con As SqlConnection, _trn As SqlTransaction) As DataTable
		Dim cmdAdmins As SqlCommand = _con.CreateCommand
		cmdAdmins.CommandText = " SELECT 	ISNULL(SUM(CASE WHEN pjc.flag_cap= 0 THEN 0 ELSE te.hours END), 0) as tHours, isnull(p.budget_hours,0) as budget_hours " & _
                                "    FROM    project_phase p INNER JOIN project_phase_job_code PPJC ON p.project_phase_id = PPJC.project_phase_id" & _
                                "    INNER JOIN project_job_code PJC ON ppjc.project_job_code_id  = PJC.project_job_code_id" & _
                                "    LEFT JOIN time_expense TE ON PJC.project_job_code_id = te.job_code_id AND p.project_phase_id = te.phase_id AND slip_type_id =1 " & _
                                " WHERE p.project_phase_id = @phase_id  " & _
                                " Group BY  " & _
                                " p.budget_hours"

		cmdAdmins.CommandType = CommandType.Text
		cmdAdmins.Transaction = _trn
		With cmdAdmins
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid
			.Parameters.Add(New SqlParameter("@slip_type_id", SqlDbType.Int)).Value = sliptypeid

		End With

		Dim dttHours = New DataTable("Remaining"), adp = New SqlDataAdapter(cmdAdmins)
		adp.Fill(dttHours)

		Return dttHours
    End Function
    Public Structure TEPrjPhCollecton
        Public projectIDs As String
        Public phaseIDs As String
        Public jobcodeIDs As String
    End Structure
	''' <summary>
	''' Selects the branch taken in gf_Update; the explicit values keep each member's number fixed.
	''' </summary>
	Public Enum UpdateType
		PROJECT = 0
		PHASE = 1
		JOBCODE = 2
		BOTHPHJB = 3
		BILL = 4
		UNBILL = 5
		APPROVE = 6
		UNAPPROVE = 7
		BILLRATE = 8 'Code added for update bill rate of seleted slips
		COSTRATE = 9
		CHARGESTATUS = 10
		REIMBURSABLE = 11
		NONREIMBURSABLE = 12
		EMP_REIMBURSABLE = 13
		EMP_NONRREIMBURSABLE = 14
		EMP_PAIDOUT = 15
		EMP_NOTPAIDOUT = 16
        APPLYMARKUP = 17
        REMOVEMARKUP = 18
        Role = 19
    End Enum
    ''' <summary>
    ''' Carries the new values for gf_Update, and which fields matter depends on the UpdateType.
    ''' PROJECT reads NewProjectID; PHASE reads NewPhaseID and NewPhaseName; JOBCODE reads
    ''' NewJobCodeID and NewJobCodeName; BOTHPHJB reads both pairs. BILL reads NewID and NewValue as
    ''' invoice id and number. CHARGESTATUS reads NewValue as the status, COSTRATE reads it as a
    ''' number, and Role reads NewRoleID with NewEmployee_Role. updateBillRate also reads NewValue
    ''' as an account code id.
    ''' </summary>
    Public Structure UpdateParamValue
        Public NewProjectID As Guid
		Public NewPhaseID As Guid
		Public NewJobCodeID As Guid
		Public NewPhaseName As String
		Public NewJobCodeName As String
		Public NewID As Guid
        Public NewValue As String
        Public NewRoleID As Guid
        Public NewEmployee_Role As String
    End Structure
End Class 'Time_Expense

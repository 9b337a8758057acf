' Maps one row of the user_table database table onto private fields and moves it between those
' fields and SQL Server through ADO.NET. Callers create an instance, assign only the properties
' they want stored, and then call Insert_users to add a row or Update_users to change the row
' whose user_id is given. In both methods a field is copied into the row only when it holds a
' value, so unassigned fields contribute nothing. Both methods use the SqlConnection kept in the
' web session under "cnGlobal", and each call replaces the shared adapter, data set and command
' builder. Delete_users flags a row as deleted with a direct UPDATE statement, and the shared
' gf_GetUserDetail reads one row into a DataTable over a connection of its own.
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' An instance holds pending column values for a single user row and does not clear them after
''' Insert_users or Update_users, so calling a write method again on the same instance sends the
''' same values again unless properties are changed first.
''' </summary>
Public Class users
    ''' <summary>
    ''' Working copy of the rows loaded by the last Insert_users or Update_users call; each of those
    ''' calls replaces it with a new DataSet, so it never carries rows over from an earlier call.
    ''' </summary>
    Private _ds_users As DataSet
    ''' <summary>
    ''' Adapter whose SELECT text decides both which rows are loaded and, through _cmdBuilder, which
    ''' table and columns the generated INSERT or UPDATE address.
    ''' </summary>
    Private _da_users As SqlDataAdapter
    ''' <summary>
    ''' Created after each Fill and bound to _da_users; it derives the INSERT and UPDATE statements
    ''' that _da_users.Update sends, working from the adapter's SELECT text.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Guid fields have no separate unset state: the write methods compare them with Nothing, which
    ''' for a Guid means its default value, and skip the column when they are equal.
    ''' </summary>
    Private _user_id As Guid
    Private _user_logon As String
    Private _initials As String
    Private _contact_id As Guid
    ''' <summary>
    ''' Nullable so that "never assigned" can be told apart from 0. The write methods test these
    ''' fields with IsNot Nothing, so is_active = 0 is written while an unassigned is_active is
    ''' skipped.
    ''' </summary>
    Private _is_active As Integer?
    Private _comments As String
    Private _user_password As String
    Private _calendar_set_assigned As Integer?
    ''' <summary>
    ''' Dates are nullable for the same reason, even though the create_date and modify_date
    ''' properties expose plain Date.
    ''' </summary>
    Private _create_date As DateTime?
    Private _modify_date As DateTime?
    Private _calendar_view As String
    Private _custom_security_options As Integer?
    Private _help_web_option As String
    Private _nSlip As String
    Private _principal_flag As Integer?
    Private _privilege As String
    Private _project_default As String
    Private _simple_help_flag As Integer?
    Private _skype_default_option As Integer?
    Private _slip_date_default As String
    Private _slip_employee_default As String
    Private _status As String
    Private _time_slip_type_default As String
    ''' <summary>
    ''' Unlike the other Guid fields this one is nullable, so the write methods test it with IsNot
    ''' Nothing rather than by comparing it with the default Guid.
    ''' </summary>
    Private _web_map_url_id As Guid?
    Private _security_group_id As Guid
    Private _color As String
    Private _ol_client_id As Integer?
    Private _clc_user_name As String
    Private _modified_by_id As Guid
    Private _created_by_id As Guid
    Private _is_deleted As Integer?
    Private _user_sync_options_id As Guid
    Private _user_hr_id As Guid
    Private _home_screen_id As Guid
    Private _clc_lastwk_billable_hrs As Double?
    Private _clc_lastwk_efficiency As Double?
    Private _clc_lastyr_billable_hrs As Double?
    Private _clc_lastyr_efficiency As Double?
    Private _chart_filter_restriction As Integer?
    Private _window_height As Integer?
    Private _window_width As Integer?
    Private _window_x As Integer?
    Private _window_y As Integer?
    Private _tab_number As Integer?
    Private _flag_show_on_eff_report As Integer?
    Private _clc_below_eff_target As Integer?
    Private _qblinkid As String
    Private _cache_serialized As String
    Private _is_licensed As Integer?
    Private _time_project_vl_format As Integer?
    Private _flag_update_check As Integer?
    Private _todo_look_ahead As Integer?
    ''' <summary>
    ''' The only field whose property exposes the nullable type itself, so callers can read it while
    ''' unset and can assign Nothing. fpSetVariableToNothing does not list it, but a new instance
    ''' already starts with it empty.
    ''' </summary>
    Private _flag_maintain_state As Byte?

#Region "Properties"
    Public Property user_id As Guid
        Get
            Return _user_id
        End Get
        Set(value As Guid)
            _user_id = value
        End Set
    End Property
    ''' <summary>
    ''' String properties store the value exactly as given. The write methods test strings with
    ''' &lt;&gt; Nothing, and under VB string comparison an empty string equals Nothing, so
    ''' assigning "" leaves the column unwritten, the same as never assigning it.
    ''' </summary>
    Public Property user_logon As String
        Get
            Return _user_logon
        End Get
        Set(value As String)
            _user_logon = value
        End Set
    End Property
    Public Property initials As String
        Get
            Return _initials
        End Get
        Set(value As String)
            _initials = value
        End Set
    End Property
    ''' <summary>
    ''' Guid properties sit on non-nullable fields, so assigning the default Guid cannot be told
    ''' apart from never assigning one, and the column is then left unwritten.
    ''' </summary>
    Public Property contact_id As Guid
        Get
            Return _contact_id
        End Get
        Set(value As Guid)
            _contact_id = value
        End Set
    End Property
    ''' <summary>
    ''' The getter narrows the nullable field to Integer, which throws InvalidOperationException
    ''' while no value has been set. The setter always stores a value, so once a value is assigned
    ''' here the column is written by the next Insert_users or Update_users.
    ''' </summary>
    Public Property is_active As Integer
        Get
            Return _is_active
        End Get
        Set(value As Integer)
            _is_active = value
        End Set
    End Property
    Public Property comments As String
        Get
            Return _comments
        End Get
        Set(value As String)
            _comments = value
        End Set
    End Property
    Public Property user_password As String
        Get
            Return _user_password
        End Get
        Set(value As String)
            _user_password = value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as is_active: read it only after a value has been assigned. Any Integer assigned
    ''' here, 0 included, will be written.
    ''' </summary>
    Public Property calendar_set_assigned As Integer
        Get
            Return _calendar_set_assigned
        End Get
        Set(value As Integer)
            _calendar_set_assigned = value
        End Set
    End Property
    ''' <summary>
    ''' Reading an unset date throws during the nullable-to-Date conversion. Assigning any Date,
    ''' including Date's default value, makes the column be written, because the field is tested
    ''' with IsNot Nothing.
    ''' </summary>
    Public Property create_date As Date
        Get
            Return _create_date
        End Get
        Set(value As Date)
            _create_date = value
        End Set
    End Property
    Public Property modify_date As Date
        Get
            Return _modify_date
        End Get
        Set(value As Date)
            _modify_date = value
        End Set
    End Property
    Public Property calendar_view As String
        Get
            Return _calendar_view
        End Get
        Set(value As String)
            _calendar_view = value
        End Set
    End Property
    Public Property custom_security_options As Integer
        Get
            Return _custom_security_options
        End Get
        Set(value As Integer)
            _custom_security_options = value
        End Set
    End Property
    Public Property help_web_option As String
        Get
            Return _help_web_option
        End Get
        Set(value As String)
            _help_web_option = value
        End Set
    End Property
    Public Property nSlip As String
        Get
            Return _nSlip
        End Get
        Set(value As String)
            _nSlip = value
        End Set
    End Property
    Public Property principal_flag As Integer
        Get
            Return _principal_flag
        End Get
        Set(value As Integer)
            _principal_flag = value
        End Set
    End Property
    Public Property privilege As String
        Get
            Return _privilege
        End Get
        Set(value As String)
            _privilege = value
        End Set
    End Property
    Public Property project_default As String
        Get
            Return _project_default
        End Get
        Set(value As String)
            _project_default = value
        End Set
    End Property
    Public Property simple_help_flag As Integer
        Get
            Return _simple_help_flag
        End Get
        Set(value As Integer)
            _simple_help_flag = value
        End Set
    End Property
    Public Property skype_default_option As Integer
        Get
            Return _skype_default_option
        End Get
        Set(value As Integer)
            _skype_default_option = value
        End Set
    End Property
    Public Property slip_date_default As String
        Get
            Return _slip_date_default
        End Get
        Set(value As String)
            _slip_date_default = value
        End Set
    End Property
    Public Property slip_employee_default As String
        Get
            Return _slip_employee_default
        End Get
        Set(value As String)
            _slip_employee_default = value
        End Set
    End Property
    Public Property status As String
        Get
            Return _status
        End Get
        Set(value As String)
            _status = value
        End Set
    End Property
    Public Property time_slip_type_default As String
        Get
            Return _time_slip_type_default
        End Get
        Set(value As String)
            _time_slip_type_default = value
        End Set
    End Property
    ''' <summary>
    ''' A plain Guid over a nullable field. Reading it before an assignment throws, and any Guid
    ''' assigned here is written, including the default one that the other Guid properties treat as
    ''' unset.
    ''' </summary>
    Public Property web_map_url_id As Guid
        Get
            Return _web_map_url_id
        End Get
        Set(value As Guid)
            _web_map_url_id = value
        End Set
    End Property
    Public Property security_group_id As Guid
        Get
            Return _security_group_id
        End Get
        Set(value As Guid)
            _security_group_id = value
        End Set
    End Property
    Public Property color As String
        Get
            Return _color
        End Get
        Set(value As String)
            _color = value
        End Set
    End Property
    Public Property ol_client_id As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
    Public Property clc_user_name As String
        Get
            Return _clc_user_name
        End Get
        Set(value As String)
            _clc_user_name = value
        End Set
    End Property
    Public Property modified_by_id As Guid
        Get
            Return _modified_by_id
        End Get
        Set(value As Guid)
            _modified_by_id = value
        End Set
    End Property
    Public Property created_by_id As Guid
        Get
            Return _created_by_id
        End Get
        Set(value As Guid)
            _created_by_id = value
        End Set
    End Property
    Public Property is_deleted As Integer
        Get
            Return _is_deleted
        End Get
        Set(value As Integer)
            _is_deleted = value
        End Set
    End Property
    Public Property user_sync_options_id As Guid
        Get
            Return _user_sync_options_id
        End Get
        Set(value As Guid)
            _user_sync_options_id = value
        End Set
    End Property
    Public Property user_hr_id As Guid
        Get
            Return _user_hr_id
        End Get
        Set(value As Guid)
            _user_hr_id = value
        End Set
    End Property
    Public Property home_screen_id As Guid
        Get
            Return _home_screen_id
        End Get
        Set(value As Guid)
            _home_screen_id = value
        End Set
    End Property
    ''' <summary>
    ''' Double values follow the nullable rule: an assigned 0.0 is written, while a value that was
    ''' never assigned is skipped.
    ''' </summary>
    Public Property clc_lastwk_billable_hrs As Double
        Get
            Return _clc_lastwk_billable_hrs
        End Get
        Set(value As Double)
            _clc_lastwk_billable_hrs = value
        End Set
    End Property
    Public Property clc_lastwk_efficiency As Double
        Get
            Return _clc_lastwk_efficiency
        End Get
        Set(value As Double)
            _clc_lastwk_efficiency = value
        End Set
    End Property
    Public Property clc_lastyr_billable_hrs As Double
        Get
            Return _clc_lastyr_billable_hrs
        End Get
        Set(value As Double)
            _clc_lastyr_billable_hrs = value
        End Set
    End Property
    Public Property clc_lastyr_efficiency As Double
        Get
            Return _clc_lastyr_efficiency
        End Get
        Set(value As Double)
            _clc_lastyr_efficiency = value
        End Set
    End Property
    Public Property chart_filter_restriction As Integer
        Get
            Return _chart_filter_restriction
        End Get
        Set(value As Integer)
            _chart_filter_restriction = value
        End Set
    End Property
    Public Property window_height As Integer
        Get
            Return _window_height
        End Get
        Set(value As Integer)
            _window_height = value
        End Set
    End Property
    Public Property window_width As Integer
        Get
            Return _window_width
        End Get
        Set(value As Integer)
            _window_width = value
        End Set
    End Property
    Public Property window_x As Integer
        Get
            Return _window_x
        End Get
        Set(value As Integer)
            _window_x = value
        End Set
    End Property
    Public Property window_y As Integer
        Get
            Return _window_y
        End Get
        Set(value As Integer)
            _window_y = value
        End Set
    End Property
    Public Property tab_number As Integer
        Get
            Return _tab_number
        End Get
        Set(value As Integer)
            _tab_number = value
        End Set
    End Property
    Public Property flag_show_on_eff_report As Integer
        Get
            Return _flag_show_on_eff_report
        End Get
        Set(value As Integer)
            _flag_show_on_eff_report = value
        End Set
    End Property
    Public Property clc_below_eff_target As Integer
        Get
            Return _clc_below_eff_target
        End Get
        Set(value As Integer)
            _clc_below_eff_target = value
        End Set
    End Property
    Public Property qblinkid As String
        Get
            Return _qblinkid
        End Get
        Set(value As String)
            _qblinkid = value
        End Set
    End Property
    Public Property cache_serialized As String
        Get
            Return _cache_serialized
        End Get
        Set(value As String)
            _cache_serialized = value
        End Set
    End Property
    Public Property is_licensed As Integer
        Get
            Return _is_licensed
        End Get
        Set(value As Integer)
            _is_licensed = value
        End Set
    End Property
    Public Property time_project_vl_format As Integer
        Get
            Return _time_project_vl_format
        End Get
        Set(value As Integer)
            _time_project_vl_format = value
        End Set
    End Property
    Public Property flag_update_check As Integer
        Get
            Return _flag_update_check
        End Get
        Set(value As Integer)
            _flag_update_check = value
        End Set
    End Property
    Public Property todo_look_ahead As Integer
        Get
            Return _todo_look_ahead
        End Get
        Set(value As Integer)
            _todo_look_ahead = value
        End Set
    End Property
    ''' <summary>
    ''' Because the property type is Byte?, assigning Nothing here returns the column to the unset
    ''' state, and the write methods then leave that column alone.
    ''' </summary>
    Public Property flag_maintain_state As Byte?
        Get
            Return _flag_maintain_state
        End Get
        Set(value As Byte?)
            _flag_maintain_state = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Starts every field in its unset form, so a fresh instance contributes no column values until
    ''' properties are assigned.
    ''' </summary>
    Public Sub New()
        Me.fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' Returns each listed field to its unset form: null for strings and nullable fields, and the
    ''' type's default for Guid fields. This matches what the write methods treat as unset.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _user_id = Nothing
        _user_logon = Nothing
        _initials = Nothing
        _contact_id = Nothing
        _is_active = Nothing
        _comments = Nothing
        _user_password = Nothing
        _calendar_set_assigned = Nothing
        _create_date = Nothing
        _modify_date = Nothing
        _calendar_view = Nothing
        _custom_security_options = Nothing
        _help_web_option = Nothing
        _nSlip = Nothing
        _principal_flag = Nothing
        _privilege = Nothing
        _project_default = Nothing
        _simple_help_flag = Nothing
        _skype_default_option = Nothing
        _slip_date_default = Nothing
        _slip_employee_default = Nothing
        _status = Nothing
        _time_slip_type_default = Nothing
        _web_map_url_id = Nothing
        _security_group_id = Nothing
        _color = Nothing
        _ol_client_id = Nothing
        _clc_user_name = Nothing
        _modified_by_id = Nothing
        _created_by_id = Nothing
        _is_deleted = Nothing
        _user_sync_options_id = Nothing
        _user_hr_id = Nothing
        _home_screen_id = Nothing
        _clc_lastwk_billable_hrs = Nothing
        _clc_lastwk_efficiency = Nothing
        _clc_lastyr_billable_hrs = Nothing
        _clc_lastyr_efficiency = Nothing
        _chart_filter_restriction = Nothing
        _window_height = Nothing
        _window_width = Nothing
        _window_x = Nothing
        _window_y = Nothing
        _tab_number = Nothing
        _flag_show_on_eff_report = Nothing
        _clc_below_eff_target = Nothing
        _qblinkid = Nothing
        _cache_serialized = Nothing
        _is_licensed = Nothing
        _time_project_vl_format = Nothing
        _flag_update_check = Nothing
        _todo_look_ahead = Nothing
    End Sub

    ''' <summary>
    ''' Adds one row built from the fields that hold values and returns True once the adapter's
    ''' Update has finished. Database and conversion errors are not caught here, so they reach the
    ''' caller as exceptions, not as a False result.
    ''' </summary>
    Public Function Insert_users() As Boolean
        ' The always-false WHERE clause makes Fill bring back user_table's column layout with no
        ' rows. The session item must be a SqlConnection for the CType to succeed.
        _da_users = New SqlDataAdapter("SELECT * FROM [user_table] WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_users = New DataSet
        ' Fill has to run before NewRow, because Tables(0) only exists once Fill has created it
        ' from the query's result columns. Fill opens a closed connection for the duration of the
        ' call and closes it again afterwards.
        _da_users.Fill(_ds_users)
        ' The builder produces the INSERT when Update runs, so it must be attached to _da_users
        ' before that call.
        _cmdBuilder = New SqlCommandBuilder(_da_users)

        ' Example: with user_logon set to a name, is_active set to 0 and initials never assigned,
        ' the row gets user_logon and is_active = 0, and initials keeps whatever the new row holds
        ' by default.
        Dim r As DataRow = _ds_users.Tables(0).NewRow
        r.BeginEdit()
            ' Guid and String fields are tested with <> Nothing and nullable fields with IsNot
            ' Nothing. The two tests treat empty or default values differently, as described on
            ' the fields, so use the form that matches the field's type when adding a column.
            If _user_id <> Nothing Then r("user_id") = _user_id
            If _user_logon <> Nothing Then r("user_logon") = _user_logon
            If _initials <> Nothing Then r("initials") = _initials
            If _contact_id <> Nothing Then r("contact_id") = _contact_id
            If _is_active IsNot Nothing  Then r("is_active") = _is_active
            If _comments <> Nothing Then r("comments") = _comments
            If _user_password <> Nothing Then r("user_password") = _user_password
            If _calendar_set_assigned IsNot Nothing  Then r("calendar_set_assigned") = _calendar_set_assigned
            If _create_date IsNot Nothing  Then r("create_date") = _create_date
            If _modify_date IsNot Nothing  Then r("modify_date") = _modify_date
            If _calendar_view <> Nothing Then r("calendar_view") = _calendar_view
            If _custom_security_options IsNot Nothing  Then r("custom_security_options") = _custom_security_options
            If _help_web_option <> Nothing Then r("help_web_option") = _help_web_option
            If _nSlip <> Nothing Then r("nSlip") = _nSlip
            If _principal_flag IsNot Nothing  Then r("principal_flag") = _principal_flag
            If _privilege <> Nothing Then r("privilege") = _privilege
            If _project_default <> Nothing Then r("project_default") = _project_default
            If _simple_help_flag IsNot Nothing  Then r("simple_help_flag") = _simple_help_flag
            If _skype_default_option IsNot Nothing  Then r("skype_default_option") = _skype_default_option
            If _slip_date_default <> Nothing Then r("slip_date_default") = _slip_date_default
            If _slip_employee_default <> Nothing Then r("slip_employee_default") = _slip_employee_default
            If _status <> Nothing Then r("status") = _status
            If _time_slip_type_default <> Nothing Then r("time_slip_type_default") = _time_slip_type_default
            If _web_map_url_id IsNot Nothing Then r("web_map_url_id") = _web_map_url_id
            If _security_group_id <> Nothing Then r("security_group_id") = _security_group_id
            If _color <> Nothing Then r("color") = _color
            If _ol_client_id IsNot Nothing  Then r("ol_client_id") = _ol_client_id
            If _clc_user_name <> Nothing Then r("clc_user_name") = _clc_user_name
            If _modified_by_id <> Nothing Then r("modified_by_id") = _modified_by_id
            If _created_by_id <> Nothing Then r("created_by_id") = _created_by_id
            If _is_deleted IsNot Nothing  Then r("is_deleted") = _is_deleted
            If _user_sync_options_id <> Nothing Then r("user_sync_options_id") = _user_sync_options_id
            If _user_hr_id <> Nothing Then r("user_hr_id") = _user_hr_id
            If _home_screen_id <> Nothing Then r("home_screen_id") = _home_screen_id
            If _clc_lastwk_billable_hrs IsNot Nothing  Then r("clc_lastwk_billable_hrs") = _clc_lastwk_billable_hrs
            If _clc_lastwk_efficiency IsNot Nothing  Then r("clc_lastwk_efficiency") = _clc_lastwk_efficiency
            If _clc_lastyr_billable_hrs IsNot Nothing  Then r("clc_lastyr_billable_hrs") = _clc_lastyr_billable_hrs
            If _clc_lastyr_efficiency IsNot Nothing  Then r("clc_lastyr_efficiency") = _clc_lastyr_efficiency
            If _chart_filter_restriction IsNot Nothing  Then r("chart_filter_restriction") = _chart_filter_restriction
            If _window_height IsNot Nothing  Then r("window_height") = _window_height
            If _window_width IsNot Nothing  Then r("window_width") = _window_width
            If _window_x IsNot Nothing  Then r("window_x") = _window_x
            If _window_y IsNot Nothing  Then r("window_y") = _window_y
            If _tab_number IsNot Nothing  Then r("tab_number") = _tab_number
            If _flag_show_on_eff_report IsNot Nothing  Then r("flag_show_on_eff_report") = _flag_show_on_eff_report
            If _clc_below_eff_target IsNot Nothing  Then r("clc_below_eff_target") = _clc_below_eff_target
            If _qblinkid <> Nothing Then r("qblinkid") = _qblinkid
            If _cache_serialized <> Nothing Then r("cache_serialized") = _cache_serialized
            If _is_licensed IsNot Nothing  Then r("is_licensed") = _is_licensed
            If _time_project_vl_format IsNot Nothing  Then r("time_project_vl_format") = _time_project_vl_format
            If _flag_update_check IsNot Nothing  Then r("flag_update_check") = _flag_update_check
            If _todo_look_ahead IsNot Nothing  Then r("todo_look_ahead") = _todo_look_ahead
            ' The column list here and the one in Update_users are maintained separately. A column
            ' added to the table is sent only once it appears in both lists.
            If _flag_maintain_state IsNot Nothing  Then r("flag_maintain_state") = _flag_maintain_state
        r.EndEdit()

        ' Adding the row to the table gives it the Added state, which is what makes Update issue
        ' an INSERT for it.
        _ds_users.Tables(0).Rows.Add(r)
        ' Update returns a row count that is not used here, so the True below only means the
        ' insert ran without throwing.
        _da_users.Update(_ds_users)
        Return True
    End Function

    ''' <summary>
    ''' Loads the row whose user_id equals p_id, overwrites only the columns whose fields hold
    ''' values, and saves the row. Returns False when no such row exists and True after the save.
    ''' </summary>
    Public Function Update_users(ByVal p_id As Guid) As Boolean
        ' The id is placed into the SELECT text in its ToString form inside quotes.
        ' SqlCommandBuilder can generate an UPDATE from this SELECT only if its result includes
        ' the table's key column.
        _da_users = New SqlDataAdapter("SELECT * FROM [user_table] WHERE user_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_users = New DataSet
        _da_users.Fill(_ds_users)
        _cmdBuilder = New SqlCommandBuilder(_da_users)

        ' No matching row: nothing is sent to the database, and False tells the caller that the id
        ' was not found.
        If _ds_users.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        ' Only the first matching row is edited. Columns whose fields are unset keep the values
        ' just read, so an instance with only color assigned changes color and leaves every other
        ' column at its stored value.
        Dim r As DataRow = _ds_users.Tables(0).Rows(0)
        r.BeginEdit()
            If _user_id <> Nothing Then r("user_id") = _user_id
            If _user_logon <> Nothing Then r("user_logon") = _user_logon
            If _initials <> Nothing Then r("initials") = _initials
            If _contact_id <> Nothing Then r("contact_id") = _contact_id
            If _is_active IsNot Nothing  Then r("is_active") = _is_active
            If _comments <> Nothing Then r("comments") = _comments
            If _user_password <> Nothing Then r("user_password") = _user_password
            If _calendar_set_assigned IsNot Nothing  Then r("calendar_set_assigned") = _calendar_set_assigned
            If _create_date IsNot Nothing  Then r("create_date") = _create_date
            If _modify_date IsNot Nothing  Then r("modify_date") = _modify_date
            If _calendar_view <> Nothing Then r("calendar_view") = _calendar_view
            If _custom_security_options IsNot Nothing  Then r("custom_security_options") = _custom_security_options
            If _help_web_option <> Nothing Then r("help_web_option") = _help_web_option
            If _nSlip <> Nothing Then r("nSlip") = _nSlip
            If _principal_flag IsNot Nothing  Then r("principal_flag") = _principal_flag
            If _privilege <> Nothing Then r("privilege") = _privilege
            If _project_default <> Nothing Then r("project_default") = _project_default
            If _simple_help_flag IsNot Nothing  Then r("simple_help_flag") = _simple_help_flag
            If _skype_default_option IsNot Nothing  Then r("skype_default_option") = _skype_default_option
            If _slip_date_default <> Nothing Then r("slip_date_default") = _slip_date_default
            If _slip_employee_default <> Nothing Then r("slip_employee_default") = _slip_employee_default
            If _status <> Nothing Then r("status") = _status
            If _time_slip_type_default <> Nothing Then r("time_slip_type_default") = _time_slip_type_default
            If _web_map_url_id IsNot Nothing Then r("web_map_url_id") = _web_map_url_id
            If _security_group_id <> Nothing Then r("security_group_id") = _security_group_id
            If _color <> Nothing Then r("color") = _color
            If _ol_client_id IsNot Nothing  Then r("ol_client_id") = _ol_client_id
            If _clc_user_name <> Nothing Then r("clc_user_name") = _clc_user_name
            If _modified_by_id <> Nothing Then r("modified_by_id") = _modified_by_id
            If _created_by_id <> Nothing Then r("created_by_id") = _created_by_id
            If _is_deleted IsNot Nothing  Then r("is_deleted") = _is_deleted
            If _user_sync_options_id <> Nothing Then r("user_sync_options_id") = _user_sync_options_id
            If _user_hr_id <> Nothing Then r("user_hr_id") = _user_hr_id
            If _home_screen_id <> Nothing Then r("home_screen_id") = _home_screen_id
            If _clc_lastwk_billable_hrs IsNot Nothing  Then r("clc_lastwk_billable_hrs") = _clc_lastwk_billable_hrs
            If _clc_lastwk_efficiency IsNot Nothing  Then r("clc_lastwk_efficiency") = _clc_lastwk_efficiency
            If _clc_lastyr_billable_hrs IsNot Nothing  Then r("clc_lastyr_billable_hrs") = _clc_lastyr_billable_hrs
            If _clc_lastyr_efficiency IsNot Nothing  Then r("clc_lastyr_efficiency") = _clc_lastyr_efficiency
            If _chart_filter_restriction IsNot Nothing  Then r("chart_filter_restriction") = _chart_filter_restriction
            If _window_height IsNot Nothing  Then r("window_height") = _window_height
            If _window_width IsNot Nothing  Then r("window_width") = _window_width
            If _window_x IsNot Nothing  Then r("window_x") = _window_x
            If _window_y IsNot Nothing  Then r("window_y") = _window_y
            If _tab_number IsNot Nothing  Then r("tab_number") = _tab_number
            If _flag_show_on_eff_report IsNot Nothing  Then r("flag_show_on_eff_report") = _flag_show_on_eff_report
            If _clc_below_eff_target IsNot Nothing  Then r("clc_below_eff_target") = _clc_below_eff_target
            If _qblinkid <> Nothing Then r("qblinkid") = _qblinkid
            If _cache_serialized <> Nothing Then r("cache_serialized") = _cache_serialized
            If _is_licensed IsNot Nothing  Then r("is_licensed") = _is_licensed
            If _time_project_vl_format IsNot Nothing  Then r("time_project_vl_format") = _time_project_vl_format
            If _flag_update_check IsNot Nothing  Then r("flag_update_check") = _flag_update_check
            If _todo_look_ahead IsNot Nothing  Then r("todo_look_ahead") = _todo_look_ahead
            ' Reads through the property instead of the field; the property returns the field
            ' unchanged, so the test and the value are the same.
            If flag_maintain_state IsNot Nothing  Then r("flag_maintain_state") = flag_maintain_state
        r.EndEdit()

        ' A row that was changed is in the Modified state, so Update sends an UPDATE for it. If no
        ' field held a value, the row stays Unchanged and no statement is sent, yet the method
        ' still returns True.
        _da_users.Update(_ds_users)
        Return True
    End Function
    ''' <summary>
    ''' Soft delete: the row stays in user_table but is marked deleted and unlicensed and its logon
    ''' is set to NULL. None of the instance's fields are used; only p_id is. The statement runs
    ''' through the SQLNative helper, not through the session connection used by the insert and
    ''' update methods.
    ''' </summary>
    Public Function Delete_users(ByVal p_id As Guid) As Boolean
        Dim q As String = "UPDATE [user_table] SET is_deleted = 1, is_licensed = 0, user_logon = NULL WHERE user_id = '" & p_id.ToString & "';"
        Dim sql As SQLNative = New SQLNative()
        ' The statement text is built from p_id alone, and the result of ExecuteSql is the only
        ' signal the method returns.
        Dim ret As Integer = sql.ExecuteSql(q, False)
        ' True whenever ExecuteSql returns a non-zero value, and False when it returns zero.
        Return (ret <> 0)
    End Function

#Region " gf_GetUserDetail "
    ''' <summary>
    ''' Shared, so no instance is needed. It opens its own connection from SQLNative's connection
    ''' string, runs a parameterised SELECT for one user_id and returns the result as a DataTable
    ''' named UserDetail, which has no rows when the id matches nothing.
    ''' </summary>
    Public Shared Function gf_GetUserDetail( _
  ByVal user_id As System.Guid) As System.Data.DataTable
        Try
            Using cn As SqlConnection = New SqlConnection(New SQLNative().ConnectionString)
                ' A newly constructed connection is closed, so this opens it. Using closes and
                ' disposes the connection when the block is left, whether by the Return or by an
                ' exception.
                If (cn.State <> ConnectionState.Open) Then cn.Open()
                Dim cmd As SqlCommand = cn.CreateCommand
                cmd.CommandText = "SELECT * FROM [user_table] as u WHERE u.user_id = @user_id"
                cmd.CommandType = CommandType.Text
                cmd.Transaction = Nothing
                ' The id is passed as a UniqueIdentifier parameter, so the server compares it as a
                ' Guid and not as text.
                cmd.Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
                Dim dt As DataTable = New DataTable("UserDetail")
                Dim adp As SqlDataAdapter = New SqlDataAdapter(cmd)
                ' The DataTable keeps its rows in memory, so the caller can still use it after
                ' Using has disposed the connection.
                adp.Fill(dt)
                Return dt
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
#End Region

End Class

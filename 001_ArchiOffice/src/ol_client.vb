''' <summary>
''' Holds one ol_client record in memory and writes it to the ol_client table through a
''' SqlDataAdapter on the session connection "cnGlobal". Callers set properties and then call
''' Insert_ol_Client or Update_ol_Client. Each of those loads either the table schema or the target
''' row, copies every field that was set into a DataRow, and lets a SqlCommandBuilder generate the
''' SQL that the adapter's Update runs. A field left at Nothing counts as "not set" and is left out
''' of the row, and the getters of nullable-backed properties throw for such fields.
''' Delete_ol_Client removes a row by id with a direct SQL statement.
''' </summary>
Public Class ol_client
    ''' <summary>
    ''' These three fields are rebuilt together on each Insert or Update call. The builder attaches
    ''' to the adapter it is created with and derives its commands from that adapter's SELECT.
    ''' </summary>
    Private _ds_ol_Client As DataSet
    Private _da_ol_Client As System.Data.SqlClient.SqlDataAdapter
    Private _cmdBuilder As System.Data.SqlClient.SqlCommandBuilder

    Private _phone As String
    Private _state As String
    Private _city As String
    Private _company_name As String
    Private _license As String
    Private _address1 As String
    Private _zip As String
    ''' <summary>
    ''' _id is a plain Guid, so Guid.Empty rather than Nothing marks it as not set.
    ''' </summary>
    Private _id As Guid
    Private _address2 As String
    Private _email As String
    ''' <summary>
    ''' The Integer? and Double? fields use Nothing to mean "not set". Their public properties take
    ''' plain Integer and Double values, so once a field is set it cannot be cleared through its
    ''' property.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _fax As String
    Private _url As String
    ''' <summary>
    ''' The byte-array fields go straight into binary columns. An empty array counts as a value, not
    ''' as unset.
    ''' </summary>
    Private _home_logo As Byte()
    Private _country As String
    Private _license_count As Integer?
    Private _report_header As Byte()
    Private _report_footer As Byte()
    Private _invoice_header As Byte()
    Private _invoice_footer As Byte()
    Private _calcs_run_after_data_load As Integer?
    Private _eff_control_hrs As Integer?
    ''' <summary>
    ''' The Double? fields follow the same rule: a set 0.0 is written, and only Nothing is skipped.
    ''' </summary>
    Private _eff_threshold As Double?
    Private _eff_emp_avg_last_wk As Double?
    Private _eff_emp_avg_last_yr As Double?
    Private _update_version_run As Integer?
    Private _eo_version As Integer?
    Private _vl_cache As String
    Private _major_version As Integer?
    Private _minor_version As Integer?
    Private _backup_daily_hour As Integer?
    Private _backup_flag_active As Integer?
    Private _backup_hourly_end_hour As Integer?
    Private _backup_hourly_frequency As Integer?
    Private _backup_hourly_start_hour As Integer?
    Private _backup_hourly_weekdays As String
    Private _backup_path As String
    Private _backup_server As String
    Private _backup_type As Integer?
    Private _flag_secure_login As Integer?
    ''' <summary>
    ''' Names of columns the caller wants written even while their field is unset. Only
    ''' Update_ol_Client reads it, and only for eff_control_hrs. It starts as Nothing, and the
    ''' constructor's reset does not touch it.
    ''' </summary>
    Private _ParamList As System.Collections.ArrayList
    ''' <summary>
    ''' The "" initializer runs first, but the constructor then sets _productcode to Nothing, so a
    ''' new instance treats productcode as unset.
    ''' </summary>
    Private _productcode As String = ""

    ''' <summary>
    ''' Each new instance starts with every data field unset, so an Insert made right after
    ''' construction writes only what the caller assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' Called only from the constructor, so an instance reused for a second record keeps the first
    ''' record's values and writes them again on the next Insert or Update.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _phone = Nothing
        _state = Nothing
        _city = Nothing
        _company_name = Nothing
        _license = Nothing
        _address1 = Nothing
        _zip = Nothing
        ' Assigning Nothing to a Guid gives Guid.Empty, the value that the Insert and Update
        ' checks treat as unset.
        _id = Nothing
        _address2 = Nothing
        _email = Nothing
        _ol_client_id = Nothing
        _fax = Nothing
        _url = Nothing
        _home_logo = Nothing
        _country = Nothing
        _license_count = Nothing
        _report_header = Nothing
        _report_footer = Nothing
        _invoice_header = Nothing
        _invoice_footer = Nothing
        _calcs_run_after_data_load = Nothing
        _eff_control_hrs = Nothing
        _eff_threshold = Nothing
        _eff_emp_avg_last_wk = Nothing
        _eff_emp_avg_last_yr = Nothing
        _update_version_run = Nothing
        _eo_version = Nothing
        _vl_cache = Nothing
        _major_version = Nothing
        _minor_version = Nothing
        _backup_daily_hour = Nothing
        _backup_flag_active = Nothing
        _backup_hourly_end_hour = Nothing
        _backup_hourly_frequency = Nothing
        _backup_hourly_start_hour = Nothing
        _backup_hourly_weekdays = Nothing
        _backup_path = Nothing
        _backup_server = Nothing
        _backup_type = Nothing
        _flag_secure_login = Nothing
        _productcode = Nothing
    End Sub

    ''' <summary>
    ''' The list is kept by reference, so later changes to the caller's ArrayList are seen by
    ''' Update_ol_Client.
    ''' </summary>
    Public Property ParamList() As System.Collections.ArrayList
        Get
            Return _ParamList
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            _ParamList = value
        End Set
    End Property

    ''' <summary>
    ''' Strings use Nothing to mean "not set". Assigning "" counts as a value and writes an empty
    ''' string to the column.
    ''' </summary>
    Public Property phone() As String
        Get
            Return _phone
        End Get
        Set(ByVal Value As String)
            _phone = Value
        End Set
    End Property

    Public Property state() As String
        Get
            Return _state
        End Get
        Set(ByVal Value As String)
            _state = Value
        End Set
    End Property

    Public Property city() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property

    Public Property company_name() As String
        Get
            Return _company_name
        End Get
        Set(ByVal Value As String)
            _company_name = Value
        End Set
    End Property

    Public Property license() As String
        Get
            Return _license
        End Get
        Set(ByVal Value As String)
            _license = Value
        End Set
    End Property

    Public Property address1() As String
        Get
            Return _address1
        End Get
        Set(ByVal Value As String)
            _address1 = Value
        End Set
    End Property

    Public Property zip() As String
        Get
            Return _zip
        End Get
        Set(ByVal Value As String)
            _zip = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting Guid.Empty here has the same effect as never setting id: Insert and Update then skip
    ''' the id column.
    ''' </summary>
    Public Property id() As Guid
        Get
            Return _id
        End Get
        Set(ByVal Value As Guid)
            _id = Value
        End Set
    End Property

    Public Property address2() As String
        Get
            Return _address2
        End Get
        Set(ByVal Value As String)
            _address2 = Value
        End Set
    End Property

    Public Property email() As String
        Get
            Return _email
        End Get
        Set(ByVal Value As String)
            _email = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            ' Reading this before any assignment throws InvalidOperationException, because .Value
            ' is called on an empty Integer?. The same holds for every property here backed by a
            ' nullable field.
            Return _ol_client_id.Value
        End Get
        Set(ByVal Value As Integer)
            ' Any Integer, including 0, marks the field as set, so 0 is written to the column
            ' rather than skipped.
            _ol_client_id = Value
        End Set
    End Property

    Public Property fax() As String
        Get
            Return _fax
        End Get
        Set(ByVal Value As String)
            _fax = Value
        End Set
    End Property

    Public Property url() As String
        Get
            Return _url
        End Get
        Set(ByVal Value As String)
            _url = Value
        End Set
    End Property

    ''' <summary>
    ''' The array reference itself is stored, not a copy, so changing its bytes after assignment
    ''' changes what Insert or Update sends.
    ''' </summary>
    Public Property home_logo() As Byte()
        Get
            Return _home_logo
        End Get
        Set(ByVal Value As Byte())
            _home_logo = Value
        End Set
    End Property

    Public Property country() As String
        Get
            Return _country
        End Get
        Set(ByVal Value As String)
            _country = Value
        End Set
    End Property

    Public Property license_count() As Integer
        Get
            Return _license_count.Value
        End Get
        Set(ByVal Value As Integer)
            _license_count = Value
        End Set
    End Property

    Public Property report_header() As Byte()
        Get
            Return _report_header
        End Get
        Set(ByVal Value As Byte())
            _report_header = Value
        End Set
    End Property

    Public Property report_footer() As Byte()
        Get
            Return _report_footer
        End Get
        Set(ByVal Value As Byte())
            _report_footer = Value
        End Set
    End Property

    Public Property invoice_header() As Byte()
        Get
            Return _invoice_header
        End Get
        Set(ByVal Value As Byte())
            _invoice_header = Value
        End Set
    End Property

    Public Property invoice_footer() As Byte()
        Get
            Return _invoice_footer
        End Get
        Set(ByVal Value As Byte())
            _invoice_footer = Value
        End Set
    End Property

    Public Property calcs_run_after_data_load() As Integer
        Get
            Return _calcs_run_after_data_load.Value
        End Get
        Set(ByVal Value As Integer)
            _calcs_run_after_data_load = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other fields, eff_control_hrs can be written as NULL by Update_ol_Client while
    ''' this field is unset, when ParamList names it.
    ''' </summary>
    Public Property eff_control_hrs() As Integer
        Get
            Return _eff_control_hrs.Value
        End Get
        Set(ByVal Value As Integer)
            _eff_control_hrs = Value
        End Set
    End Property

    Public Property eff_threshold() As Double
        Get
            Return _eff_threshold.Value
        End Get
        Set(ByVal Value As Double)
            _eff_threshold = Value
        End Set
    End Property

    Public Property eff_emp_avg_last_wk() As Double
        Get
            Return _eff_emp_avg_last_wk.Value
        End Get
        Set(ByVal Value As Double)
            _eff_emp_avg_last_wk = Value
        End Set
    End Property

    Public Property eff_emp_avg_last_yr() As Double
        Get
            Return _eff_emp_avg_last_yr.Value
        End Get
        Set(ByVal Value As Double)
            _eff_emp_avg_last_yr = Value
        End Set
    End Property

    Public Property update_version_run() As Integer
        Get
            Return _update_version_run.Value
        End Get
        Set(ByVal Value As Integer)
            _update_version_run = Value
        End Set
    End Property

    Public Property eo_version() As Integer
        Get
            Return _eo_version.Value
        End Get
        Set(ByVal Value As Integer)
            _eo_version = Value
        End Set
    End Property

    Public Property vl_cache() As String
        Get
            Return _vl_cache
        End Get
        Set(ByVal Value As String)
            _vl_cache = Value
        End Set
    End Property

    Public Property major_version() As Integer
        Get
            Return _major_version.Value
        End Get
        Set(ByVal Value As Integer)
            _major_version = Value
        End Set
    End Property

    Public Property minor_version() As Integer
        Get
            Return _minor_version.Value
        End Get
        Set(ByVal Value As Integer)
            _minor_version = Value
        End Set
    End Property

    Public Property backup_daily_hour() As Integer
        Get
            Return _backup_daily_hour.Value
        End Get
        Set(ByVal Value As Integer)
            _backup_daily_hour = Value
        End Set
    End Property

    Public Property backup_flag_active() As Integer
        Get
            Return _backup_flag_active.Value
        End Get
        Set(ByVal Value As Integer)
            _backup_flag_active = Value
        End Set
    End Property

    Public Property backup_hourly_end_hour() As Integer
        Get
            Return _backup_hourly_end_hour.Value
        End Get
        Set(ByVal Value As Integer)
            _backup_hourly_end_hour = Value
        End Set
    End Property

    Public Property backup_hourly_frequency() As Integer
        Get
            Return _backup_hourly_frequency.Value
        End Get
        Set(ByVal Value As Integer)
            _backup_hourly_frequency = Value
        End Set
    End Property

    Public Property backup_hourly_start_hour() As Integer
        Get
            Return _backup_hourly_start_hour.Value
        End Get
        Set(ByVal Value As Integer)
            _backup_hourly_start_hour = Value
        End Set
    End Property

    Public Property backup_hourly_weekdays() As String
        Get
            Return _backup_hourly_weekdays
        End Get
        Set(ByVal Value As String)
            _backup_hourly_weekdays = Value
        End Set
    End Property

    Public Property backup_path() As String
        Get
            Return _backup_path
        End Get
        Set(ByVal Value As String)
            _backup_path = Value
        End Set
    End Property

    Public Property backup_server() As String
        Get
            Return _backup_server
        End Get
        Set(ByVal Value As String)
            _backup_server = Value
        End Set
    End Property

    Public Property backup_type() As Integer
        Get
            Return _backup_type.Value
        End Get
        Set(ByVal Value As Integer)
            _backup_type = Value
        End Set
    End Property

    Public Property flag_secure_login() As Integer
        Get
            Return _flag_secure_login.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_secure_login = Value
        End Set
    End Property

    Public Property productcode() As String
        Get
            Return _productcode
        End Get
        Set(ByVal Value As String)
            _productcode = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds one row and always returns True. Any database failure, such as a missing session
    ''' connection or a constraint violation, reaches the caller as an exception instead.
    ''' </summary>
    Public Function Insert_ol_Client() As Boolean
        ' Initialize the Adaptor
        _da_ol_Client = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM ol_client WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

        ' get a dataset from the Adapter
        _ds_ol_Client = New DataSet
        ' WHERE 1=2 matches no row, so Fill loads only the table's columns. That empty table gives
        ' NewRow the full ol_client column set, and gives the command builder a SELECT from which
        ' to derive its INSERT. Fill opens a closed connection and closes it again, and leaves an
        ' open one open.
        _da_ol_Client.Fill(_ds_ol_Client)

        ' Build the Commands for the Adaptor
        _cmdBuilder = New System.Data.SqlClient.SqlCommandBuilder(_da_ol_Client)

        ' ---------------------------------------
        ' Add new record
        ' ---------------------------------------

        Dim newDR As DataRow
        ' NewRow starts each column at its DataColumn default, so a column whose field is unset
        ' keeps the value NewRow gave it when the row is sent.
        newDR = _ds_ol_Client.Tables(0).NewRow
        newDR.BeginEdit()

        ' Each column is assigned only when its field was set. A string "", a numeric 0 and an
        ' empty byte array all count as set.
        If _phone IsNot Nothing Then
            newDR("phone") = _phone
        End If

        If _state IsNot Nothing Then
            newDR("state") = _state
        End If

        If _city IsNot Nothing Then
            newDR("city") = _city
        End If

        If _company_name IsNot Nothing Then
            newDR("company_name") = _company_name
        End If

        If _license IsNot Nothing Then
            newDR("license") = _license
        End If

        If _address1 IsNot Nothing Then
            newDR("address1") = _address1
        End If

        If _zip IsNot Nothing Then
            newDR("zip") = _zip
        End If

        ' For a Guid this compares with Guid.Empty, so an id left empty is not assigned here.
        If _id <> Nothing Then
            newDR("id") = _id
        End If

        If _address2 IsNot Nothing Then
            newDR("address2") = _address2
        End If

        If _email IsNot Nothing Then
            newDR("email") = _email
        End If

        If _ol_client_id IsNot Nothing Then
            newDR("ol_client_id") = _ol_client_id
        End If

        If _fax IsNot Nothing Then
            newDR("fax") = _fax
        End If

        If _url IsNot Nothing Then
            newDR("url") = _url
        End If

        If _home_logo IsNot Nothing Then
            newDR("home_logo") = _home_logo
        End If

        If _country IsNot Nothing Then
            newDR("country") = _country
        End If

        If _license_count IsNot Nothing Then
            newDR("license_count") = _license_count
        End If

        If _report_header IsNot Nothing Then
            newDR("report_header") = _report_header
        End If

        If _report_footer IsNot Nothing Then
            newDR("report_footer") = _report_footer
        End If

        If _invoice_header IsNot Nothing Then
            newDR("invoice_header") = _invoice_header
        End If

        If _invoice_footer IsNot Nothing Then
            newDR("invoice_footer") = _invoice_footer
        End If

        If _calcs_run_after_data_load IsNot Nothing Then
            newDR("calcs_run_after_data_load") = _calcs_run_after_data_load
        End If

        If _eff_control_hrs IsNot Nothing Then
            newDR("eff_control_hrs") = _eff_control_hrs
        End If

        If _eff_threshold IsNot Nothing Then
            newDR("eff_threshold") = _eff_threshold
        End If

        If _eff_emp_avg_last_wk IsNot Nothing Then
            newDR("eff_emp_avg_last_wk") = _eff_emp_avg_last_wk
        End If

        If _eff_emp_avg_last_yr IsNot Nothing Then
            newDR("eff_emp_avg_last_yr") = _eff_emp_avg_last_yr
        End If

        If _update_version_run IsNot Nothing Then
            newDR("update_version_run") = _update_version_run
        End If

        If _eo_version IsNot Nothing Then
            newDR("eo_version") = _eo_version
        End If

        If _vl_cache IsNot Nothing Then
            newDR("vl_cache") = _vl_cache
        End If

        If _major_version IsNot Nothing Then
            newDR("major_version") = _major_version
        End If

        If _minor_version IsNot Nothing Then
            newDR("minor_version") = _minor_version
        End If

        If _backup_daily_hour IsNot Nothing Then
            newDR("backup_daily_hour") = _backup_daily_hour
        End If

        If _backup_flag_active IsNot Nothing Then
            newDR("backup_flag_active") = _backup_flag_active
        End If

        If _backup_hourly_end_hour IsNot Nothing Then
            newDR("backup_hourly_end_hour") = _backup_hourly_end_hour
        End If

        If _backup_hourly_frequency IsNot Nothing Then
            newDR("backup_hourly_frequency") = _backup_hourly_frequency
        End If

        If _backup_hourly_start_hour IsNot Nothing Then
            newDR("backup_hourly_start_hour") = _backup_hourly_start_hour
        End If

        If _backup_hourly_weekdays IsNot Nothing Then
            newDR("backup_hourly_weekdays") = _backup_hourly_weekdays
        End If

        If _backup_path IsNot Nothing Then
            newDR("backup_path") = _backup_path
        End If

        If _backup_server IsNot Nothing Then
            newDR("backup_server") = _backup_server
        End If

        If _backup_type IsNot Nothing Then
            newDR("backup_type") = _backup_type
        End If

        If _flag_secure_login IsNot Nothing Then
            newDR("flag_secure_login") = _flag_secure_login
        End If

        If _productcode IsNot Nothing Then
            newDR("productcode") = _productcode
        End If


        ' EndEdit commits the proposed values into the detached row. Rows.Add then marks the row
        ' Added, which is what makes the adapter issue an INSERT.
        newDR.EndEdit()

        _ds_ol_Client.Tables(0).Rows.Add(newDR)
        ' Update(DataSet) works on the table Fill created under the default name "Table" and sends
        ' one generated INSERT for the added row.
        _da_ol_Client.Update(_ds_ol_Client)

        Return True
    End Function

    ''' <summary>
    ''' Finds the row whose id equals p_id, overwrites every column whose field is set, and saves
    ''' the row. Returns False when no row matches and True after saving.
    ''' </summary>
    Public Function Update_ol_Client(ByVal p_id As Guid) As Boolean
        ' p_id.ToString gives the hyphenated 36-character form, which SQL Server converts when
        ' comparing it with the id column.
        _da_ol_Client = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM ol_client WHERE id = '" + p_id.ToString + "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

        ' get a dataset from the Adapter
        _ds_ol_Client = New DataSet
        ' Fill loads the matching row with its stored values, so columns whose fields are unset
        ' keep what is already in the database.
        _da_ol_Client.Fill(_ds_ol_Client)

        ' Build the Commands for the Adaptor
        _cmdBuilder = New System.Data.SqlClient.SqlCommandBuilder(_da_ol_Client)

        ' ---------------------------------------
        ' Update Record
        ' ---------------------------------------

        Dim updDR As DataRow

        ' This check comes before any edit, so an unknown id leaves the database untouched and
        ' reports False rather than throwing.
        If _ds_ol_Client.Tables(0).Rows.Count = 0 Then
            ' No record to update.
            Return False
        End If

        ' Only the first returned row is edited. Any further rows with the same id are loaded but
        ' left unchanged.
        updDR = _ds_ol_Client.Tables(0).Rows(0)

        updDR.BeginEdit()

        ' As in Insert, unset fields leave their stored columns unchanged, so this method writes
        ' NULL to no column except eff_control_hrs.
        If _phone IsNot Nothing Then
            updDR("phone") = _phone
        End If

        If _state IsNot Nothing Then
            updDR("state") = _state
        End If

        If _city IsNot Nothing Then
            updDR("city") = _city
        End If

        If _company_name IsNot Nothing Then
            updDR("company_name") = _company_name
        End If

        If _license IsNot Nothing Then
            updDR("license") = _license
        End If

        If _address1 IsNot Nothing Then
            updDR("address1") = _address1
        End If

        If _zip IsNot Nothing Then
            updDR("zip") = _zip
        End If

        ' p_id only selects the row. A set _id is also written into that row's id column, so an
        ' _id different from p_id changes the stored id.
        If _id <> Nothing Then
            updDR("id") = _id
        End If

        If _address2 IsNot Nothing Then
            updDR("address2") = _address2
        End If

        If _email IsNot Nothing Then
            updDR("email") = _email
        End If

        If _ol_client_id IsNot Nothing Then
            updDR("ol_client_id") = _ol_client_id
        End If

        If _fax IsNot Nothing Then
            updDR("fax") = _fax
        End If

        If _url IsNot Nothing Then
            updDR("url") = _url
        End If

        If _home_logo IsNot Nothing Then
            updDR("home_logo") = _home_logo
        End If

        If _country IsNot Nothing Then
            updDR("country") = _country
        End If

        If _license_count IsNot Nothing Then
            updDR("license_count") = _license_count
        End If

        If _report_header IsNot Nothing Then
            updDR("report_header") = _report_header
        End If

        If _report_footer IsNot Nothing Then
            updDR("report_footer") = _report_footer
        End If

        If _invoice_header IsNot Nothing Then
            updDR("invoice_header") = _invoice_header
        End If

        If _invoice_footer IsNot Nothing Then
            updDR("invoice_footer") = _invoice_footer
        End If

        If _calcs_run_after_data_load IsNot Nothing Then
            updDR("calcs_run_after_data_load") = _calcs_run_after_data_load
        End If

        ' When ParamList contains the string "eff_control_hrs" and the field is unset, the column
        ' receives DBNull.Value. For example, ParamList = {"eff_control_hrs"} with the field never
        ' set writes NULL, while a field set to 40 writes 40 whatever ParamList holds. Contains
        ' compares with Equals, so the name must match exactly, including case.
        If _eff_control_hrs IsNot Nothing Or (ParamList IsNot Nothing AndAlso (ParamList.Contains("eff_control_hrs"))) Then
            ' If yields either DBNull.Value or the boxed Integer, both typed as Object, so one
            ' assignment covers both cases.
            updDR("eff_control_hrs") = If(_eff_control_hrs Is Nothing, DBNull.Value, _eff_control_hrs)
        End If

        If _eff_threshold IsNot Nothing Then
            updDR("eff_threshold") = _eff_threshold
        End If

        If _eff_emp_avg_last_wk IsNot Nothing Then
            updDR("eff_emp_avg_last_wk") = _eff_emp_avg_last_wk
        End If

        If _eff_emp_avg_last_yr IsNot Nothing Then
            updDR("eff_emp_avg_last_yr") = _eff_emp_avg_last_yr
        End If

        If _update_version_run IsNot Nothing Then
            updDR("update_version_run") = _update_version_run
        End If

        If _eo_version IsNot Nothing Then
            updDR("eo_version") = _eo_version
        End If

        If _vl_cache IsNot Nothing Then
            updDR("vl_cache") = _vl_cache
        End If

        If _major_version IsNot Nothing Then
            updDR("major_version") = _major_version
        End If

        If _minor_version IsNot Nothing Then
            updDR("minor_version") = _minor_version
        End If

        If _backup_daily_hour IsNot Nothing Then
            updDR("backup_daily_hour") = _backup_daily_hour
        End If

        If _backup_flag_active IsNot Nothing Then
            updDR("backup_flag_active") = _backup_flag_active
        End If

        If _backup_hourly_end_hour IsNot Nothing Then
            updDR("backup_hourly_end_hour") = _backup_hourly_end_hour
        End If

        If _backup_hourly_frequency IsNot Nothing Then
            updDR("backup_hourly_frequency") = _backup_hourly_frequency
        End If

        If _backup_hourly_start_hour IsNot Nothing Then
            updDR("backup_hourly_start_hour") = _backup_hourly_start_hour
        End If

        If _backup_hourly_weekdays IsNot Nothing Then
            updDR("backup_hourly_weekdays") = _backup_hourly_weekdays
        End If

        If _backup_path IsNot Nothing Then
            updDR("backup_path") = _backup_path
        End If

        If _backup_server IsNot Nothing Then
            updDR("backup_server") = _backup_server
        End If

        If _backup_type IsNot Nothing Then
            updDR("backup_type") = _backup_type
        End If

        If _flag_secure_login IsNot Nothing Then
            updDR("flag_secure_login") = _flag_secure_login
        End If

        If _productcode IsNot Nothing Then
            updDR("productcode") = _productcode
        End If

        ' After EndEdit the row carries the assigned values as its current version, and the
        ' adapter's Update sends them through the UPDATE the builder generates.
        updDR.EndEdit()
        ' The builder can generate an UPDATE only when the selected ol_client columns include a
        ' primary key or unique column. Without one, this call throws instead of returning False.
        _da_ol_Client.Update(_ds_ol_Client)

        Return True
    End Function

    ''' <summary>
    ''' Deletes by id through SQLNative rather than the adapter, so no row is read first and the
    ''' instance's fields are neither used nor changed.
    ''' </summary>
    Public Function Delete_ol_Client(ByVal p_id As Guid) As Boolean
        Dim strSql As String

        strSql = "DELETE FROM ol_client WHERE id = '" + p_id.ToString + "';"

        ' Execute SQL String
        Dim sqln As New SQLNative

        ' Returns True when ExecuteSql returns anything other than 0, and False for exactly 0.
        Return sqln.ExecuteSql(strSql, False) <> 0
    End Function

End Class

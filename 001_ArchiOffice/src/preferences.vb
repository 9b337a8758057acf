' Three classes each map one row of a SQL Server table (preferences_web, preferences,
' pref_milestones) to private fields exposed as properties. A caller creates an instance, which
' starts with every field unset, assigns only the properties it wants stored, then calls Insert to
' add a new row or Update with a row id to change an existing one. Both build a fresh adapter and
' command builder per call and copy only the fields that were set into the row before sending it.
' Delete removes a row by id through SQLNative, and the preferences class can also bulk-copy a
' named table from a local OLE DB file into SQL Server.
Option Explicit On
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Holds one preferences_web row; the field values persist across calls, so one instance can Insert
''' and later Update with the same settings.
''' </summary>
Public Class preferences_web
    ''' <summary>
    ''' The adapter, data set and builder are replaced on every Insert or Update call, so they hold
    ''' only the last call's rows; Delete does not use them.
    ''' </summary>
    Dim _ds_preferences_web As DataSet
    Dim _da_preferences_web As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' A Guid field counts as unset while it equals Guid.Empty, which is what assigning Nothing
    ''' gives a Guid, so an empty id can never be written.
    ''' </summary>
    Private _preferences_web_id As System.Guid
    ''' <summary>
    ''' Nullable so that never set can be told apart from zero; once the property is set, even to 0,
    ''' HasValue is true and the column is written.
    ''' </summary>
    Private _ol_client_id As System.Nullable(Of Integer)
    Private _extranet_username As String
    Private _extranet_password As String
    Private _flash_help_url As String
    Private _pdf_help_url As String
    Private _default_preferences_web_map_id As System.Guid


    Public Property preferences_web_id() As System.Guid
        Get
            Return _preferences_web_id
        End Get
        Set(ByVal value As System.Guid)
            _preferences_web_id = value
        End Set
    End Property

    ''' <summary>
    ''' Reading this before it has been set throws InvalidOperationException, because the nullable
    ''' field has no value to convert to Integer; setting it wraps the value so Insert and Update
    ''' will write it.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property extranet_username() As String
        Get
            Return _extranet_username
        End Get
        Set(ByVal value As String)
            _extranet_username = value
        End Set
    End Property

    Public Property extranet_password() As String
        Get
            Return _extranet_password
        End Get
        Set(ByVal value As String)
            _extranet_password = value
        End Set
    End Property

    Public Property flash_help_url() As String
        Get
            Return _flash_help_url
        End Get
        Set(ByVal value As String)
            _flash_help_url = value
        End Set
    End Property

    Public Property pdf_help_url() As String
        Get
            Return _pdf_help_url
        End Get
        Set(ByVal value As String)
            _pdf_help_url = value
        End Set
    End Property

    Public Property default_preferences_web_map_id() As System.Guid
        Get
            Return _default_preferences_web_map_id
        End Get
        Set(ByVal value As System.Guid)
            _default_preferences_web_map_id = value
        End Set
    End Property


    ''' <summary>
    ''' Starts every field in the unset state so Insert and Update write only what the caller
    ''' assigns afterwards.
    ''' </summary>
    Public Sub New()

        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' Strings and nullables become Nothing and Guids become Guid.Empty, which is exactly what the
    ''' later IsNot Nothing, HasValue and &lt;&gt; Nothing tests treat as skip.
    ''' </summary>
    Private Sub fpSetVariableToNothing()

        _preferences_web_id = Nothing
        _ol_client_id = Nothing
        _extranet_username = Nothing
        _extranet_password = Nothing
        _flash_help_url = Nothing
        _pdf_help_url = Nothing
        _default_preferences_web_map_id = Nothing

    End Sub

    ''' <summary>
    ''' Appends one new row built from the set fields and returns True once the adapter has sent it;
    ''' database errors come out as exceptions, not as False.
    ''' </summary>
    Public Function Insert_preferences_web() As Boolean

        ' WHERE 1=2 matches no row, so Fill brings back only the column layout of preferences_web
        ' and an empty table; the session value is read here as a connection string.
        _da_preferences_web = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_web WHERE 1=2;", CStr(HttpContext.Current.Session("cnGlobal")))
        _ds_preferences_web = New DataSet
        _da_preferences_web.Fill(_ds_preferences_web)
        ' The builder must exist before Update so the adapter can derive the INSERT from this
        ' select's columns; without it Update has no insert command and throws.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_web)

        Dim myRow As DataRow
        myRow = _ds_preferences_web.Tables(0).NewRow
        myRow.BeginEdit()
        ' Each column is copied only when its field was set; untouched columns stay DBNull in the
        ' new row. For example, setting only extranet_username and ol_client_id = 0 fills those
        ' two columns and leaves the rest null.
        If _preferences_web_id <> Nothing Then myRow("preferences_web_id") = _preferences_web_id
        If _ol_client_id.HasValue Then myRow("ol_client_id") = _ol_client_id
        If _extranet_username IsNot Nothing Then myRow("extranet_username") = _extranet_username
        If _extranet_password IsNot Nothing Then myRow("extranet_password") = _extranet_password
        If _flash_help_url IsNot Nothing Then myRow("flash_help_url") = _flash_help_url
        If _pdf_help_url IsNot Nothing Then myRow("pdf_help_url") = _pdf_help_url
        If _default_preferences_web_map_id <> Nothing Then myRow("default_preferences_web_map_id") = _default_preferences_web_map_id
        myRow.EndEdit()
        ' Adding the row gives it Added state; a row created by NewRow but not added would be
        ' ignored by Update.
        _ds_preferences_web.Tables(0).Rows.Add(myRow)

        _da_preferences_web.Update(_ds_preferences_web)

        Return True

    End Function

    ''' <summary>
    ''' Loads the one row whose id equals p_id, overwrites the columns whose fields were set and
    ''' writes it back; returns False, sending nothing, when no row matches.
    ''' </summary>
    Public Function Update_preferences_web(ByVal p_id As Guid) As Boolean

        ' The builder derives the UPDATE from this query, which it can only do if the selected
        ' table exposes a primary key or unique column.
        _da_preferences_web = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_web WHERE preferences_web_id = '" & p_id.ToString & "';", CStr(HttpContext.Current.Session("cnGlobal")))
        _ds_preferences_web = New DataSet
        _da_preferences_web.Fill(_ds_preferences_web)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_web)

        If _ds_preferences_web.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            With _ds_preferences_web.Tables(0).Rows(0)
                .BeginEdit()
                ' If the id field was set to a value other than p_id, this rewrites the row's key;
                ' leaving it unset keeps the row's current id. Columns whose fields are unset keep
                ' their stored values rather than being nulled.
                If _preferences_web_id <> Nothing Then .Item("preferences_web_id") = _preferences_web_id
                If _ol_client_id.HasValue Then .Item("ol_client_id") = _ol_client_id
                If _extranet_username IsNot Nothing Then .Item("extranet_username") = _extranet_username
                If _extranet_password IsNot Nothing Then .Item("extranet_password") = _extranet_password
                If _flash_help_url IsNot Nothing Then .Item("flash_help_url") = _flash_help_url
                If _pdf_help_url IsNot Nothing Then .Item("pdf_help_url") = _pdf_help_url
                If _default_preferences_web_map_id <> Nothing Then .Item("default_preferences_web_map_id") = _default_preferences_web_map_id
                .EndEdit()
            End With

            ' Only the row changed above carries Modified state, so a single UPDATE is sent.
            _da_preferences_web.Update(_ds_preferences_web)

            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes by id through SQLNative rather than through the adapter used by Insert and Update.
    ''' </summary>
    Public Function Delete_preferences_web(ByVal p_id As Guid) As Boolean

        Dim strSQL As String
        Dim cnNative As SQLNative = New SQLNative
        Dim Results As Integer

        strSQL = "DELETE FROM preferences_web WHERE preferences_web_id = '" & p_id.ToString & "';"

        Results = cnNative.ExecuteSql(strSQL, False)
        ' A result of 0 gives False; any other value, positive or negative, gives True.
        If Results = 0 Then
            Return False
        Else
            Return True
        End If

    End Function


End Class

''' <summary>
''' Holds one row of the preferences table with the same set-then-save pattern as preferences_web,
''' plus a bulk loader for default data.
''' </summary>
Public Class preferences
    Dim _ds_preferences As DataSet
    Dim _da_preferences As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Unset while Guid.Empty; the same holds for _preferences_locale_id.
    ''' </summary>
    Private _pref_id As System.Guid
    Private _ol_client_id As System.Nullable(Of Integer)
    Private _doc_storage_path_win As String
    Private _doc_storage_path_mac As String
    Private _doc_link_path_win As String
    Private _doc_link_path_mac As String
    Private _preferences_locale_id As System.Guid
    ''' <summary>
    ''' Every System.Nullable(Of Integer) field here is written only after its property has been
    ''' assigned at least once.
    ''' </summary>
    Private _preferences_printer_id As System.Nullable(Of Integer)
    Private _project_folder_prefix As String
    Private _project_document_prefix As String
    Private _project_number As String
    Private _default_area_unit_of_measure As String
    Private _data_template As String
    Private _summary_template As String
    Private _use_contact_address As System.Nullable(Of Integer)
    Private _rfp_number As String
    Private _use_contact_address_rfp As System.Nullable(Of Integer)
    Private _doc_filename_sequence_number As System.Nullable(Of Integer)
    Private _department As String
    Private _contact_document_prefix As String
    Private _flag_use_tasks_for_time As System.Nullable(Of Integer)
    Private _flag_csi_format As System.Nullable(Of Integer)


    Public Property pref_id() As System.Guid
        Get
            Return _pref_id
        End Get
        Set(ByVal value As System.Guid)
            _pref_id = value
        End Set
    End Property

    ''' <summary>
    ''' Like every Integer property backed by a nullable in this class, reading before a set throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property doc_storage_path_win() As String
        Get
            Return _doc_storage_path_win
        End Get
        Set(ByVal value As String)
            _doc_storage_path_win = value
        End Set
    End Property

    Public Property doc_storage_path_mac() As String
        Get
            Return _doc_storage_path_mac
        End Get
        Set(ByVal value As String)
            _doc_storage_path_mac = value
        End Set
    End Property

    Public Property doc_link_path_win() As String
        Get
            Return _doc_link_path_win
        End Get
        Set(ByVal value As String)
            _doc_link_path_win = value
        End Set
    End Property

    Public Property doc_link_path_mac() As String
        Get
            Return _doc_link_path_mac
        End Get
        Set(ByVal value As String)
            _doc_link_path_mac = value
        End Set
    End Property

    Public Property preferences_locale_id() As System.Guid
        Get
            Return _preferences_locale_id
        End Get
        Set(ByVal value As System.Guid)
            _preferences_locale_id = value
        End Set
    End Property

    Public Property preferences_printer_id() As Integer
        Get
            Return _preferences_printer_id
        End Get
        Set(ByVal value As Integer)
            _preferences_printer_id = value
        End Set
    End Property

    Public Property project_folder_prefix() As String
        Get
            Return _project_folder_prefix
        End Get
        Set(ByVal value As String)
            _project_folder_prefix = value
        End Set
    End Property

    Public Property project_document_prefix() As String
        Get
            Return _project_document_prefix
        End Get
        Set(ByVal value As String)
            _project_document_prefix = value
        End Set
    End Property

    Public Property project_number() As String
        Get
            Return _project_number
        End Get
        Set(ByVal value As String)
            _project_number = value
        End Set
    End Property

    Public Property default_area_unit_of_measure() As String
        Get
            Return _default_area_unit_of_measure
        End Get
        Set(ByVal value As String)
            _default_area_unit_of_measure = value
        End Set
    End Property

    Public Property data_template() As String
        Get
            Return _data_template
        End Get
        Set(ByVal value As String)
            _data_template = value
        End Set
    End Property

    Public Property summary_template() As String
        Get
            Return _summary_template
        End Get
        Set(ByVal value As String)
            _summary_template = value
        End Set
    End Property

    Public Property use_contact_address() As Integer
        Get
            Return _use_contact_address
        End Get
        Set(ByVal value As Integer)
            _use_contact_address = value
        End Set
    End Property

    Public Property rfp_number() As String
        Get
            Return _rfp_number
        End Get
        Set(ByVal value As String)
            _rfp_number = value
        End Set
    End Property

    Public Property use_contact_address_rfp() As Integer
        Get
            Return _use_contact_address_rfp
        End Get
        Set(ByVal value As Integer)
            _use_contact_address_rfp = value
        End Set
    End Property

    Public Property doc_filename_sequence_number() As Integer
        Get
            Return _doc_filename_sequence_number
        End Get
        Set(ByVal value As Integer)
            _doc_filename_sequence_number = value
        End Set
    End Property

    Public Property department() As String
        Get
            Return _department
        End Get
        Set(ByVal value As String)
            _department = value
        End Set
    End Property

    Public Property contact_document_prefix() As String
        Get
            Return _contact_document_prefix
        End Get
        Set(ByVal value As String)
            _contact_document_prefix = value
        End Set
    End Property

    Public Property flag_use_tasks_for_time() As Integer
        Get
            Return _flag_use_tasks_for_time
        End Get
        Set(ByVal value As Integer)
            _flag_use_tasks_for_time = value
        End Set
    End Property

    Public Property flag_csi_format() As Integer
        Get
            Return _flag_csi_format
        End Get
        Set(ByVal value As Integer)
            _flag_csi_format = value
        End Set
    End Property


    ''' <summary>
    ''' Starts with all twenty-two fields unset so a new instance writes nothing it was not given.
    ''' </summary>
    Public Sub New()

        fpSetVariableToNothing()

    End Sub

    Private Sub fpSetVariableToNothing()

        _pref_id = Nothing
        _ol_client_id = Nothing
        _doc_storage_path_win = Nothing
        _doc_storage_path_mac = Nothing
        _doc_link_path_win = Nothing
        _doc_link_path_mac = Nothing
        _preferences_locale_id = Nothing
        _preferences_printer_id = Nothing
        _project_folder_prefix = Nothing
        _project_document_prefix = Nothing
        _project_number = Nothing
        _default_area_unit_of_measure = Nothing
        _data_template = Nothing
        _summary_template = Nothing
        _use_contact_address = Nothing
        _rfp_number = Nothing
        _use_contact_address_rfp = Nothing
        _doc_filename_sequence_number = Nothing
        _department = Nothing
        _contact_document_prefix = Nothing
        _flag_use_tasks_for_time = Nothing
        _flag_csi_format = Nothing

    End Sub

    ''' <summary>
    ''' Same flow as Insert_preferences_web: empty-schema select, builder, one new row of the set
    ''' fields, then Update.
    ''' </summary>
    Public Function Insert_preferences() As Boolean

        ' Here the session value is cast to a SqlConnection object rather than read as a string;
        ' if that connection is closed, Fill opens it and closes it again afterwards.
        _da_preferences = New SqlClient.SqlDataAdapter("SELECT * FROM preferences WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences = New DataSet
        _da_preferences.Fill(_ds_preferences)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences)

        Dim myRow As DataRow
        myRow = _ds_preferences.Tables(0).NewRow
        myRow.BeginEdit()
        ' Twenty-two guarded copies follow, one per field; a field left unset leaves its column
        ' DBNull in the inserted row.
        If _pref_id <> Nothing Then myRow("pref_id") = _pref_id
        If _ol_client_id.HasValue Then myRow("ol_client_id") = _ol_client_id
        If _doc_storage_path_win IsNot Nothing Then myRow("doc_storage_path_win") = _doc_storage_path_win
        If _doc_storage_path_mac IsNot Nothing Then myRow("doc_storage_path_mac") = _doc_storage_path_mac
        If _doc_link_path_win IsNot Nothing Then myRow("doc_link_path_win") = _doc_link_path_win
        If _doc_link_path_mac IsNot Nothing Then myRow("doc_link_path_mac") = _doc_link_path_mac
        If _preferences_locale_id <> Nothing Then myRow("preferences_locale_id") = _preferences_locale_id
        If _preferences_printer_id.HasValue Then myRow("preferences_printer_id") = _preferences_printer_id
        If _project_folder_prefix IsNot Nothing Then myRow("project_folder_prefix") = _project_folder_prefix
        If _project_document_prefix IsNot Nothing Then myRow("project_document_prefix") = _project_document_prefix
        If _project_number IsNot Nothing Then myRow("project_number") = _project_number
        If _default_area_unit_of_measure IsNot Nothing Then myRow("default_area_unit_of_measure") = _default_area_unit_of_measure
        If _data_template IsNot Nothing Then myRow("data_template") = _data_template
        If _summary_template IsNot Nothing Then myRow("summary_template") = _summary_template
        If _use_contact_address.HasValue Then myRow("use_contact_address") = _use_contact_address
        If _rfp_number IsNot Nothing Then myRow("rfp_number") = _rfp_number
        If _use_contact_address_rfp.HasValue Then myRow("use_contact_address_rfp") = _use_contact_address_rfp
        If _doc_filename_sequence_number.HasValue Then myRow("doc_filename_sequence_number") = _doc_filename_sequence_number
        If _department IsNot Nothing Then myRow("department") = _department
        If _contact_document_prefix IsNot Nothing Then myRow("contact_document_prefix") = _contact_document_prefix
        If _flag_use_tasks_for_time.HasValue Then myRow("flag_use_tasks_for_time") = _flag_use_tasks_for_time
        If _flag_csi_format.HasValue Then myRow("flag_csi_format") = _flag_csi_format
        myRow.EndEdit()
        _ds_preferences.Tables(0).Rows.Add(myRow)

        _da_preferences.Update(_ds_preferences)

        Return True

    End Function

    ''' <summary>
    ''' Returns False when no preferences row has pref_id = p_id; otherwise applies the set fields
    ''' to that row and saves it.
    ''' </summary>
    Public Function Update_preferences(ByVal p_id As Guid) As Boolean

        ' The select returns at most the rows matching p_id, and only Rows(0) is edited below.
        _da_preferences = New SqlClient.SqlDataAdapter("SELECT * FROM preferences WHERE pref_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences = New DataSet
        _da_preferences.Fill(_ds_preferences)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences)

        If _ds_preferences.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            With _ds_preferences.Tables(0).Rows(0)
                .BeginEdit()
                ' Setting pref_id to a different Guid before calling this rewrites the row's key;
                ' leaving it unset keeps it.
                If _pref_id <> Nothing Then .Item("pref_id") = _pref_id
                If _ol_client_id.HasValue Then .Item("ol_client_id") = _ol_client_id
                If _doc_storage_path_win IsNot Nothing Then .Item("doc_storage_path_win") = _doc_storage_path_win
                If _doc_storage_path_mac IsNot Nothing Then .Item("doc_storage_path_mac") = _doc_storage_path_mac
                If _doc_link_path_win IsNot Nothing Then .Item("doc_link_path_win") = _doc_link_path_win
                If _doc_link_path_mac IsNot Nothing Then .Item("doc_link_path_mac") = _doc_link_path_mac
                If _preferences_locale_id <> Nothing Then .Item("preferences_locale_id") = _preferences_locale_id
                If _preferences_printer_id.HasValue Then .Item("preferences_printer_id") = _preferences_printer_id
                If _project_folder_prefix IsNot Nothing Then .Item("project_folder_prefix") = _project_folder_prefix
                If _project_document_prefix IsNot Nothing Then .Item("project_document_prefix") = _project_document_prefix
                If _project_number IsNot Nothing Then .Item("project_number") = _project_number
                If _default_area_unit_of_measure IsNot Nothing Then .Item("default_area_unit_of_measure") = _default_area_unit_of_measure
                If _data_template IsNot Nothing Then .Item("data_template") = _data_template
                If _summary_template IsNot Nothing Then .Item("summary_template") = _summary_template
                If _use_contact_address.HasValue Then .Item("use_contact_address") = _use_contact_address
                If _rfp_number IsNot Nothing Then .Item("rfp_number") = _rfp_number
                If _use_contact_address_rfp.HasValue Then .Item("use_contact_address_rfp") = _use_contact_address_rfp
                If _doc_filename_sequence_number.HasValue Then .Item("doc_filename_sequence_number") = _doc_filename_sequence_number
                If _department IsNot Nothing Then .Item("department") = _department
                If _contact_document_prefix IsNot Nothing Then .Item("contact_document_prefix") = _contact_document_prefix
                If _flag_use_tasks_for_time.HasValue Then .Item("flag_use_tasks_for_time") = _flag_use_tasks_for_time
                If _flag_csi_format.HasValue Then .Item("flag_csi_format") = _flag_csi_format
                .EndEdit()
            End With

            ' Update throws rather than returning False if the database rejects the change.
            _da_preferences.Update(_ds_preferences)

            Return True
        End If

    End Function

    ''' <summary>
    ''' Result 0 from ExecuteSql gives False and any other value gives True, as in the other Delete
    ''' methods.
    ''' </summary>
    Public Function Delete_preferences(ByVal p_id As Guid) As Boolean

        Dim strSQL As String
        Dim cnNative As SQLNative = New SQLNative
        Dim Results As Integer

        strSQL = "DELETE FROM preferences WHERE pref_id = '" & p_id.ToString & "';"

        Results = cnNative.ExecuteSql(strSQL, False)
        If Results = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Copies the rows of table sTableName from a local OLE DB file into the SQL Server table of
    ''' the same name, adding them as new rows. sTableName is ByRef but never reassigned. Any
    ''' failure is rethrown after both connections are released.
    ''' </summary>
    Public Sub gp_LoadSystemDefaults(ByRef sTableName As String, Optional ByVal whereClause As String = "")

        ' The source file is resolved from the folder one level above the current request's path,
        ' under Setting.
        Dim path As String = HttpContext.Current.Server.MapPath("..") & "\Setting\MasterDB.cdb"
        Dim cnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & path & ""
        Dim cnAccess As OleDb.OleDbConnection = Nothing
        Dim cnSql As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter
        Dim cb As SqlClient.SqlCommandBuilder
        Dim ds As DataSet = Nothing
        Dim dt As DataTable = Nothing
        Dim i As Integer
        Dim strSQL As String

        Try
            ' The destination connection comes from SQLNative's connection string rather than from
            ' the session value used by Insert and Update.
            cnSql = New System.Data.SqlClient.SqlConnection(New SQLNative().ConnectionString)
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = cnSql
            cnSql.Open()

            cnAccess = New OleDb.OleDbConnection(cnString)
            cnAccess.Open()

            strSQL = ""
            ' whereClause is appended verbatim, so it must carry its own WHERE keyword. Example:
            ' sTableName = "pref_milestones" with whereClause = "WHERE add_flag = 1" gives "SELECT
            ' * FROM pref_milestones WHERE add_flag = 1"; the empty default selects every row.
            strSQL = "SELECT * FROM " & sTableName & " " & whereClause & ""
            dt = gf_GetDataTableOLEDB(strSQL, cnAccess)

            'Set up table in destination db
            strSQL = "SELECT * FROM " & sTableName & " WHERE 1=2;"
            ds = New DataSet
            ' The builder attached here generates the INSERT that da.Update uses below.
            da = New SqlClient.SqlDataAdapter(strSQL, cnSql)
            cb = New SqlClient.SqlCommandBuilder(da)
            ' Naming the table in Fill lets the loop and Update address it as
            ' ds.Tables(sTableName).
            da.Fill(ds, sTableName)

            'Insert the data above into setup table
            Dim arr() As Object

            For i = 0 To dt.Rows.Count - 1
                ' ItemArray values are added by position, not by name, so the source and
                ' destination tables need the same columns in the same order with compatible
                ' types. A source row with more values than the destination has columns makes
                ' Rows.Add throw.
                arr = dt.Rows(i).ItemArray
                ds.Tables(sTableName).Rows.Add(arr)
                arr = Nothing
            Next

            ' Sends one INSERT for each added row; when the source returned no rows, the loop adds
            ' nothing and nothing is sent.
            da.Update(ds, sTableName)
            ds.Clear()

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs on success and failure alike; each object is checked for Nothing because an
            ' exception can occur before it is created.
            If Not (cnSql Is Nothing) Then
                cnSql.Close()
                cnSql.Dispose()
            End If

            If Not (cmd Is Nothing) Then
                cmd.Dispose()
            End If

            If Not (cnAccess Is Nothing) Then
                cnAccess.Dispose()
            End If

            If Not (cnSql Is Nothing) Then
                cnSql.Dispose()
            End If

            If Not (ds Is Nothing) Then
                ds.Dispose()
            End If

            If Not (dt Is Nothing) Then
                dt.Dispose()
            End If
        End Try

    End Sub

End Class

''' <summary>
''' Holds one pref_milestones row with the same pattern: set the wanted properties, then Insert,
''' Update by pref_milestone_id, or Delete by id.
''' </summary>
Public Class pref_milestones
    Dim _ds_pref_milestones As DataSet
    Dim _da_pref_milestones As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Each nullable field here, like _shuffle and _sort_order, is written only once its property
    ''' has been set; 0 counts as set.
    ''' </summary>
    Private _shuffle As System.Nullable(Of Integer)
    Private _description As String
    Private _sort_order As System.Nullable(Of Integer)
    Private _pref_milestone_id As System.Guid
    Private _ol_client_id As System.Nullable(Of Integer)
    Private _add_flag As System.Nullable(Of Integer)
    Private _pref_project_types_id As System.Guid


    ''' <summary>
    ''' Reading shuffle, sort_order, ol_client_id or add_flag before setting it throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Integer)
            _shuffle = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property

    Public Property pref_milestone_id() As System.Guid
        Get
            Return _pref_milestone_id
        End Get
        Set(ByVal value As System.Guid)
            _pref_milestone_id = value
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

    Public Property add_flag() As Integer
        Get
            Return _add_flag
        End Get
        Set(ByVal value As Integer)
            _add_flag = value
        End Set
    End Property

    Public Property pref_project_types_id() As System.Guid
        Get
            Return _pref_project_types_id
        End Get
        Set(ByVal value As System.Guid)
            _pref_project_types_id = value
        End Set
    End Property

    ''' <summary>
    ''' Resets every field so only later assignments reach the database.
    ''' </summary>
    Public Sub New()

        fpSetVariableToNothing()

    End Sub

    Private Sub fpSetVariableToNothing()

        _shuffle = Nothing
        _description = Nothing
        _sort_order = Nothing
        _pref_milestone_id = Nothing
        _ol_client_id = Nothing
        _add_flag = Nothing
        _pref_project_types_id = Nothing

    End Sub

    ''' <summary>
    ''' Adds one pref_milestones row from the set fields and returns True once Update succeeds.
    ''' </summary>
    Public Function Insert_pref_milestones() As Boolean

        ' The empty-schema select gives the builder the column layout it needs; the session value
        ' is read as a connection string here.
        _da_pref_milestones = New SqlClient.SqlDataAdapter("SELECT * FROM pref_milestones WHERE 1=2;", CStr(HttpContext.Current.Session("cnGlobal")))
        _ds_pref_milestones = New DataSet
        _da_pref_milestones.Fill(_ds_pref_milestones)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_milestones)

        Dim myRow As DataRow
        myRow = _ds_pref_milestones.Tables(0).NewRow
        myRow.BeginEdit()
        ' For example, an instance with only description and sort_order = 3 set inserts a row with
        ' those two columns and DBNull elsewhere, including pref_milestone_id.
        If _shuffle.HasValue Then myRow("shuffle") = _shuffle
        If _description IsNot Nothing Then myRow("description") = _description
        If _sort_order.HasValue Then myRow("sort_order") = _sort_order
        If _pref_milestone_id <> Nothing Then myRow("pref_milestone_id") = _pref_milestone_id
        If _ol_client_id.HasValue Then myRow("ol_client_id") = _ol_client_id
        If _add_flag.HasValue Then myRow("add_flag") = _add_flag
        If _pref_project_types_id <> Nothing Then myRow("pref_project_types_id") = _pref_project_types_id
        myRow.EndEdit()
        _ds_pref_milestones.Tables(0).Rows.Add(myRow)

        _da_pref_milestones.Update(_ds_pref_milestones)

        Return True

    End Function

    ''' <summary>
    ''' Returns False when no row has pref_milestone_id = p_id; otherwise overwrites the set columns
    ''' of that row and saves it.
    ''' </summary>
    Public Function Update_pref_milestones(ByVal p_id As Guid) As Boolean

        _da_pref_milestones = New SqlClient.SqlDataAdapter("SELECT * FROM pref_milestones WHERE pref_milestone_id = '" & p_id.ToString & "';", CStr(HttpContext.Current.Session("cnGlobal")))
        _ds_pref_milestones = New DataSet
        _da_pref_milestones.Fill(_ds_pref_milestones)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_milestones)

        If _ds_pref_milestones.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            With _ds_pref_milestones.Tables(0).Rows(0)
                .BeginEdit()
                If _shuffle.HasValue Then .Item("shuffle") = _shuffle
                If _description IsNot Nothing Then .Item("description") = _description
                If _sort_order.HasValue Then .Item("sort_order") = _sort_order
                ' Setting pref_milestone_id to a Guid other than p_id rewrites the row's key;
                ' leaving it unset keeps it.
                If _pref_milestone_id <> Nothing Then .Item("pref_milestone_id") = _pref_milestone_id
                If _ol_client_id.HasValue Then .Item("ol_client_id") = _ol_client_id
                If _add_flag.HasValue Then .Item("add_flag") = _add_flag
                If _pref_project_types_id <> Nothing Then .Item("pref_project_types_id") = _pref_project_types_id
                .EndEdit()
            End With

            ' Only this one Modified row is sent.
            _da_pref_milestones.Update(_ds_pref_milestones)

            Return True
        End If

    End Function

    ''' <summary>
    ''' Removes the row by pref_milestone_id through SQLNative, outside the adapter used by Insert
    ''' and Update.
    ''' </summary>
    Public Function Delete_pref_milestones(ByVal p_id As Guid) As Boolean

        Dim strSQL As String
        Dim cnNative As SQLNative = New SQLNative
        Dim Results As Integer

        strSQL = "DELETE FROM pref_milestones WHERE pref_milestone_id = '" & p_id.ToString & "';"

        Results = cnNative.ExecuteSql(strSQL, False)
        ' A result of 0 gives False and any other value gives True.
        If Results = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

End Class

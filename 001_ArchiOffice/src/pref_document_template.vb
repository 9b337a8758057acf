' Maps rows of the pref_document_template and pref_document_template_filter tables to objects
' whose properties mirror the columns, and writes them back through ADO.NET. A caller creates an
' instance, whose constructor clears the backing fields, sets only the properties it wants stored,
' and then calls Insert or Update. Those methods copy just the fields that hold a value into a
' DataRow and let a SqlCommandBuilder produce the SQL. Delete and the path lookup build their SQL
' text by hand instead. Insert, Update and the lookup use the connection stored in the current web
' session under "cnGlobal", so they only work inside an ASP.NET request where that session entry
' is set.
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Web.HttpContext
Imports ArchiOffice.mdlGeneral
Imports ArchiOffice.mdlData
Imports BQTimeLock2016Netx64


''' <summary>
''' Holds one template record. Each property reads or writes a private field, and the Integer and
''' DateTime properties wrap Nullable fields, so a column that was never set can be told apart from
''' one set to zero when the row is built.
''' </summary>
Public Class pref_document_template

	''' <summary>
	''' The dataset, adapter and command builder are rebuilt on each Insert or Update call. They are
	''' kept only as fields and carry nothing from one call to the next.
	''' </summary>
	Dim _ds_pref_document_template As DataSet
	Dim _da_pref_document_template As SqlDataAdapter
	Dim _cmdBuilder As SqlCommandBuilder
	''' <summary>
	''' Guid fields use the type's default value (Nothing) to mean "not set". Insert and Update skip
	''' any Guid equal to that default, so that value is never written to a column through this
	''' class.
	''' </summary>
	Dim _pref_document_template_id As System.Guid
	''' <summary>
	''' For Nullable fields, HasValue being false means Insert and Update leave the column alone.
	''' </summary>
	Dim _create_date As System.Nullable(Of DateTime)
	Dim _modify_date As System.Nullable(Of DateTime)
	Dim _file_description As String
	Dim _file_name As String
	Dim _file_title As String
	Dim _pref_document_type_id As System.Guid
	Dim _parent_id As System.Guid
	Dim _folder_level As System.Nullable(Of Integer)
	Dim _root_level_id As System.Guid
	Dim _is_top_level As System.Nullable(Of Integer)
	Dim _is_quick_doc As System.Nullable(Of Integer)
	Dim _restrict_users As System.Nullable(Of Integer)
	Dim _unique_for_project As System.Nullable(Of Integer)
	Dim _requires_contact_data As System.Nullable(Of Integer)
	Dim _requires_project_data As System.Nullable(Of Integer)
	Dim _macro_created_file As System.Nullable(Of Integer)
	Dim _add_to_projects As System.Nullable(Of Integer)
	Dim _is_envelope As System.Nullable(Of Integer)
	Dim _is_label As System.Nullable(Of Integer)
	Dim _is_invoice As System.Nullable(Of Integer)
	Dim _is_project_data_report As System.Nullable(Of Integer)
	Dim _is_project_summary_report As System.Nullable(Of Integer)
	Dim _is_project_report As System.Nullable(Of Integer)
	Dim _sort_order As System.Nullable(Of Integer)
	Dim _shuffle As System.Nullable(Of Integer)
	Dim _ol_client_id As System.Nullable(Of Integer)
	Dim _is_system_folder As System.Nullable(Of Integer)
	Dim _file_path_mac As String
	Dim _file_path_pc As String
	Dim _clc_file_type_id As System.Guid
	Dim _created_by_id As System.Guid
	Dim _modified_by_id As System.Guid
	Dim _is_new_doc_folder As System.Nullable(Of Integer)
	Dim _is_sequenced As System.Nullable(Of Integer)
	Dim _sequence_number As System.Nullable(Of Integer)
	Dim _temp_internal As System.Nullable(Of Integer)
	Dim _create_file_type_id As System.Guid
	Dim _invoice_report_file_join_id As System.Guid
	Dim _is_system_file As System.Nullable(Of Integer)
	Dim _file_unc_path As String

	Public Sub New()

		Call fpSetVariableToNothing()

	End Sub

	Public Property pref_document_template_id() As System.Guid
		Get
			Return _pref_document_template_id
		End Get
		Set(ByVal Value As System.Guid)
			_pref_document_template_id = Value
		End Set
	End Property

	''' <summary>
	''' The getter unwraps the Nullable with .Value, so reading it before a value is set throws
	''' InvalidOperationException. The same holds for every Integer-typed property in both classes.
	''' </summary>
	Public Property create_date() As DateTime
		Get
			Return _create_date.Value
		End Get
		Set(ByVal Value As DateTime)
			_create_date = Value
		End Set
	End Property

	Public Property modify_date() As DateTime
		Get
			Return _modify_date.Value
		End Get
		Set(ByVal Value As DateTime)
			_modify_date = Value
		End Set
	End Property

	''' <summary>
	''' String properties are written by Insert and Update whenever they are not Nothing, whatever
	''' their content.
	''' </summary>
	Public Property file_description() As String
		Get
			Return _file_description
		End Get
		Set(ByVal Value As String)
			_file_description = Value
		End Set
	End Property

	Public Property file_name() As String
		Get
			Return _file_name
		End Get
		Set(ByVal Value As String)
			_file_name = Value
		End Set
	End Property

	Public Property file_title() As String
		Get
			Return _file_title
		End Get
		Set(ByVal Value As String)
			_file_title = Value
		End Set
	End Property

	Public Property pref_document_type_id() As System.Guid
		Get
			Return _pref_document_type_id
		End Get
		Set(ByVal Value As System.Guid)
			_pref_document_type_id = Value
		End Set
	End Property

	Public Property parent_id() As System.Guid
		Get
			Return _parent_id
		End Get
		Set(ByVal Value As System.Guid)
			_parent_id = Value
		End Set
	End Property

	Public Property folder_level() As Integer
		Get
			Return _folder_level.Value
		End Get
		Set(ByVal Value As Integer)
			_folder_level = Value
		End Set
	End Property

	Public Property root_level_id() As System.Guid
		Get
			Return _root_level_id
		End Get
		Set(ByVal Value As System.Guid)
			_root_level_id = Value
		End Set
	End Property

	Public Property is_top_level() As Integer
		Get
			Return _is_top_level.Value
		End Get
		Set(ByVal Value As Integer)
			_is_top_level = Value
		End Set
	End Property

	Public Property is_quick_doc() As Integer
		Get
			Return _is_quick_doc.Value
		End Get
		Set(ByVal Value As Integer)
			_is_quick_doc = Value
		End Set
	End Property

	Public Property restrict_users() As Integer
		Get
			Return _restrict_users.Value
		End Get
		Set(ByVal Value As Integer)
			_restrict_users = Value
		End Set
	End Property

	Public Property unique_for_project() As Integer
		Get
			Return _unique_for_project.Value
		End Get
		Set(ByVal Value As Integer)
			_unique_for_project = Value
		End Set
	End Property

	Public Property requires_contact_data() As Integer
		Get
			Return _requires_contact_data.Value
		End Get
		Set(ByVal Value As Integer)
			_requires_contact_data = Value
		End Set
	End Property

	Public Property requires_project_data() As Integer
		Get
			Return _requires_project_data.Value
		End Get
		Set(ByVal Value As Integer)
			_requires_project_data = Value
		End Set
	End Property

	Public Property macro_created_file() As Integer
		Get
			Return _macro_created_file.Value
		End Get
		Set(ByVal Value As Integer)
			_macro_created_file = Value
		End Set
	End Property

	Public Property add_to_projects() As Integer
		Get
			Return _add_to_projects.Value
		End Get
		Set(ByVal Value As Integer)
			_add_to_projects = Value
		End Set
	End Property

	Public Property is_envelope() As Integer
		Get
			Return _is_envelope.Value
		End Get
		Set(ByVal Value As Integer)
			_is_envelope = Value
		End Set
	End Property

	Public Property is_label() As Integer
		Get
			Return _is_label.Value
		End Get
		Set(ByVal Value As Integer)
			_is_label = Value
		End Set
	End Property

	Public Property is_invoice() As Integer
		Get
			Return _is_invoice.Value
		End Get
		Set(ByVal Value As Integer)
			_is_invoice = Value
		End Set
	End Property

	Public Property is_project_data_report() As Integer
		Get
			Return _is_project_data_report.Value
		End Get
		Set(ByVal Value As Integer)
			_is_project_data_report = Value
		End Set
	End Property

	Public Property is_project_summary_report() As Integer
		Get
			Return _is_project_summary_report.Value
		End Get
		Set(ByVal Value As Integer)
			_is_project_summary_report = Value
		End Set
	End Property

	Public Property is_project_report() As Integer
		Get
			Return _is_project_report.Value
		End Get
		Set(ByVal Value As Integer)
			_is_project_report = Value
		End Set
	End Property

	Public Property sort_order() As Integer
		Get
			Return _sort_order.Value
		End Get
		Set(ByVal Value As Integer)
			_sort_order = Value
		End Set
	End Property

	Public Property shuffle() As Integer
		Get
			Return _shuffle.Value
		End Get
		Set(ByVal Value As Integer)
			_shuffle = Value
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

	Public Property is_system_folder() As Integer
		Get
			Return _is_system_folder.Value
		End Get
		Set(ByVal Value As Integer)
			_is_system_folder = Value
		End Set
	End Property

	Public Property file_path_mac() As String
		Get
			Return _file_path_mac
		End Get
		Set(ByVal Value As String)
			_file_path_mac = Value
		End Set
	End Property

	Public Property file_path_pc() As String
		Get
			Return _file_path_pc
		End Get
		Set(ByVal Value As String)
			_file_path_pc = Value
		End Set
	End Property

	Public Property clc_file_type_id() As System.Guid
		Get
			Return _clc_file_type_id
		End Get
		Set(ByVal Value As System.Guid)
			_clc_file_type_id = Value
		End Set
	End Property

	Public Property created_by_id() As System.Guid
		Get
			Return _created_by_id
		End Get
		Set(ByVal Value As System.Guid)
			_created_by_id = Value
		End Set
	End Property

	Public Property modified_by_id() As System.Guid
		Get
			Return _modified_by_id
		End Get
		Set(ByVal Value As System.Guid)
			_modified_by_id = Value
		End Set
	End Property

	Public Property is_new_doc_folder() As Integer
		Get
			Return _is_new_doc_folder.Value
		End Get
		Set(ByVal Value As Integer)
			_is_new_doc_folder = Value
		End Set
	End Property

	Public Property is_sequenced() As Integer
		Get
			Return _is_sequenced.Value
		End Get
		Set(ByVal Value As Integer)
			_is_sequenced = Value
		End Set
	End Property

	Public Property sequence_number() As Integer
		Get
			Return _sequence_number.Value
		End Get
		Set(ByVal Value As Integer)
			_sequence_number = Value
		End Set
	End Property

	Public Property temp_internal() As Integer
		Get
			Return _temp_internal.Value
		End Get
		Set(ByVal Value As Integer)
			_temp_internal = Value
		End Set
	End Property

	Public Property create_file_type_id() As System.Guid
		Get
			Return _create_file_type_id
		End Get
		Set(ByVal Value As System.Guid)
			_create_file_type_id = Value
		End Set
	End Property

	Public Property invoice_report_file_join_id() As System.Guid
		Get
			Return _invoice_report_file_join_id
		End Get
		Set(ByVal Value As System.Guid)
			_invoice_report_file_join_id = Value
		End Set
	End Property

	Public Property is_system_file() As Integer
		Get
			Return _is_system_file.Value
		End Get
		Set(ByVal Value As Integer)
			_is_system_file = Value
		End Set
	End Property

	''' <summary>
	''' Kept as given here. Insert and Update turn each "/" into "\" only when they copy the value
	''' into the row.
	''' </summary>
	Public Property file_unc_path() As String
		Get
			Return _file_unc_path
		End Get
		Set(ByVal Value As String)
			_file_unc_path = Value
		End Set
	End Property

	''' <summary>
	''' Resets the backing fields to their unset state. Nothing clears HasValue on a Nullable, gives
	''' a null reference for a String and gives the default Guid for a Guid. It runs from the
	''' constructor, so a fresh object writes no columns until its properties are assigned.
	''' </summary>
	Private Sub fpSetVariableToNothing()
		Me._pref_document_template_id = Nothing
		Me._create_date = Nothing
		Me._modify_date = Nothing
		Me._file_description = Nothing
		Me._file_name = Nothing
		Me._file_title = Nothing
		Me._pref_document_type_id = Nothing
		Me._folder_level = Nothing
		Me._root_level_id = Nothing
		Me._is_top_level = Nothing
		Me._is_quick_doc = Nothing
		Me._restrict_users = Nothing
		Me._unique_for_project = Nothing
		Me._requires_contact_data = Nothing
		Me._requires_project_data = Nothing
		Me._macro_created_file = Nothing
		Me._add_to_projects = Nothing
		Me._is_envelope = Nothing
		Me._is_label = Nothing
		Me._is_invoice = Nothing
		Me._is_project_data_report = Nothing
		Me._is_project_summary_report = Nothing
		Me._is_project_report = Nothing
		Me._sort_order = Nothing
		Me._shuffle = Nothing
		Me._ol_client_id = Nothing
		Me._is_system_folder = Nothing
		Me._file_path_mac = Nothing
		Me._file_path_pc = Nothing
		Me._clc_file_type_id = Nothing
		Me._created_by_id = Nothing
		Me._modified_by_id = Nothing
		Me._is_new_doc_folder = Nothing
		Me._is_sequenced = Nothing
		Me._sequence_number = Nothing
		Me._temp_internal = Nothing
		Me._create_file_type_id = Nothing
		Me._invoice_report_file_join_id = Nothing
		Me._is_system_file = Nothing
		Me._file_unc_path = Nothing
	End Sub

	''' <summary>
	''' Looks up a template's id by exact match on file_unc_path. Each single quote is doubled so
	''' the path stays inside the SQL literal, e.g. it's.docx becomes it''s.docx. No slash
	''' conversion happens here, while Insert and Update store the path with backslashes, so callers
	''' must pass the backslash form to match a saved row. The result is whatever
	''' gf_ExecuteQueryScalar returns, typed as Object.
	''' </summary>
	Public Shared Function gf_GetIdFromPath(pPath As String) As Object
		Return mdlData.gf_ExecuteQueryScalar("SELECT pref_document_template_id From pref_document_template WHERE file_unc_path = '" & Replace(pPath, "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
	End Function

	''' <summary>
	''' Adds one row built from the fields that hold a value. It returns True once the adapter's
	''' Update finishes; a database error surfaces as an exception rather than as False.
	''' </summary>
	Public Function Insert_pref_document_template() As Boolean
		'Insert a new row in the pref_document_template table
		_da_pref_document_template = New SqlDataAdapter("SELECT * FROM pref_document_template WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_pref_document_template = New DataSet()
		' The SELECT with WHERE 1=2 matches no rows, so Fill only builds an empty table carrying
		' the column schema. NewRow needs that schema, and the command builder derives its INSERT
		' from the same SELECT.
		_da_pref_document_template.Fill(_ds_pref_document_template)
		' Creating the builder binds it to this adapter. Without it, the adapter has no insert
		' command to run when Update is called.
		_cmdBuilder = New SqlCommandBuilder(_da_pref_document_template)
		Dim _drNew As DataRow = _ds_pref_document_template.Tables(0).NewRow()
		_drNew.BeginEdit()
		' Each block below copies one field only if it is set, so columns whose fields are unset
		' get no value assigned in the new row. The key is handled the same way, so a caller that
		' wants a specific id must set pref_document_template_id before calling.
		If _pref_document_template_id <> Nothing Then
			_drNew("pref_document_template_id") = _pref_document_template_id
		End If
		' Assigning a Nullable that has a value stores just its inner DateTime or Integer in the
		' column.
		If _create_date IsNot Nothing Then
			_drNew("create_date") = _create_date
		End If
		If _modify_date IsNot Nothing Then
			_drNew("modify_date") = _modify_date
		End If
		If _file_description IsNot Nothing Then
			_drNew("file_description") = _file_description
		End If
		If _file_name IsNot Nothing Then
			_drNew("file_name") = _file_name
		End If
		If _file_title IsNot Nothing Then
			_drNew("file_title") = _file_title
		End If
		If _pref_document_type_id <> Nothing Then
			_drNew("pref_document_type_id") = _pref_document_type_id
		End If
		If _parent_id <> Nothing Then
			_drNew("parent_id") = _parent_id
		End If
		If _folder_level IsNot Nothing Then
			_drNew("folder_level") = _folder_level
		End If
		If _root_level_id <> Nothing Then
			_drNew("root_level_id") = _root_level_id
		End If
		If _is_top_level IsNot Nothing Then
			_drNew("is_top_level") = _is_top_level
		End If
		If _is_quick_doc IsNot Nothing Then
			_drNew("is_quick_doc") = _is_quick_doc
		End If
		If _restrict_users IsNot Nothing Then
			_drNew("restrict_users") = _restrict_users
		End If
		If _unique_for_project IsNot Nothing Then
			_drNew("unique_for_project") = _unique_for_project
		End If
		If _requires_contact_data IsNot Nothing Then
			_drNew("requires_contact_data") = _requires_contact_data
		End If
		If _requires_project_data IsNot Nothing Then
			_drNew("requires_project_data") = _requires_project_data
		End If
		If _macro_created_file IsNot Nothing Then
			_drNew("macro_created_file") = _macro_created_file
		End If
		If _add_to_projects IsNot Nothing Then
			_drNew("add_to_projects") = _add_to_projects
		End If
		If _is_envelope IsNot Nothing Then
			_drNew("is_envelope") = _is_envelope
		End If
		If _is_label IsNot Nothing Then
			_drNew("is_label") = _is_label
		End If
		If _is_invoice IsNot Nothing Then
			_drNew("is_invoice") = _is_invoice
		End If
		If _is_project_data_report IsNot Nothing Then
			_drNew("is_project_data_report") = _is_project_data_report
		End If
		If _is_project_summary_report IsNot Nothing Then
			_drNew("is_project_summary_report") = _is_project_summary_report
		End If
		If _is_project_report IsNot Nothing Then
			_drNew("is_project_report") = _is_project_report
		End If
		If _sort_order IsNot Nothing Then
			_drNew("sort_order") = _sort_order
		End If
		If _shuffle IsNot Nothing Then
			_drNew("shuffle") = _shuffle
		End If
		If _ol_client_id IsNot Nothing Then
			_drNew("ol_client_id") = _ol_client_id
		End If
		If _is_system_folder IsNot Nothing Then
			_drNew("is_system_folder") = _is_system_folder
		End If
		If _file_path_mac IsNot Nothing Then
			_drNew("file_path_mac") = _file_path_mac
		End If
		If _file_path_pc IsNot Nothing Then
			_drNew("file_path_pc") = _file_path_pc
		End If
		If _clc_file_type_id <> Nothing Then
			_drNew("clc_file_type_id") = _clc_file_type_id
		End If
		If _created_by_id <> Nothing Then
			_drNew("created_by_id") = _created_by_id
		End If
		If _modified_by_id <> Nothing Then
			_drNew("modified_by_id") = _modified_by_id
		End If
		If _is_new_doc_folder IsNot Nothing Then
			_drNew("is_new_doc_folder") = _is_new_doc_folder
		End If
		If _is_sequenced IsNot Nothing Then
			_drNew("is_sequenced") = _is_sequenced
		End If
		If _sequence_number IsNot Nothing Then
			_drNew("sequence_number") = _sequence_number
		End If
		If _temp_internal IsNot Nothing Then
			_drNew("temp_internal") = _temp_internal
		End If
		If _create_file_type_id <> Nothing Then
			_drNew("create_file_type_id") = _create_file_type_id
		End If
		If _invoice_report_file_join_id <> Nothing Then
			_drNew("invoice_report_file_join_id") = _invoice_report_file_join_id
		End If
		If _is_system_file IsNot Nothing Then
			_drNew("is_system_file") = _is_system_file
		End If
		If _file_unc_path IsNot Nothing Then
			' Slashes become backslashes, e.g. x/y/a.docx is saved as x\y\a.docx. gf_GetIdFromPath
			' compares against this stored form.
			_drNew("file_unc_path") = _file_unc_path.Replace("/", "\")
		End If
		_drNew.EndEdit()
		' The row must be added to the table before Update, because the adapter only sends rows
		' whose state is Added, Modified or Deleted; a detached row would be skipped.
		_ds_pref_document_template.Tables(0).Rows.Add(_drNew)
		' Runs the generated INSERT for the single added row on the session connection.
		_da_pref_document_template.Update(_ds_pref_document_template)
		Return True
	End Function

	''' <summary>
	''' Loads the row whose key is p_id and overwrites only the columns whose fields are set,
	''' leaving every other stored value as it was. It returns False when no row has that id and
	''' True after saving. Set the properties to change first, then call this with the row's key.
	''' </summary>
	Public Function Update_pref_document_template(ByVal p_id As System.Guid) As Boolean
		'Update row in pref_document_template table with Primary Key of 'p_id'
		_da_pref_document_template = New SqlDataAdapter("SELECT * FROM pref_document_template WHERE pref_document_template_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_pref_document_template = New DataSet()
		_da_pref_document_template.Fill(_ds_pref_document_template)
		' The builder can only produce an UPDATE when the SELECT returns the table's primary key
		' or a unique column, which SELECT * does. By default it also matches the originally
		' loaded values, so if the row changed in the database after Fill, Update raises
		' DBConcurrencyException.
		_cmdBuilder = New SqlCommandBuilder(_da_pref_document_template)
		' Zero rows means the id is unknown. Nothing is written in that case.
		If _ds_pref_document_template.Tables(0).Rows.Count = 0 Then
			Return False
		Else
			' The loaded row is edited in place, so the adapter sends its changes as an UPDATE
			' rather than an INSERT.
			Dim _drNew As DataRow = _ds_pref_document_template.Tables(0).Rows(0)
			_drNew.BeginEdit()
			' If pref_document_template_id is set and differs from p_id, this assigns a new value
			' to the key column, so the stored key itself changes when the row is saved.
			If _pref_document_template_id <> Nothing Then
				_drNew("pref_document_template_id") = _pref_document_template_id
			End If
			If _create_date IsNot Nothing Then
				_drNew("create_date") = _create_date
			End If
			If _modify_date IsNot Nothing Then
				_drNew("modify_date") = _modify_date
			End If
			If _file_description IsNot Nothing Then
				_drNew("file_description") = _file_description
			End If
			If _file_name IsNot Nothing Then
				_drNew("file_name") = _file_name
			End If
			If _file_title IsNot Nothing Then
				_drNew("file_title") = _file_title
			End If
			' Guid columns here are overwritten only when the field differs from the default Guid,
			' so this method cannot set such a column back to that default.
			If _pref_document_type_id <> Nothing Then
				_drNew("pref_document_type_id") = _pref_document_type_id
			End If
			If _parent_id <> Nothing Then
				_drNew("parent_id") = _parent_id
			End If
			If _folder_level IsNot Nothing Then
				_drNew("folder_level") = _folder_level
			End If
			If _root_level_id <> Nothing Then
				_drNew("root_level_id") = _root_level_id
			End If
			If _is_top_level IsNot Nothing Then
				_drNew("is_top_level") = _is_top_level
			End If
			If _is_quick_doc IsNot Nothing Then
				_drNew("is_quick_doc") = _is_quick_doc
			End If
			If _restrict_users IsNot Nothing Then
				_drNew("restrict_users") = _restrict_users
			End If
			If _unique_for_project IsNot Nothing Then
				_drNew("unique_for_project") = _unique_for_project
			End If
			If _requires_contact_data IsNot Nothing Then
				_drNew("requires_contact_data") = _requires_contact_data
			End If
			If _requires_project_data IsNot Nothing Then
				_drNew("requires_project_data") = _requires_project_data
			End If
			If _macro_created_file IsNot Nothing Then
				_drNew("macro_created_file") = _macro_created_file
			End If
			If _add_to_projects IsNot Nothing Then
				_drNew("add_to_projects") = _add_to_projects
			End If
			If _is_envelope IsNot Nothing Then
				_drNew("is_envelope") = _is_envelope
			End If
			If _is_label IsNot Nothing Then
				_drNew("is_label") = _is_label
			End If
			If _is_invoice IsNot Nothing Then
				_drNew("is_invoice") = _is_invoice
			End If
			If _is_project_data_report IsNot Nothing Then
				_drNew("is_project_data_report") = _is_project_data_report
			End If
			If _is_project_summary_report IsNot Nothing Then
				_drNew("is_project_summary_report") = _is_project_summary_report
			End If
			If _is_project_report IsNot Nothing Then
				_drNew("is_project_report") = _is_project_report
			End If
			If _sort_order IsNot Nothing Then
				_drNew("sort_order") = _sort_order
			End If
			If _shuffle IsNot Nothing Then
				_drNew("shuffle") = _shuffle
			End If
			If _ol_client_id IsNot Nothing Then
				_drNew("ol_client_id") = _ol_client_id
			End If
			If _is_system_folder IsNot Nothing Then
				_drNew("is_system_folder") = _is_system_folder
			End If
			If _file_path_mac IsNot Nothing Then
				_drNew("file_path_mac") = _file_path_mac
			End If
			If _file_path_pc IsNot Nothing Then
				_drNew("file_path_pc") = _file_path_pc
			End If
			If _clc_file_type_id <> Nothing Then
				_drNew("clc_file_type_id") = _clc_file_type_id
			End If
			If _created_by_id <> Nothing Then
				_drNew("created_by_id") = _created_by_id
			End If
			If _modified_by_id <> Nothing Then
				_drNew("modified_by_id") = _modified_by_id
			End If
			If _is_new_doc_folder IsNot Nothing Then
				_drNew("is_new_doc_folder") = _is_new_doc_folder
			End If
			If _is_sequenced IsNot Nothing Then
				_drNew("is_sequenced") = _is_sequenced
			End If
			If _sequence_number IsNot Nothing Then
				_drNew("sequence_number") = _sequence_number
			End If
			If _temp_internal IsNot Nothing Then
				_drNew("temp_internal") = _temp_internal
			End If
			If _create_file_type_id <> Nothing Then
				_drNew("create_file_type_id") = _create_file_type_id
			End If
			If _invoice_report_file_join_id <> Nothing Then
				_drNew("invoice_report_file_join_id") = _invoice_report_file_join_id
			End If
			If _is_system_file IsNot Nothing Then
				_drNew("is_system_file") = _is_system_file
			End If
			If _file_unc_path IsNot Nothing Then
				' Same slash conversion as Insert, so an updated path stays matchable by
				' gf_GetIdFromPath.
				_drNew("file_unc_path") = _file_unc_path.Replace("/", "\")
			End If
			_drNew.EndEdit()
			' Runs the generated UPDATE against the session connection. True is returned only
			' after this completes without an exception.
			_da_pref_document_template.Update(_ds_pref_document_template)
			Return True
		End If
	End Function

	''' <summary>
	''' Removes the row with key p_id by passing a hand-built DELETE to SQLNative.ExecuteSql. It
	''' reports False when the returned count is zero, e.g. when no row had that id, and True
	''' otherwise. It does not use the adapter fields or the session connection lookup that Insert
	''' and Update use.
	''' </summary>
	Public Function Delete_pref_document_template(ByVal p_id As Guid) As Boolean
		Dim cmdString As String = "DELETE FROM pref_document_template WHERE pref_document_template_id = '" & p_id.ToString & "';"
		Dim mySQLNative As New SQLNative
		Dim rowsDeleted As Integer = mySQLNative.ExecuteSql(cmdString, False)
		If rowsDeleted = 0 Then
			Return False
		End If
		Return True
	End Function

End Class


''' <summary>
''' Applies the same pattern as pref_document_template to the pref_document_template_filter table,
''' whose key column is pref_doc_template_filter_id. Values stay in fields until Insert or Update
''' copies the set ones into a DataRow, and the Integer properties throw on read while unset.
''' </summary>
Public Class pref_document_template_filter

	''' <summary>
	''' These three fields are recreated by each Insert or Update and keep nothing between calls.
	''' </summary>
	Dim _ds_pref_document_template_filter As DataSet
	Dim _da_pref_document_template_filter As SqlDataAdapter
	Dim _cmdBuilder As SqlCommandBuilder
	''' <summary>
	''' The key field is named pref_doc_template_filter_id, shorter than the table name, and Update
	''' and Delete must use that column name in their WHERE clauses.
	''' </summary>
	Dim _pref_doc_template_filter_id As System.Guid
	Dim _user_id As System.Guid
	Dim _ol_client_id As System.Nullable(Of Integer)
	Dim _use_filter As System.Nullable(Of Integer)
	Dim _name_starts_with As String
	Dim _name_contains As String
	Dim _name_filter_and_or As String
	Dim _is_quick_doc As System.Nullable(Of Integer)
	Dim _pref_document_type_id As System.Guid

	Public Sub New()

		Call fpSetVariableToNothing()

	End Sub

	Public Property pref_doc_template_filter_id() As System.Guid
		Get
			Return _pref_doc_template_filter_id
		End Get
		Set(ByVal Value As System.Guid)
			_pref_doc_template_filter_id = Value
		End Set
	End Property

	Public Property user_id() As System.Guid
		Get
			Return _user_id
		End Get
		Set(ByVal Value As System.Guid)
			_user_id = Value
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

	Public Property use_filter() As Integer
		Get
			Return _use_filter.Value
		End Get
		Set(ByVal Value As Integer)
			_use_filter = Value
		End Set
	End Property

	Public Property name_starts_with() As String
		Get
			Return _name_starts_with
		End Get
		Set(ByVal Value As String)
			_name_starts_with = Value
		End Set
	End Property

	Public Property name_contains() As String
		Get
			Return _name_contains
		End Get
		Set(ByVal Value As String)
			_name_contains = Value
		End Set
	End Property

	Public Property name_filter_and_or() As String
		Get
			Return _name_filter_and_or
		End Get
		Set(ByVal Value As String)
			_name_filter_and_or = Value
		End Set
	End Property

	Public Property is_quick_doc() As Integer
		Get
			Return _is_quick_doc.Value
		End Get
		Set(ByVal Value As Integer)
			_is_quick_doc = Value
		End Set
	End Property

	Public Property pref_document_type_id() As System.Guid
		Get
			Return _pref_document_type_id
		End Get
		Set(ByVal Value As System.Guid)
			_pref_document_type_id = Value
		End Set
	End Property

	''' <summary>
	''' Clears all nine value fields, so a new filter object writes only the columns assigned
	''' afterwards.
	''' </summary>
	Private Sub fpSetVariableToNothing()
		Me._pref_doc_template_filter_id = Nothing
		Me._user_id = Nothing
		Me._ol_client_id = Nothing
		Me._use_filter = Nothing
		Me._name_starts_with = Nothing
		Me._name_contains = Nothing
		Me._name_filter_and_or = Nothing
		Me._is_quick_doc = Nothing
		Me._pref_document_type_id = Nothing
	End Sub

	''' <summary>
	''' Uses the same empty-schema technique as Insert_pref_document_template. WHERE 1=2 loads the
	''' columns but no rows, the builder supplies the INSERT, and only fields that are set reach the
	''' new row. The only value this method returns is True; failures arrive as exceptions.
	''' </summary>
	Public Function Insert_pref_document_template_filter() As Boolean
		'Insert a new row in the pref_document_template_filter table
		_da_pref_document_template_filter = New SqlDataAdapter("SELECT * FROM pref_document_template_filter WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_pref_document_template_filter = New DataSet()
		_da_pref_document_template_filter.Fill(_ds_pref_document_template_filter)
		' The builder must exist before Update runs, or the adapter has no INSERT to send for the
		' added row.
		_cmdBuilder = New SqlCommandBuilder(_da_pref_document_template_filter)
		Dim _drNew As DataRow = _ds_pref_document_template_filter.Tables(0).NewRow()
		_drNew.BeginEdit()
		' The key is copied only when it differs from the default Guid, so callers that need a
		' known id must assign it first.
		If _pref_doc_template_filter_id <> Nothing Then
			_drNew("pref_doc_template_filter_id") = _pref_doc_template_filter_id
		End If
		If _user_id <> Nothing Then
			_drNew("user_id") = _user_id
		End If
		If _ol_client_id IsNot Nothing Then
			_drNew("ol_client_id") = _ol_client_id
		End If
		If _use_filter IsNot Nothing Then
			_drNew("use_filter") = _use_filter
		End If
		' The three name fields are stored as given; nothing here checks their content or the
		' value of name_filter_and_or.
		If _name_starts_with IsNot Nothing Then
			_drNew("name_starts_with") = _name_starts_with
		End If
		If _name_contains IsNot Nothing Then
			_drNew("name_contains") = _name_contains
		End If
		If _name_filter_and_or IsNot Nothing Then
			_drNew("name_filter_and_or") = _name_filter_and_or
		End If
		If _is_quick_doc IsNot Nothing Then
			_drNew("is_quick_doc") = _is_quick_doc
		End If
		If _pref_document_type_id <> Nothing Then
			_drNew("pref_document_type_id") = _pref_document_type_id
		End If
		_drNew.EndEdit()
		' The row must be in the table before Update, or the adapter will not see it as Added.
		_ds_pref_document_template_filter.Tables(0).Rows.Add(_drNew)
		_da_pref_document_template_filter.Update(_ds_pref_document_template_filter)
		Return True
	End Function

	''' <summary>
	''' Loads the filter row with key p_id, overwrites only the columns whose fields are set, and
	''' saves. It returns False when no such row exists and True after a successful save. Assigning
	''' a different pref_doc_template_filter_id changes the stored key.
	''' </summary>
	Public Function Update_pref_document_template_filter(ByVal p_id As System.Guid) As Boolean
		'Update row in pref_document_template_filter table with Primary Key of 'p_id'
		_da_pref_document_template_filter = New SqlDataAdapter("SELECT * FROM pref_document_template_filter WHERE pref_doc_template_filter_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_pref_document_template_filter = New DataSet()
		_da_pref_document_template_filter.Fill(_ds_pref_document_template_filter)
		' Binding the builder here gives Update a generated UPDATE command. That command relies on
		' the key column being in the SELECT * results and, by default, on the row being unchanged
		' since Fill.
		_cmdBuilder = New SqlCommandBuilder(_da_pref_document_template_filter)
		' An unknown id returns False before any field is touched.
		If _ds_pref_document_template_filter.Tables(0).Rows.Count = 0 Then
			Return False
		Else
			Dim _drNew As DataRow = _ds_pref_document_template_filter.Tables(0).Rows(0)
			_drNew.BeginEdit()
			If _pref_doc_template_filter_id <> Nothing Then
				_drNew("pref_doc_template_filter_id") = _pref_doc_template_filter_id
			End If
			If _user_id <> Nothing Then
				_drNew("user_id") = _user_id
			End If
			If _ol_client_id IsNot Nothing Then
				_drNew("ol_client_id") = _ol_client_id
			End If
			If _use_filter IsNot Nothing Then
				_drNew("use_filter") = _use_filter
			End If
			If _name_starts_with IsNot Nothing Then
				_drNew("name_starts_with") = _name_starts_with
			End If
			If _name_contains IsNot Nothing Then
				_drNew("name_contains") = _name_contains
			End If
			If _name_filter_and_or IsNot Nothing Then
				_drNew("name_filter_and_or") = _name_filter_and_or
			End If
			If _is_quick_doc IsNot Nothing Then
				_drNew("is_quick_doc") = _is_quick_doc
			End If
			If _pref_document_type_id <> Nothing Then
				_drNew("pref_document_type_id") = _pref_document_type_id
			End If
			_drNew.EndEdit()
			' Sends the edited row back as an UPDATE on the session connection.
			_da_pref_document_template_filter.Update(_ds_pref_document_template_filter)
			Return True
		End If
	End Function

	''' <summary>
	''' Deletes the filter row with key p_id through SQLNative.ExecuteSql. A returned count of zero
	''' is reported as False, and any other count as True.
	''' </summary>
	Public Function Delete_pref_document_template_filter(ByVal p_id As Guid) As Boolean
		Dim cmdString As String = "DELETE FROM pref_document_template_filter WHERE pref_doc_template_filter_id = '" & p_id.ToString & "';"
		Dim mySQLNative As New SQLNative
		Dim rowsDeleted As Integer = mySQLNative.ExecuteSql(cmdString, False)
		If rowsDeleted = 0 Then
			Return False
		End If
		Return True
	End Function

End Class

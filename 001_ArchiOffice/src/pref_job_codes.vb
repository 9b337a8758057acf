' Maps one pref_job_codes row onto nullable fields and writes it through ADO.NET. A caller sets
' only the properties it wants stored, then calls Insert_pref_job_codes to add a row or
' Update_pref_job_codes with a key to change an existing one. Both methods copy every field that
' holds a value into a DataRow and let a SqlCommandBuilder generate the SQL, so fields left unset
' are skipped. Delete_pref_job_codes goes around the adapter and sends a DELETE through SQLNative.
' All database work uses the SqlConnection kept in the ASP.NET session under "cnGlobal".
Imports System.Data.SqlClient
Imports System.Web


Public Class pref_job_codes


	''' <summary>
	''' These three are rebuilt by every Insert or Update call, so nothing from an earlier call
	''' carries over.
	''' </summary>
	Private _ds_pref_job_codes As DataSet
	Private _da_pref_job_codes As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder

	Private _pref_job_code_id As Guid
	Public Property pref_job_code_id() As Guid
		Get
			Return _pref_job_code_id
		End Get
		Set(ByVal Value As Guid)
			_pref_job_code_id = Value
		End Set
	End Property

	Private _pref_project_types_id As Guid
	Public Property pref_project_types_id() As Guid
		Get
			Return _pref_project_types_id
		End Get
		Set(ByVal Value As Guid)
			_pref_project_types_id = Value
		End Set
	End Property

	''' <summary>
	''' Value types are held as Nullable so that "not set" differs from 0. The getter reads .Value,
	''' which throws InvalidOperationException if the property was never assigned, so read it only
	''' after setting it. The same holds for every Nullable-backed property here.
	''' </summary>
	Private _cap_flag As Nullable(Of Integer)
	Public Property cap_flag() As Integer
		Get
			Return _cap_flag.Value
		End Get
		Set(ByVal Value As Integer)
			_cap_flag = Value
		End Set
	End Property

	Private _sort_order As Nullable(Of Integer)
	Public Property sort_order() As Integer
		Get
			Return _sort_order.Value
		End Get
		Set(ByVal Value As Integer)
			_sort_order = Value
		End Set
	End Property

	Private _bill_rate As Nullable(Of Double)
	Public Property bill_rate() As Double
		Get
			Return _bill_rate.Value
		End Get
		Set(ByVal Value As Double)
			_bill_rate = Value
		End Set
	End Property

	Private _shuffle As Nullable(Of Integer)
	Public Property shuffle() As Integer
		Get
			Return _shuffle.Value
		End Get
		Set(ByVal Value As Integer)
			_shuffle = Value
		End Set
	End Property

	Private _active_flag As Nullable(Of Integer)
	Public Property active_flag() As Integer
		Get
			Return _active_flag.Value
		End Get
		Set(ByVal Value As Integer)
			_active_flag = Value
		End Set
	End Property

	Private _add_flag As Nullable(Of Integer)
	Public Property add_flag() As Integer
		Get
			Return _add_flag.Value
		End Get
		Set(ByVal Value As Integer)
			_add_flag = Value
		End Set
	End Property

	Private _ol_client_id As Nullable(Of Integer)
	Public Property ol_client_id() As Integer
		Get
			Return _ol_client_id.Value
		End Get
		Set(ByVal Value As Integer)
			_ol_client_id = Value
		End Set
	End Property

	Private _description As String
	Public Property description() As String
		Get
			Return _description
		End Get
		Set(ByVal Value As String)
			_description = Value
		End Set
	End Property

	Private _parent_id As Guid
	Public Property parent_id() As Guid
		Get
			Return _parent_id
		End Get
		Set(ByVal Value As Guid)
			_parent_id = Value
		End Set
	End Property
	Private _tax_rate_percent As Nullable(Of Double)
	Public Property tax_rate_percent() As Double
		Get
			Return _tax_rate_percent.Value
		End Get
		Set(ByVal Value As Double)
			_tax_rate_percent = Value
		End Set
	End Property
	Private _use_tax_rate_1 As Nullable(Of Integer)
	Public Property use_tax_rate_1() As Integer
		Get
			Return _use_tax_rate_1.Value
		End Get
		Set(ByVal Value As Integer)
			_use_tax_rate_1 = Value
		End Set
	End Property

	Private _use_tax_rate_2 As Nullable(Of Integer)
	Public Property use_tax_rate_2() As Integer
		Get
			Return _use_tax_rate_2.Value
		End Get
		Set(ByVal Value As Integer)
			_use_tax_rate_2 = Value
		End Set
	End Property

	Private _qblinkid As String
	Public Property qblinkid() As String
		Get
			Return _qblinkid
		End Get
		Set(ByVal Value As String)
			_qblinkid = Value
		End Set
	End Property

	Private _modify_date As Nullable(Of Date)
	Public Property modify_date() As Date
		Get
			Return _modify_date.Value
		End Get
		Set(ByVal Value As Date)
			_modify_date = Value
		End Set
	End Property


	''' <summary>
	''' Clears every field, so each Nullable has no value, each Guid is Guid.Empty and each String
	''' is Nothing. Insert and Update read all three of these states as "not set".
	''' </summary>
	Public Sub New()
		fpSetVariableToNothing()
	End Sub


	Private Sub fpSetVariableToNothing()

		_pref_job_code_id = Nothing
		_pref_project_types_id = Nothing
		_cap_flag = Nothing
		_sort_order = Nothing
		_bill_rate = Nothing
		_shuffle = Nothing
		_active_flag = Nothing
		_add_flag = Nothing
		_ol_client_id = Nothing
		_description = Nothing
		_parent_id = Nothing
		_tax_rate_percent = Nothing
		_use_tax_rate_1 = Nothing
		_use_tax_rate_2 = Nothing
		_qblinkid = Nothing
		_modify_date = Nothing

	End Sub
	''' <summary>
	''' Adds one row and returns True. Database or conversion errors come out as exceptions, not as
	''' a False result.
	''' </summary>
	Public Function Insert_pref_job_codes() As Boolean

		' WHERE 1=2 matches no rows, so Fill loads only the column schema. NewRow then has every
		' column, and the command builder can derive an INSERT from the same SELECT.
		_da_pref_job_codes = New SqlDataAdapter("SELECT * FROM pref_job_codes WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

		_ds_pref_job_codes = New DataSet()
		_da_pref_job_codes.Fill(_ds_pref_job_codes)
		' The builder has to exist before Update runs, because it supplies the adapter's insert
		' and update commands from the SELECT.
		_cmdBuilder = New SqlCommandBuilder(_da_pref_job_codes)
		Dim drNewRow As DataRow = _ds_pref_job_codes.Tables(0).NewRow
		drNewRow.BeginEdit()


		' In VB, Nothing for a Guid is Guid.Empty, so an empty id is not written and the column
		' keeps the new row's default value.
		If _pref_job_code_id <> Nothing Then
			drNewRow("pref_job_code_id") = _pref_job_code_id
		End If

		If _pref_project_types_id <> Nothing Then
			drNewRow("pref_project_types_id") = _pref_project_types_id
		End If

		' Only fields that hold a value are copied. For example, setting just description and
		' sort_order = 3 fills those two columns and leaves every other column at the row's
		' default.
		If _cap_flag.HasValue Then
			drNewRow("cap_flag") = _cap_flag
		End If

		If _sort_order.HasValue Then
			drNewRow("sort_order") = _sort_order
		End If

		If _bill_rate.HasValue Then
			drNewRow("bill_rate") = _bill_rate
		End If

		If _shuffle.HasValue Then
			drNewRow("shuffle") = _shuffle
		End If

		If _active_flag.HasValue Then
			drNewRow("active_flag") = _active_flag
		End If

		If _add_flag.HasValue Then
			drNewRow("add_flag") = _add_flag
		End If

		If _ol_client_id.HasValue Then
			drNewRow("ol_client_id") = _ol_client_id
		End If

		If _description IsNot Nothing Then
			drNewRow("description") = _description
		End If

		If _parent_id <> Nothing Then
			drNewRow("parent_id") = _parent_id
		End If

		If _tax_rate_percent.HasValue Then
			drNewRow("tax_rate_percent") = _tax_rate_percent
		End If

		If _use_tax_rate_1.HasValue Then
			drNewRow("use_tax_rate_1") = _use_tax_rate_1
		End If

		If _use_tax_rate_2.HasValue Then
			drNewRow("use_tax_rate_2") = _use_tax_rate_2
		End If

		If _qblinkid IsNot Nothing Then
			drNewRow("qblinkid") = _qblinkid
		End If

		If _modify_date.HasValue Then
			drNewRow("modify_date") = _modify_date
		End If

		drNewRow.EndEdit()
		' Adding the row gives it the Added state. Without this step Update would find no changes
		' to send.
		_ds_pref_job_codes.Tables(0).Rows.Add(drNewRow)

		' Fill and Update open the session connection themselves if it is closed, and close it
		' again afterwards.
		_da_pref_job_codes.Update(_ds_pref_job_codes)

		Return True

	End Function


	''' <summary>
	''' Loads the row whose key equals p_id, lays the set fields over it and saves it. Returns False
	''' without writing anything when no row matches.
	''' </summary>
	Public Function Update_pref_job_codes(ByVal p_id As Guid) As Boolean

		_da_pref_job_codes = New SqlDataAdapter("SELECT * FROM pref_job_codes WHERE pref_job_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

		_ds_pref_job_codes = New DataSet()
		_da_pref_job_codes.Fill(_ds_pref_job_codes)
		_cmdBuilder = New SqlCommandBuilder(_da_pref_job_codes)
		' Nothing matched p_id, so there is no row to change.
		If _ds_pref_job_codes.Tables(0).Rows.Count = 0 Then
			Return False
		End If
		' Only the first returned row is edited.
		Dim drNewRow As DataRow = _ds_pref_job_codes.Tables(0).Rows(0)
		drNewRow.BeginEdit()


		' If pref_job_code_id is set and differs from p_id, this line changes the key of the
		' loaded row.
		If _pref_job_code_id <> Nothing Then
			drNewRow("pref_job_code_id") = _pref_job_code_id
		End If

		If _pref_project_types_id <> Nothing Then
			drNewRow("pref_project_types_id") = _pref_project_types_id
		End If

		' Unset fields are skipped, so their stored values survive. For example, with only
		' bill_rate set, the saved row keeps its loaded description, flags and dates and gets only
		' a new bill_rate.
		If _cap_flag.HasValue Then
			drNewRow("cap_flag") = _cap_flag
		End If

		If _sort_order.HasValue Then
			drNewRow("sort_order") = _sort_order
		End If

		If _bill_rate.HasValue Then
			drNewRow("bill_rate") = _bill_rate
		End If

		If _shuffle.HasValue Then
			drNewRow("shuffle") = _shuffle
		End If

		If _active_flag.HasValue Then
			drNewRow("active_flag") = _active_flag
		End If

		If _add_flag.HasValue Then
			drNewRow("add_flag") = _add_flag
		End If

		If _ol_client_id.HasValue Then
			drNewRow("ol_client_id") = _ol_client_id
		End If

		If _description IsNot Nothing Then
			drNewRow("description") = _description
		End If

		If _parent_id <> Nothing Then
			drNewRow("parent_id") = _parent_id
		End If

		If _tax_rate_percent.HasValue Then
			drNewRow("tax_rate_percent") = _tax_rate_percent
		End If

		If _use_tax_rate_1.HasValue Then
			drNewRow("use_tax_rate_1") = _use_tax_rate_1
		End If

		If _use_tax_rate_2.HasValue Then
			drNewRow("use_tax_rate_2") = _use_tax_rate_2
		End If

		If _qblinkid IsNot Nothing Then
			drNewRow("qblinkid") = _qblinkid
		End If

		If _modify_date.HasValue Then
			drNewRow("modify_date") = _modify_date
		End If

		drNewRow.EndEdit()

		' Editing the loaded row marks it Modified, and that state makes Update run the generated
		' UPDATE for it.
		_da_pref_job_codes.Update(_ds_pref_job_codes)

		Return True

	End Function


	''' <summary>
	''' Deletes by key through SQLNative. Returns False when ExecuteSql returns 0 and True
	''' otherwise.
	''' </summary>
	Public Function Delete_pref_job_codes(ByVal p_id As Guid) As Boolean

		Dim l_strsql As String

		l_strsql = "DELETE FROM pref_job_codes WHERE pref_job_code_id = '" & p_id.ToString & "';"

		Dim clsNative As New SQLNative
		If clsNative.ExecuteSql(l_strsql, False) = 0 Then
			Return False
		End If

		Return True

	End Function


End Class

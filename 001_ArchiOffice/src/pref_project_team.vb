' Maps one pref_project_team row onto nullable fields and saves it with a DataSet, a
' SqlDataAdapter and a SqlCommandBuilder over the session connection "cnGlobal". Callers set the
' properties they want stored, then call Insert_pref_project_team, or Update_pref_project_team
' with the row's key. Only fields that hold a value are copied into the row.
' Delete_pref_project_team sends a DELETE through SQLNative instead.
Imports System.Data.SqlClient
Imports System.Web


Public Class pref_project_team


	Private _ds_pref_project_team As DataSet
	Private _da_pref_project_team As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder

	''' <summary>
	''' Guid.Empty, which is VB's Nothing for a Guid, counts as unset and is never written.
	''' </summary>
	Private _pref_project_team_id As Guid
	Public Property pref_project_team_id() As Guid
		Get
			Return _pref_project_team_id
		End Get
		Set(ByVal Value As Guid)
			_pref_project_team_id = Value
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

	Private _ol_client_id As Nullable(Of Integer)
	Public Property ol_client_id() As Integer
		Get
			Return _ol_client_id.Value
		End Get
		Set(ByVal Value As Integer)
			_ol_client_id = Value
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

	Private _sort_order As Nullable(Of Integer)
	Public Property sort_order() As Integer
		Get
			Return _sort_order.Value
		End Get
		Set(ByVal Value As Integer)
			_sort_order = Value
		End Set
	End Property

	''' <summary>
	''' Reading this or any other Nullable-backed property before assigning it throws
	''' InvalidOperationException, because the getter reads .Value.
	''' </summary>
	Private _is_active As Nullable(Of Integer)
	Public Property is_active() As Integer
		Get
			Return _is_active.Value
		End Get
		Set(ByVal Value As Integer)
			_is_active = Value
		End Set
	End Property

	Private _add_to_project As Nullable(Of Integer)
	Public Property add_to_project() As Integer
		Get
			Return _add_to_project.Value
		End Get
		Set(ByVal Value As Integer)
			_add_to_project = Value
		End Set
	End Property


	''' <summary>
	''' Starts with every field unset, so a fresh object writes nothing until properties are
	''' assigned.
	''' </summary>
	Public Sub New()
		fpSetVariableToNothing()
	End Sub


	Private Sub fpSetVariableToNothing()

		_pref_project_team_id = Nothing
		_description = Nothing
		_ol_client_id = Nothing
		_shuffle = Nothing
		_sort_order = Nothing
		_is_active = Nothing
		_add_to_project = Nothing

	End Sub
	Public Function Insert_pref_project_team() As Boolean

		' WHERE 1=2 returns no rows but still fills the schema, which NewRow and the command
		' builder both need.
		_da_pref_project_team = New SqlDataAdapter("SELECT * FROM pref_project_team WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

		_ds_pref_project_team = New DataSet()
		_da_pref_project_team.Fill(_ds_pref_project_team)
		_cmdBuilder = New SqlCommandBuilder(_da_pref_project_team)
		Dim drNewRow As DataRow = _ds_pref_project_team.Tables(0).NewRow
		drNewRow.BeginEdit()


		' An empty id is skipped and the column keeps the new row's default.
		If _pref_project_team_id <> Nothing Then
			drNewRow("pref_project_team_id") = _pref_project_team_id
		End If

		If _description IsNot Nothing Then
			drNewRow("description") = _description
		End If

		If _ol_client_id.HasValue Then
			drNewRow("ol_client_id") = _ol_client_id
		End If

		If _shuffle.HasValue Then
			drNewRow("shuffle") = _shuffle
		End If

		If _sort_order.HasValue Then
			drNewRow("sort_order") = _sort_order
		End If

		If _is_active.HasValue Then
			drNewRow("is_active") = _is_active
		End If

		If _add_to_project.HasValue Then
			drNewRow("add_to_project") = _add_to_project
		End If

		drNewRow.EndEdit()
		' The row needs the Added state, or Update sends nothing.
		_ds_pref_project_team.Tables(0).Rows.Add(drNewRow)

		_da_pref_project_team.Update(_ds_pref_project_team)

		Return True

	End Function


	''' <summary>
	''' Returns False when no row has key p_id. Otherwise it overwrites only the set fields of the
	''' first matching row and saves; for example, setting only is_active = 0 changes just that
	''' column.
	''' </summary>
	Public Function Update_pref_project_team(ByVal p_id As Guid) As Boolean

		_da_pref_project_team = New SqlDataAdapter("SELECT * FROM pref_project_team WHERE pref_project_team_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

		_ds_pref_project_team = New DataSet()
		_da_pref_project_team.Fill(_ds_pref_project_team)
		_cmdBuilder = New SqlCommandBuilder(_da_pref_project_team)
		' No row matched p_id, so nothing is written.
		If _ds_pref_project_team.Tables(0).Rows.Count = 0 Then
			Return False
		End If
		Dim drNewRow As DataRow = _ds_pref_project_team.Tables(0).Rows(0)
		drNewRow.BeginEdit()


		' A set id that differs from p_id changes the row's key.
		If _pref_project_team_id <> Nothing Then
			drNewRow("pref_project_team_id") = _pref_project_team_id
		End If

		If _description IsNot Nothing Then
			drNewRow("description") = _description
		End If

		If _ol_client_id.HasValue Then
			drNewRow("ol_client_id") = _ol_client_id
		End If

		If _shuffle.HasValue Then
			drNewRow("shuffle") = _shuffle
		End If

		If _sort_order.HasValue Then
			drNewRow("sort_order") = _sort_order
		End If

		If _is_active.HasValue Then
			drNewRow("is_active") = _is_active
		End If

		If _add_to_project.HasValue Then
			drNewRow("add_to_project") = _add_to_project
		End If

		drNewRow.EndEdit()

		_da_pref_project_team.Update(_ds_pref_project_team)

		Return True

	End Function


	''' <summary>
	''' Returns False when ExecuteSql returns 0 for the DELETE, and True otherwise.
	''' </summary>
	Public Function Delete_pref_project_team(ByVal p_id As Guid) As Boolean

		Dim l_strsql As String

		l_strsql = "DELETE FROM pref_project_team WHERE pref_project_team_id = '" & p_id.ToString & "';"

		Dim clsNative As New SQLNative
		If clsNative.ExecuteSql(l_strsql, False) = 0 Then
			Return False
		End If

		Return True

	End Function


End Class

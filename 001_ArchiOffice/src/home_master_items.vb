' Maps one row of home_master_items. Callers set properties, then call Insert_home_master_items to
' add a row or Update_home_master_items with a key to change one. Both go through a DataSet
' adapter on the session connection and copy only the fields that were assigned.
' Delete_home_master_items removes one row by key through SQLNative.
Imports ArchiOffice
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class home_master_items

    Private _ds_home_master_items As DataSet
    Private _da_home_master_items As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

	Private _home_master_item_id As System.Guid
	Private _form_name As String
	''' <summary>
	''' Nullable so that unset values are skipped on save. The Integer getters for these throw if
	''' read while unset.
	''' </summary>
	Private _sort_order As Nullable(Of Integer)
	Private _shuffle As Nullable(Of Integer)
	Private _item_type As String
	Private _description As String

	''' <summary>
	''' Clearing first means a fresh instance saves only what is assigned afterwards.
	''' </summary>
	Public Sub New()
		fpSetVariableToNothing()
	End Sub

	Public Property home_master_item_id() As System.Guid
		Get
			Return _home_master_item_id
		End Get
		Set(ByVal Value As System.Guid)
			_home_master_item_id = Value
		End Set
	End Property
	
	Public Property form_name() As String
		Get
			Return _form_name
		End Get
		Set(ByVal Value As String)
			_form_name = Value
		End Set
	End Property
	
	Public Property sort_order() As Integer
		Get
			Return _sort_order
		End Get
		Set(ByVal Value As Integer)
			_sort_order = Value
		End Set
	End Property
	
	Public Property shuffle() As Integer
		Get
			Return _shuffle
		End Get
		Set(ByVal Value As Integer)
			_shuffle = Value
		End Set
	End Property
	
	Public Property item_type() As String
		Get
			Return _item_type
		End Get
		Set(ByVal Value As String)
			_item_type = Value
		End Set
	End Property
	
	Public Property description() As String
		Get
			Return _description
		End Get
		Set(ByVal Value As String)
			_description = Value
		End Set
	End Property
	
	
	
    ''' <summary>
    ''' Fields are not reset after a save, so reusing one instance repeats its earlier values.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
		
		_home_master_item_id = Nothing
		_form_name = Nothing
		_sort_order = Nothing
		_shuffle = Nothing
		_item_type = Nothing
		_description = Nothing
    End Sub

    Public Function Insert_home_master_items() As Boolean

        ' No rows match, but the schema loads, which NewRow and the command builder both need.
        Dim sql As String = "SELECT * FROM home_master_items WHERE 1=2;"

        ' Requires a SqlConnection in session under cnGlobal.
        _da_home_master_items = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_home_master_items = New DataSet()
        _da_home_master_items.Fill(_ds_home_master_items)

        _cmdBuilder = New SqlCommandBuilder(_da_home_master_items)
        Dim dRow As DataRow

        dRow = _ds_home_master_items.Tables(0).NewRow
        dRow.BeginEdit()

		' If the key is left at its default, it is not set here and its value is left to the
		' database.
		If _home_master_item_id <> Nothing Then dRow("home_master_item_id") = _home_master_item_id
		If _form_name IsNot Nothing Then dRow("form_name") = _form_name
		If _sort_order.HasValue Then dRow("sort_order") = _sort_order
		If _shuffle.HasValue Then dRow("shuffle") = _shuffle
		If _item_type IsNot Nothing Then dRow("item_type") = _item_type
		If _description IsNot Nothing Then dRow("description") = _description
        dRow.EndEdit()

        _ds_home_master_items.Tables(0).Rows.Add(dRow)
        ' The builder creates the INSERT here. Errors throw rather than return False.
        _da_home_master_items.Update(_ds_home_master_items)

        Return True
    End Function

    Public Function Update_home_master_items(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "SELECT * FROM home_master_items WHERE home_master_item_id = '" & p_id.ToString & "';"
        _da_home_master_items = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_home_master_items = New DataSet()
        _da_home_master_items.Fill(_ds_home_master_items)

        _cmdBuilder = New SqlCommandBuilder(_da_home_master_items)
        Dim dRow As DataRow


        ' Returns False when no row has the key.
        If _ds_home_master_items.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        dRow = _ds_home_master_items.Tables(0).Rows(0)
        dRow.BeginEdit()

		' Each field is written only if set. For example, with only description set, that column
		' alone changes.
		If _home_master_item_id <> Nothing Then dRow("home_master_item_id") = _home_master_item_id
		If _form_name IsNot Nothing Then dRow("form_name") = _form_name
		If _sort_order.HasValue Then dRow("sort_order") = _sort_order
		If _shuffle.HasValue Then dRow("shuffle") = _shuffle
		If _item_type IsNot Nothing Then dRow("item_type") = _item_type
		If _description IsNot Nothing Then dRow("description") = _description
        dRow.EndEdit()

        _da_home_master_items.Update(_ds_home_master_items)
        Return True
    End Function

    Public Function Delete_home_master_items(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM home_master_items WHERE home_master_item_id = '" & p_id.ToString & "';"
        ' Returns True when ExecuteSql returns a nonzero value. This statement does not touch rows
        ' in user_home_master_items that reference the key.
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function


End Class

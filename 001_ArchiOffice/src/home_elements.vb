' Maps one row of home_elements, which ties an element to a home through home_id and can also link
' it to a chart and a master item. Properties are filled first. Insert_home_elements then adds a
' new row, and Update_home_elements rewrites the row with a given key. Each loads a schema or a
' row through a DataSet adapter on the session connection and copies across only the fields that
' were set. Deletion goes through SQLNative, either by the element key or for every element of one
' home.
Imports ArchiOffice
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class home_elements

    ''' <summary>
    ''' These are recreated on each Insert or Update call, so no state carries between calls through
    ''' them.
    ''' </summary>
    Private _ds_home_elements As DataSet
    Private _da_home_elements As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

	Private _home_element_id As System.Guid
	Private _element_name As String
	Private _element_desc As String
	Private _element_form_name As String
	Private _element_type As String
	Private _chart_id As System.Guid
	Private _home_id As System.Guid
	''' <summary>
	''' sort_order and shuffle are Nullable so that 0 can be stored while an unset value is still
	''' skipped.
	''' </summary>
	Private _sort_order As Nullable(Of Integer)
	Private _shuffle As Nullable(Of Integer)
	''' <summary>
	''' Unlike the other ids this is a string, so it is tested with IsNot Nothing rather than
	''' against a default Guid.
	''' </summary>
	Private _element_form_id As String
	Private _master_item_id As System.Guid

	''' <summary>
	''' Clears every field so that nothing is written until a property is assigned.
	''' </summary>
	Public Sub New()
		fpSetVariableToNothing()
	End Sub

	Public Property home_element_id() As System.Guid
		Get
			Return _home_element_id
		End Get
		Set(ByVal Value As System.Guid)
			_home_element_id = Value
		End Set
	End Property
	
	Public Property element_name() As String
		Get
			Return _element_name
		End Get
		Set(ByVal Value As String)
			_element_name = Value
		End Set
	End Property
	
	Public Property element_desc() As String
		Get
			Return _element_desc
		End Get
		Set(ByVal Value As String)
			_element_desc = Value
		End Set
	End Property
	
	Public Property element_form_name() As String
		Get
			Return _element_form_name
		End Get
		Set(ByVal Value As String)
			_element_form_name = Value
		End Set
	End Property
	
	Public Property element_type() As String
		Get
			Return _element_type
		End Get
		Set(ByVal Value As String)
			_element_type = Value
		End Set
	End Property
	
	Public Property chart_id() As System.Guid
		Get
			Return _chart_id
		End Get
		Set(ByVal Value As System.Guid)
			_chart_id = Value
		End Set
	End Property
	
	Public Property home_id() As System.Guid
		Get
			Return _home_id
		End Get
		Set(ByVal Value As System.Guid)
			_home_id = Value
		End Set
	End Property
	
	''' <summary>
	''' The getter converts the Nullable to Integer, so reading it before a value is assigned
	''' throws. shuffle behaves the same way.
	''' </summary>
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
	
	Public Property element_form_id() As String
		Get
			Return _element_form_id
		End Get
		Set(ByVal Value As String)
			_element_form_id = Value
		End Set
	End Property
	
	Public Property master_item_id() As System.Guid
		Get
			Return _master_item_id
		End Get
		Set(ByVal Value As System.Guid)
			_master_item_id = Value
		End Set
	End Property
	
	
	
    ''' <summary>
    ''' Leaves Guids at their default, strings as Nothing and nullables without a value. These are
    ''' exactly the states the save methods treat as not given.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
		
		_home_element_id = Nothing
		_element_name = Nothing
		_element_desc = Nothing
		_element_form_name = Nothing
		_element_type = Nothing
		_chart_id = Nothing
		_home_id = Nothing
		_sort_order = Nothing
		_shuffle = Nothing
		_element_form_id = Nothing
		_master_item_id = Nothing
    End Sub

    Public Function Insert_home_elements() As Boolean

        ' No row satisfies 1=2, but the table schema still arrives, and both NewRow and the
        ' command builder need it.
        Dim sql As String = "SELECT * FROM home_elements WHERE 1=2;"

        ' Requires a SqlConnection in session under cnGlobal.
        _da_home_elements = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_home_elements = New DataSet()
        _da_home_elements.Fill(_ds_home_elements)

        ' Must be created after Fill and before Update. It hooks the adapter so that Update can
        ' generate its INSERT or UPDATE from the SELECT.
        _cmdBuilder = New SqlCommandBuilder(_da_home_elements)
        Dim dRow As DataRow

        dRow = _ds_home_elements.Tables(0).NewRow
        dRow.BeginEdit()

		If _home_element_id <> Nothing Then dRow("home_element_id") = _home_element_id
		If _element_name IsNot Nothing Then dRow("element_name") = _element_name
		If _element_desc IsNot Nothing Then dRow("element_desc") = _element_desc
		If _element_form_name IsNot Nothing Then dRow("element_form_name") = _element_form_name
		If _element_type IsNot Nothing Then dRow("element_type") = _element_type
		If _chart_id <> Nothing Then dRow("chart_id") = _chart_id
		' An element saved without home_id gets no value for that column here, so the column takes
		' whatever the database supplies.
		If _home_id <> Nothing Then dRow("home_id") = _home_id
		If _sort_order.HasValue Then dRow("sort_order") = _sort_order
		If _shuffle.HasValue Then dRow("shuffle") = _shuffle
		If _element_form_id IsNot Nothing Then dRow("element_form_id") = _element_form_id
		If _master_item_id <> Nothing Then dRow("master_item_id") = _master_item_id
        dRow.EndEdit()

        _ds_home_elements.Tables(0).Rows.Add(dRow)
        ' Sends the one Added row. Failures surface as exceptions, never as False.
        _da_home_elements.Update(_ds_home_elements)

        Return True
    End Function

    Public Function Update_home_elements(ByVal p_id As System.Guid) As Boolean
        ' The key is a Guid, so ToString yields its standard hyphenated form inside the quoted
        ' literal.
        Dim sql As String = "SELECT * FROM home_elements WHERE home_element_id = '" & p_id.ToString & "';"
        _da_home_elements = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_home_elements = New DataSet()
        _da_home_elements.Fill(_ds_home_elements)

        _cmdBuilder = New SqlCommandBuilder(_da_home_elements)
        Dim dRow As DataRow


        ' Returns False, writing nothing, when the key matches no row.
        If _ds_home_elements.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        dRow = _ds_home_elements.Tables(0).Rows(0)
        dRow.BeginEdit()

		If _home_element_id <> Nothing Then dRow("home_element_id") = _home_element_id
		If _element_name IsNot Nothing Then dRow("element_name") = _element_name
		If _element_desc IsNot Nothing Then dRow("element_desc") = _element_desc
		If _element_form_name IsNot Nothing Then dRow("element_form_name") = _element_form_name
		If _element_type IsNot Nothing Then dRow("element_type") = _element_type
		If _chart_id <> Nothing Then dRow("chart_id") = _chart_id
		If _home_id <> Nothing Then dRow("home_id") = _home_id
		' For example, with sort_order = 3 set and shuffle unset, only sort_order changes and
		' shuffle keeps its stored value.
		If _sort_order.HasValue Then dRow("sort_order") = _sort_order
		If _shuffle.HasValue Then dRow("shuffle") = _shuffle
		If _element_form_id IsNot Nothing Then dRow("element_form_id") = _element_form_id
		If _master_item_id <> Nothing Then dRow("master_item_id") = _master_item_id
        dRow.EndEdit()

        ' If none of the If checks assigned anything, the row stays Unchanged and Update sends no
        ' statement.
        _da_home_elements.Update(_ds_home_elements)
        Return True
    End Function

    Public Function Delete_home_elements(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM home_elements WHERE home_element_id = '" & p_id.ToString & "';"
        ' Returns True when ExecuteSql returns a nonzero value.
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function

    ''' <summary>
    ''' Removes, in one statement, every element whose home_id matches, rather than a single
    ''' element.
    ''' </summary>
    Public Function Delete_home_elements_by_home_id(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM home_elements WHERE home_id = '" & p_id.ToString & "';"
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function
End Class

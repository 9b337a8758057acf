' Maps one row of the home table onto a set of fields and writes it back through ADO.NET. A caller
' first fills the properties. It then calls Insert_home to add a row, or Update_home with a key to
' change an existing row. Both methods build a DataSet adapter on the session connection and copy
' across only the fields that were given values. The two delete methods skip the adapter and send
' a DELETE through SQLNative, either by the row key or for every row of one user.
Imports ArchiOffice
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class home

    ''' <summary>
    ''' Insert_home and Update_home replace the adapter, DataSet and command builder on every call,
    ''' so they hold nothing from one call to the next.
    ''' </summary>
    Private _ds_home As DataSet
    Private _da_home As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

	Private _home_id As System.Guid
	Private _home_name As String
	Private _home_desc As String
	''' <summary>
	''' Nullable so that an unset value can be told apart from 0 and left out of the row.
	''' </summary>
	Private _ol_client_id As Nullable(Of Integer)
	Private _user_id As System.Guid
	Private _flag_system As Nullable(Of Integer)
	Private _home_master_formname As String
	Private _home_master_id As System.Guid
	Private _home_divider_location As Nullable(Of Integer)

	''' <summary>
	''' Starts with every field cleared, so a new instance writes no column until a property is set.
	''' </summary>
	Public Sub New()
		fpSetVariableToNothing()
	End Sub

	Public Property home_id() As System.Guid
		Get
			Return _home_id
		End Get
		Set(ByVal Value As System.Guid)
			_home_id = Value
		End Set
	End Property
	
	Public Property home_name() As String
		Get
			Return _home_name
		End Get
		Set(ByVal Value As String)
			_home_name = Value
		End Set
	End Property
	
	Public Property home_desc() As String
		Get
			Return _home_desc
		End Get
		Set(ByVal Value As String)
			_home_desc = Value
		End Set
	End Property
	
	''' <summary>
	''' The getter converts the Nullable to Integer, so reading it before any value is set throws.
	''' flag_system and home_divider_location behave the same way.
	''' </summary>
	Public Property ol_client_id() As Integer
		Get
			Return _ol_client_id
		End Get
		Set(ByVal Value As Integer)
			_ol_client_id = Value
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
	
	Public Property flag_system() As Integer
		Get
			Return _flag_system
		End Get
		Set(ByVal Value As Integer)
			_flag_system = Value
		End Set
	End Property
	
	Public Property home_master_formname() As String
		Get
			Return _home_master_formname
		End Get
		Set(ByVal Value As String)
			_home_master_formname = Value
		End Set
	End Property
	
	Public Property home_master_id() As System.Guid
		Get
			Return _home_master_id
		End Get
		Set(ByVal Value As System.Guid)
			_home_master_id = Value
		End Set
	End Property
	
	Public Property home_divider_location() As Integer
		Get
			Return _home_divider_location
		End Get
		Set(ByVal Value As Integer)
			_home_divider_location = Value
		End Set
	End Property
	
	
	
    ''' <summary>
    ''' Clearing is what makes the If checks in Insert and Update skip a column. Fields are not
    ''' cleared again after a save, so a reused instance carries its earlier values into the next
    ''' call.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
		
		_home_id = Nothing
		_home_name = Nothing
		_home_desc = Nothing
		_ol_client_id = Nothing
		_user_id = Nothing
		_flag_system = Nothing
		_home_master_formname = Nothing
		_home_master_id = Nothing
		_home_divider_location = Nothing
    End Sub

    Public Function Insert_home() As Boolean

        ' The always-false filter returns no rows but still loads the table's columns. NewRow
        ' below needs that schema, and so does the command builder to derive an INSERT.
        Dim sql As String = "SELECT * FROM home WHERE 1=2;"

        ' Needs a SqlConnection stored in session under cnGlobal, so this only works inside a web
        ' request.
        _da_home = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_home = New DataSet()
        _da_home.Fill(_ds_home)

        _cmdBuilder = New SqlCommandBuilder(_da_home)
        Dim dRow As DataRow

        dRow = _ds_home.Tables(0).NewRow
        dRow.BeginEdit()

		' For a Guid, Nothing is its default value, so an unset key gets no value here. Strings
		' are skipped only when they are Nothing, and nullables only when they have no value.
		If _home_id <> Nothing Then dRow("home_id") = _home_id
		If _home_name IsNot Nothing Then dRow("home_name") = _home_name
		If _home_desc IsNot Nothing Then dRow("home_desc") = _home_desc
		If _ol_client_id.HasValue Then dRow("ol_client_id") = _ol_client_id
		If _user_id <> Nothing Then dRow("user_id") = _user_id
		If _flag_system.HasValue Then dRow("flag_system") = _flag_system
		If _home_master_formname IsNot Nothing Then dRow("home_master_formname") = _home_master_formname
		If _home_master_id <> Nothing Then dRow("home_master_id") = _home_master_id
		If _home_divider_location.HasValue Then dRow("home_divider_location") = _home_divider_location
        dRow.EndEdit()

        _ds_home.Tables(0).Rows.Add(dRow)
        ' The builder generates the INSERT here. A database error comes out as an exception, so
        ' True is the only value returned.
        _da_home.Update(_ds_home)

        Return True
    End Function

    Public Function Update_home(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "SELECT * FROM home WHERE home_id = '" & p_id.ToString & "';"
        _da_home = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_home = New DataSet()
        _da_home.Fill(_ds_home)

        _cmdBuilder = New SqlCommandBuilder(_da_home)
        Dim dRow As DataRow


        ' False means no row has that key and nothing was written.
        If _ds_home.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        dRow = _ds_home.Tables(0).Rows(0)
        dRow.BeginEdit()

		' Only fields that were set overwrite columns. For example, with only home_name = "Main"
		' and home_divider_location = 300 set, just those two columns change and the rest keep
		' their stored values. Setting home_id here also changes the row's key.
		If _home_id <> Nothing Then dRow("home_id") = _home_id
		If _home_name IsNot Nothing Then dRow("home_name") = _home_name
		If _home_desc IsNot Nothing Then dRow("home_desc") = _home_desc
		If _ol_client_id.HasValue Then dRow("ol_client_id") = _ol_client_id
		If _user_id <> Nothing Then dRow("user_id") = _user_id
		If _flag_system.HasValue Then dRow("flag_system") = _flag_system
		If _home_master_formname IsNot Nothing Then dRow("home_master_formname") = _home_master_formname
		If _home_master_id <> Nothing Then dRow("home_master_id") = _home_master_id
		If _home_divider_location.HasValue Then dRow("home_divider_location") = _home_divider_location
        dRow.EndEdit()

        ' The builder's UPDATE needs the key column in the selected row, which SELECT * supplies.
        _da_home.Update(_ds_home)
        Return True
    End Function

    Public Function Delete_home(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM home WHERE home_id = '" & p_id.ToString & "';"
        ' Returns True when ExecuteSql returns a nonzero value; its second argument is passed as
        ' False.
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function

    ''' <summary>
    ''' Removes every home row owned by the given user, not a single home.
    ''' </summary>
    Public Function Delete_homeUserDetails(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM home WHERE user_id = '" & p_id.ToString & "';"
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function
End Class

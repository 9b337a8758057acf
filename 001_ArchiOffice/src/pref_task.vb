' Reads and writes one pref_task row, which links a task to a task type, an optional parent task
' and a project type, with a sort order and budget hours. Properties are set first.
' Insert_pref_task then adds a row, and Update_pref_task changes the row with a given key; both
' work through a SqlDataAdapter on the session's "cnGlobal" connection, with a SqlCommandBuilder
' generating the write. Delete_pref_task removes one row through SQLNative.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Web

Public Class pref_task

#Region " Class Member Declarations "
  	Private _ds_pref_task As DataSet
	Private _da_pref_task As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
	''' <summary>
	''' Every Guid field here uses Guid.Empty as "unset", and such fields are never written. As a
	''' result, Update cannot clear parent_id back to an empty value.
	''' </summary>
	Private _pref_task_id As Guid
	Private _description As String
	Private _ol_client_id As Nullable(Of Integer)
	Private _pref_task_type_id As Guid
    Private _parent_id As Guid

    ''' <summary>
    ''' A nullable field is only written once its property has been assigned. Assigning sort_order 0
    ''' or budget_hours 0 still counts as set, so 0 is written.
    ''' </summary>
    Private _sort_order As Nullable(Of Integer)
    Private _pref_project_type_id As Guid
    Private _task_comment As String
    Private _budget_hours As Nullable(Of Double)
#End Region

#Region " Class Properties "
    Public Property pref_task_id() As Guid
        Set(ByVal Value As Guid)
            _pref_task_id = Value
        End Set
        Get
            Return _pref_task_id
        End Get
    End Property
    Public Property description() As String
        Set(ByVal Value As String)
            _description = Value
        End Set
        Get
            Return _description
        End Get
    End Property
    Public Property ol_client_id() As Integer
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
        Get
            Return _ol_client_id
        End Get
    End Property
    Public Property pref_task_type_id() As Guid
        Set(ByVal Value As Guid)
            _pref_task_type_id = Value
        End Set
        Get
            Return _pref_task_type_id
        End Get
    End Property
    Public Property parent_id() As Guid
        Set(ByVal Value As Guid)
            _parent_id = Value
        End Set
        Get
            Return _parent_id
        End Get
    End Property
    Public Property sort_order() As Integer
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
        Get
            Return _sort_order
        End Get
    End Property
    Public Property pref_project_type_id() As Guid
        Set(ByVal Value As Guid)
            _pref_project_type_id = Value
        End Set
        Get
            Return _pref_project_type_id
        End Get
    End Property
    Public Property task_comment() As String
        Set(ByVal Value As String)
            _task_comment = Value
        End Set
        Get
            Return _task_comment
        End Get
    End Property
    Public Property budget_hours() As Double
        Set(ByVal Value As Double)
            _budget_hours = Value
        End Set
        Get
            Return _budget_hours
        End Get
    End Property


#End Region

#Region " Class Methods "
    ' Constructor
	Public Sub New()
		' Resets every field to its unset form, which the Insert and Update guards check.
		fpSetVariableToNothing()
	End Sub
	' Method to set all class level member variables to nothing
    Private Sub fpSetVariableToNothing()
        _pref_task_id = Nothing
        _description = Nothing
        _ol_client_id = Nothing
        _pref_task_type_id = Nothing
        _parent_id = Nothing
        _sort_order = Nothing
        _pref_project_type_id = Nothing
        _task_comment = Nothing
        _budget_hours = Nothing
    End Sub
    ' Public method to insert clPref_task.
    Public Function Insert_pref_task() As Boolean
        ' This query returns no rows, so Fill brings back only the column layout that NewRow and
        ' the builder need.
        _da_pref_task = New SqlDataAdapter("SELECT * FROM pref_task WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task = New DataSet
        _da_pref_task.Fill(_ds_pref_task)
        ' The builder must be created before Update, because it supplies the INSERT command for
        ' the Added row.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task)
        Dim row As DataRow = _ds_pref_task.Tables(0).NewRow()

        row.BeginEdit()
        ' Only set fields are copied. Unset columns keep the DataTable default, so a missing
        ' required value surfaces as a database error on Update.
        If Not _pref_task_id = Nothing Then row("pref_task_id") = _pref_task_id
        If _description IsNot Nothing Then row("description") = _description
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        If Not _pref_task_type_id = Nothing Then row("pref_task_type_id") = _pref_task_type_id
        If Not _parent_id = Nothing Then row("parent_id") = _parent_id
        If _sort_order.HasValue Then row("sort_order") = _sort_order
        If Not _pref_project_type_id = Nothing Then row("pref_project_type_id") = _pref_project_type_id
        If _task_comment IsNot Nothing Then row("task_comment") = _task_comment
        If _budget_hours.HasValue Then row("budget_hours") = _budget_hours
        row.EndEdit()

        _ds_pref_task.Tables(0).Rows.Add(row)
        ' This sends one INSERT for the added row; failures are thrown rather than returned as
        ' False.
        _da_pref_task.Update(_ds_pref_task)

        Return True
	End Function
    ' Public method to update an record in clPref_task.
    Public Function Update_pref_task(ByVal p_id As Guid) As Boolean
        ' p_id is turned into its hyphenated string and embedded in the WHERE clause.
        _da_pref_task = New SqlDataAdapter("SELECT * FROM pref_task WHERE pref_task_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_pref_task = New DataSet
        _da_pref_task.Fill(_ds_pref_task)

        _cmdBuilder = New SqlCommandBuilder(_da_pref_task)

        ' If no row matches, nothing is written and the result is False.
        If _ds_pref_task.Tables(0).Rows.Count = 0 Then Return False

        Dim row As DataRow = _ds_pref_task.Tables(0).Rows(0)
        row.BeginEdit()
        ' For example, with description "Draft" and sort_order 2 set and everything else unset,
        ' only those two columns differ from the values Fill read. Setting pref_task_id to a Guid
        ' other than p_id changes the row's key.
        If Not _pref_task_id = Nothing Then row("pref_task_id") = _pref_task_id
        If _description IsNot Nothing Then row("description") = _description
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        If Not _pref_task_type_id = Nothing Then row("pref_task_type_id") = _pref_task_type_id
        If Not _parent_id = Nothing Then row("parent_id") = _parent_id
        If _sort_order.HasValue Then row("sort_order") = _sort_order
        If Not _pref_project_type_id = Nothing Then row("pref_project_type_id") = _pref_project_type_id
        If _task_comment IsNot Nothing Then row("task_comment") = _task_comment
        If _budget_hours.HasValue Then row("budget_hours") = _budget_hours
        row.EndEdit()
        ' Because the row came from Fill and was edited, it is Modified, so the builder's UPDATE
        ' is the command that runs here.
        _da_pref_task.Update(_ds_pref_task)

        Return True
	End Function
	' Public method to delete an record in clPref_task.
	Public Function Delete_pref_task(ByVal p_id As Guid) As Boolean
		Dim strSQL As String
		' ExecuteSql's result is compared with 0, and a nonzero value gives True.
		strSQL = "DELETE FROM pref_task WHERE pref_task_id = '" & p_id.ToString & "';"
		Dim SqlN As New SQLNative()
		Return (SqlN.ExecuteSql(strSQL, False) <> 0)
    End Function
#End Region

End Class

' Reads and writes one pref_task_type row, which ties a description to a phase and a project type.
' Properties are set first, then Insert_pref_task_type adds a row or Update_pref_task_type
' rewrites the row with a given key. Both use a SqlDataAdapter on the session's "cnGlobal"
' connection and a SqlCommandBuilder to produce the write. Delete_pref_task_type removes the type
' and then the pref_task rows that refer to it.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Web

Public Class pref_task_type

#Region " Class Member Declarations "
    Private _ds_pref_task_type As DataSet
    Private _da_pref_task_type As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' Guid.Empty means unset for these Guid fields, so they are skipped on write. _ol_client_id is
    ''' only written after its property has been assigned.
    ''' </summary>
    Private _pref_task_type_id As Guid
    Private _description As String
    Private _ol_client_id As Nullable(Of Integer)
    Private _pref_phase_id As Guid
    Private _pref_project_type_id As Guid
#End Region

#Region " Class Properties "
    Public Property pref_task_type_id() As Guid
        Set(ByVal Value As Guid)
            _pref_task_type_id = Value
        End Set
        Get
            Return _pref_task_type_id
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
    Public Property pref_phase_id() As Guid
        Set(ByVal Value As Guid)
            _pref_phase_id = Value
        End Set
        Get
            Return _pref_phase_id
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


#End Region

#Region " Class Methods "
    ' Constructor
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    ' Method to set all class level member variables to nothing
    Private Sub fpSetVariableToNothing()
        _pref_task_type_id = Nothing
        _description = Nothing
        _ol_client_id = Nothing
        _pref_phase_id = Nothing
        _pref_project_type_id = Nothing
    End Sub
    ' Public method to insert clPref_task_type.
    Public Function Insert_pref_task_type() As Boolean
        ' WHERE 1=2 returns no rows, so Fill gives only the schema, and the builder derives the
        ' INSERT from this SELECT.
        _da_pref_task_type = New SqlDataAdapter("SELECT * FROM pref_task_type WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task_type = New DataSet
        _da_pref_task_type.Fill(_ds_pref_task_type)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_type)
        Dim row As DataRow = _ds_pref_task_type.Tables(0).NewRow()

        row.BeginEdit()
        ' Unset fields leave their columns at the DataTable default in the new row.
        If Not _pref_task_type_id = Nothing Then row("pref_task_type_id") = _pref_task_type_id
        If _description IsNot Nothing Then row("description") = _description
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        If Not _pref_phase_id = Nothing Then row("pref_phase_id") = _pref_phase_id
        If Not _pref_project_type_id = Nothing Then row("pref_project_type_id") = _pref_project_type_id
        row.EndEdit()

        _ds_pref_task_type.Tables(0).Rows.Add(row)
        ' The row was just added, so this runs a single INSERT. Any error is thrown, and True only
        ' follows success.
        _da_pref_task_type.Update(_ds_pref_task_type)

        Return True
    End Function
    ' Public method to update an record in clPref_task_type.
    Public Function Update_pref_task_type(ByVal p_id As Guid) As Boolean
        ' The key is embedded as the Guid's hyphenated string. Generating the UPDATE requires the
        ' table's primary key to be in the result.
        _da_pref_task_type = New SqlDataAdapter("SELECT * FROM pref_task_type WHERE pref_task_type_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_pref_task_type = New DataSet
        _da_pref_task_type.Fill(_ds_pref_task_type)

        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_type)

        ' An unknown p_id writes nothing and returns False.
        If _ds_pref_task_type.Tables(0).Rows.Count = 0 Then Return False

        Dim row As DataRow = _ds_pref_task_type.Tables(0).Rows(0)
        row.BeginEdit()
        ' Only set fields overwrite the stored values. For example, setting just pref_phase_id
        ' moves the type to another phase and leaves the rest unchanged.
        If Not _pref_task_type_id = Nothing Then row("pref_task_type_id") = _pref_task_type_id
        If _description IsNot Nothing Then row("description") = _description
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        If Not _pref_phase_id = Nothing Then row("pref_phase_id") = _pref_phase_id
        If Not _pref_project_type_id = Nothing Then row("pref_project_type_id") = _pref_project_type_id
        row.EndEdit()
        _da_pref_task_type.Update(_ds_pref_task_type)

        Return True
    End Function
    ' Public method to delete an record in clPref_task_type and its tasks.
    Public Function Delete_pref_task_type(ByVal p_id As Guid) As Boolean
        Dim strSQL As String
        strSQL = "DELETE FROM pref_task_type WHERE pref_task_type_id = '" & p_id.ToString & "';"
        Dim SqlN As New SQLNative()
        ' The value returned by this call gives the result.
        Dim typeDeleted As Boolean = (SqlN.ExecuteSql(strSQL, False) <> 0)

        ' This delete runs even when the first one removed nothing, clearing pref_task rows whose
        ' pref_task_type_id equals p_id.
        strSQL = "DELETE FROM pref_task WHERE pref_task_type_id = '" & p_id.ToString & "';"
        ' The result comes only from the pref_task_type delete, so the pref_task delete plays no part in it.
        SqlN.ExecuteSql(strSQL, False)
        return typeDeleted
	End Function
#End Region

End Class

' Reads and writes one pref_task_user row, which pairs a pref_task with a user. Properties are set
' first, then Insert_pref_task_user adds a row or Update_pref_task_user changes the row with a
' given key. Both go through a SqlDataAdapter on the session's "cnGlobal" connection and a
' SqlCommandBuilder. Delete_pref_task_user removes one row through SQLNative.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Web

Public Class pref_task_user

#Region " Class Member Declarations "
    Private _ds_pref_task_user As DataSet
    Private _da_pref_task_user As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' For all three Guid fields, Guid.Empty means unset, and those columns are not written.
    ''' </summary>
    Private _pref_task_user_id As Guid
    Private _pref_task_id As Guid
    Private _user_id As Guid
    Private _ol_client_id As Nullable(Of Integer)
#End Region

#Region " Class Properties "
    Public Property pref_task_user_id() As Guid
        Set(ByVal Value As Guid)
            _pref_task_user_id = Value
        End Set
        Get
            Return _pref_task_user_id
        End Get
    End Property
    Public Property pref_task_id() As Guid
        Set(ByVal Value As Guid)
            _pref_task_id = Value
        End Set
        Get
            Return _pref_task_id
        End Get
    End Property
    Public Property user_id() As Guid
        Set(ByVal Value As Guid)
            _user_id = Value
        End Set
        Get
            Return _user_id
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

#End Region

#Region " Class Methods "
    ' Constructor
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    ' Method to set all class level member variables to nothing
    Private Sub fpSetVariableToNothing()
        _pref_task_user_id = Nothing
        _pref_task_id = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
    End Sub
    ' Public method to insert clPref_task_user.
    Public Function Insert_pref_task_user() As Boolean
        ' WHERE 1=2 loads only the schema, so the table starts empty and NewRow has the right
        ' columns.
        _da_pref_task_user = New SqlDataAdapter("SELECT * FROM pref_task_user WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task_user = New DataSet
        _da_pref_task_user.Fill(_ds_pref_task_user)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_user)
        Dim row As DataRow = _ds_pref_task_user.Tables(0).NewRow()

        row.BeginEdit()
        ' Only set fields are copied. An unset pref_task_id or user_id leaves that column at the
        ' DataTable default for the INSERT.
        If Not _pref_task_user_id = Nothing Then row("pref_task_user_id") = _pref_task_user_id
        If Not _pref_task_id = Nothing Then row("pref_task_id") = _pref_task_id
        If Not _user_id = Nothing Then row("user_id") = _user_id
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        row.EndEdit()

        _ds_pref_task_user.Tables(0).Rows.Add(row)
        _da_pref_task_user.Update(_ds_pref_task_user)

        Return True
    End Function
    ' Public method to update an record in clPref_task_user.
    Public Function Update_pref_task_user(ByVal p_id As Guid) As Boolean
        ' Selects the single row to edit, with the key embedded as the Guid's hyphenated string.
        _da_pref_task_user = New SqlDataAdapter("SELECT * FROM pref_task_user WHERE pref_task_user_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_pref_task_user = New DataSet
        _da_pref_task_user.Fill(_ds_pref_task_user)

        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_user)

        ' If no row has p_id, the method returns False and writes nothing.
        If _ds_pref_task_user.Tables(0).Rows.Count = 0 Then Return False

        Dim row As DataRow = _ds_pref_task_user.Tables(0).Rows(0)
        row.BeginEdit()
        ' Unset fields keep their stored values. For example, setting only user_id reassigns the
        ' task to another user and changes nothing else.
        If Not _pref_task_user_id = Nothing Then row("pref_task_user_id") = _pref_task_user_id
        If Not _pref_task_id = Nothing Then row("pref_task_id") = _pref_task_id
        If Not _user_id = Nothing Then row("user_id") = _user_id
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        row.EndEdit()
        _da_pref_task_user.Update(_ds_pref_task_user)

        Return True
    End Function
    ' Public method to delete an record in clPref_task_user.
    Public Function Delete_pref_task_user(ByVal p_id As Guid) As Boolean
        Dim strSQL As String
        ' A nonzero result from ExecuteSql yields True.
        strSQL = "DELETE FROM pref_task_user WHERE pref_task_user_id = '" & p_id.ToString & "';"
        Dim SqlN As New SQLNative()
        return (SqlN.ExecuteSql(strSQL, False) <> 0)
    End Function
#End Region

End Class

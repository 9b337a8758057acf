' Handles rows of project_task_user, each pairing a task_id with a user_id, over the session
' connection stored as "cnGlobal". Callers fill the properties and then call
' Insert_project_task_user or Update_project_task_user. These load a DataSet through a fresh
' adapter, copy the set fields into a row and let the SqlCommandBuilder's generated command save
' it, replacing the shared data access fields each time. CheckRecExistance checks a task and user
' pair, and the delete methods issue SQL strings through SQLNative.
Imports System.Data.SqlClient
Public Class project_task_user
#Region "My Variables"
    Private _project_task_user_id As Guid
    Private _task_id As Guid
    Private _user_id As Guid
    ''' <summary>
    ''' Plain Short: a value of 0 equals Nothing in the checks below, so it is left out of inserts
    ''' and updates.
    ''' </summary>
    Private _ol_client_id As Short

    ' Data access variables
    Dim _ds_project_task_user As System.Data.DataSet
    Dim _da_project_task_user As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Section"
    Property project_task_user_id() As Guid
        Get
            Return _project_task_user_id
        End Get
        Set(ByVal value As Guid)
            _project_task_user_id = value
        End Set
    End Property
    Property task_id() As Guid
        Get
            Return _task_id
        End Get
        Set(ByVal value As Guid)
            _task_id = value
        End Set
    End Property
    Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property
    Property ol_client_id() As Short
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Short)
            _ol_client_id = value
        End Set
    End Property
#End Region

#Region "New"
    ''' <summary>
    ''' Returns False when the query yields a non-Nothing scalar, meaning a row for the pair exists,
    ''' and True when no row matches. True therefore means the pair is not yet stored, the opposite
    ''' sense of CheckRecExistance in project_task_contact.
    ''' </summary>
    Public Function CheckRecExistance(t_id As Guid, u_id As Guid) As Boolean
        ' The Guid arguments format as hex digits and hyphens, with no quotes to escape.
        Dim strSql As String = "Select project_task_user_id from project_task_user where task_id = '" & t_id.ToString & "' AND user_id='" & u_id.ToString & "';"
        Dim sql As New SQLNative
        If Not IsNothing(sql.ExecuteScalar(strSql)) Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "Insert"
    Public Function Insert_project_task_user() As Boolean
        ' Any failure in loading the layout or saving the row returns False instead of throwing.
        Try
            ' WHERE 1=2 brings back only columns, giving an empty row template and a SELECT for
            ' the builder to derive the INSERT from.
            _da_project_task_user = New SqlDataAdapter("SELECT * FROM project_task_user WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_task_user = New System.Data.DataSet
            _da_project_task_user.Fill(_ds_project_task_user)
            _cmdBuilder = New SqlCommandBuilder(_da_project_task_user)
            Dim dr As System.Data.DataRow
            dr = _ds_project_task_user.Tables(0).NewRow
            dr.BeginEdit()
            ' An id still at Guid.Empty is left unassigned in the new row.
            If _project_task_user_id <> Nothing Then
                dr("project_task_user_id") = _project_task_user_id
            End If
            If _task_id <> Nothing Then
                dr("task_id") = _task_id
            End If
            If _user_id <> Nothing Then
                dr("user_id") = _user_id
            End If
            If _ol_client_id <> Nothing Then
                dr("ol_client_id") = _ol_client_id
            End If
            dr.EndEdit()
            _ds_project_task_user.Tables(0).Rows.Add(dr)
            _da_project_task_user.Update(_ds_project_task_user)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Loads the row with project_task_user_id p_id and overwrites only the set fields, returning
    ''' False when none matches. Unlike the insert, database errors here propagate to the caller.
    ''' </summary>
    Public Function Update_project_task_user(ByVal p_id As Guid) As Boolean
        ' Opens the table for updating
        _da_project_task_user = New SqlDataAdapter("SELECT * FROM project_task_user WHERE project_task_user_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_task_user = New System.Data.DataSet
        _da_project_task_user.Fill(_ds_project_task_user)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task_user)
        ' Update
        '  Initializes a dr to the datarow of the table which user wants to update
        Dim dr As System.Data.DataRow
        If _ds_project_task_user.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            dr = _ds_project_task_user.Tables(0).Rows(0)
            dr.BeginEdit()
            If _project_task_user_id <> Nothing Then
                dr("project_task_user_id") = _project_task_user_id
            End If
            If _task_id <> Nothing Then
                dr("task_id") = _task_id
            End If
            If _user_id <> Nothing Then
                dr("user_id") = _user_id
            End If
            If _ol_client_id <> Nothing Then
                dr("ol_client_id") = _ol_client_id
            End If
            dr.EndEdit()
            _da_project_task_user.Update(_ds_project_task_user)
            Return True
        End If
    End Function

#End Region

#Region "Delete"
    Public Function Delete_project_task_user(ByVal p_id As Guid) As Boolean
        Dim l_str_sql As String
        l_str_sql = "DELETE FROM project_task_user WHERE project_task_user_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Deletes the row only when its id is p_id and its task_id is t_id; a row with the same id
    ''' under another task is left alone.
    ''' </summary>
    Public Function Delete_project_task_user(ByVal p_id As Guid, t_id As Guid) As Boolean
        Dim l_str_sql As String
        l_str_sql = "DELETE FROM project_task_user WHERE project_task_user_id = '" & p_id.ToString & "' AND task_id = '" & t_id.ToString & "';"
        Dim sql As New SQLNative
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes every user row of the given task, doubling quotes in the id string, and returns the
    ''' ExecuteSql result as an Object.
    ''' </summary>
    Public Function DeletePTUUsingTask(pPTId As String) As Object
        Dim l_str_sql As String
        l_str_sql = "DELETE FROM project_task_user WHERE task_id = '" & Replace(pPTId, "'", "''") & "'"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(l_str_sql, False)
    End Function
#End Region

End Class

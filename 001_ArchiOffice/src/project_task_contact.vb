' Manages rows of project_task_contact, holding a task_id and a contact_id, through the session
' connection stored as "cnGlobal". Properties are set first, then Insert_project_task_contact or
' Update_project_task_contact copies them into a DataSet row and saves it with commands generated
' by an SqlCommandBuilder. Both calls replace the shared adapter, DataSet and builder fields.
' CheckRecExistance tests whether a task and contact pair already has a row, and the delete
' methods send SQL strings through SQLNative.
Imports System.Data.SqlClient
Public Class project_task_contact

#Region "My Variables"
    Private _project_task_contact_id As Guid
    Private _task_id As Guid
    Private _contact_id As Guid
    ''' <summary>
    ''' Plain Short, so 0 equals Nothing in the &lt;&gt; Nothing checks below, and a client id of 0
    ''' is never written.
    ''' </summary>
    Private _ol_client_id As Short

    ' Data access variables
    Dim _ds_project_task_contact As System.Data.DataSet
    Dim _da_project_task_contact As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Section"
    Property project_task_contact_id() As Guid
        Get
            Return _project_task_contact_id
        End Get
        Set(ByVal value As Guid)
            _project_task_contact_id = value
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
    Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal value As Guid)
            _contact_id = value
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
    Public Function CheckRecExistance(t_id As String, c_id As String) As Boolean
        ' The count becomes the result through CBool: 0 rows gives False, and any other count,
        ' such as 2 for a duplicated pair, gives True. Both ids have their single quotes doubled
        ' before being placed in the SQL.
        CheckRecExistance = CBool(gf_ExecuteQueryScalar("Select count(project_task_contact_id) from project_task_contact where task_id = '" & Replace(t_id, "'", "''") & "' AND contact_id='" & Replace(c_id, "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal")))
    End Function

#End Region

#Region "Insert"
    Public Function Insert_project_task_contact() As Boolean
        ' Any exception while loading the schema or saving the row is caught and reported only as
        ' False, so the caller gets no error details.
        Try
            ' WHERE 1=2 loads only the column layout, so the new row starts empty and the builder
            ' has a SELECT to derive the INSERT from.
            _da_project_task_contact = New SqlDataAdapter("SELECT * FROM project_task_contact WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_task_contact = New System.Data.DataSet
            _da_project_task_contact.Fill(_ds_project_task_contact)
            _cmdBuilder = New SqlCommandBuilder(_da_project_task_contact)
            Dim dr As System.Data.DataRow
            dr = _ds_project_task_contact.Tables(0).NewRow
            dr.BeginEdit()
            ' Guid fields still at Guid.Empty are left unassigned in the row.
            If _project_task_contact_id <> Nothing Then
                dr("project_task_contact_id") = _project_task_contact_id
            End If
            If _task_id <> Nothing Then
                dr("task_id") = _task_id
            End If
            If _contact_id <> Nothing Then
                dr("contact_id") = _contact_id
            End If
            If _ol_client_id <> Nothing Then
                dr("ol_client_id") = _ol_client_id
            End If
            dr.EndEdit()
            _ds_project_task_contact.Tables(0).Rows.Add(dr)
            _da_project_task_contact.Update(_ds_project_task_contact)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Edits the first row whose project_task_contact_id is p_id, overwriting only fields that are
    ''' set, and returns False when no row matches. Unlike the insert, errors from Fill or Update
    ''' are not caught and reach the caller.
    ''' </summary>
    Public Function Update_project_task_contact(ByVal p_id As Guid) As Boolean
        ' Opens the table for updating
        _da_project_task_contact = New SqlDataAdapter("SELECT * FROM project_task_contact WHERE project_task_contact_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_task_contact = New System.Data.DataSet
        _da_project_task_contact.Fill(_ds_project_task_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task_contact)
        ' Update
        '  Initializes a dr to the datarow of the table which user wants to update
        Dim dr As System.Data.DataRow
        If _ds_project_task_contact.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            dr = _ds_project_task_contact.Tables(0).Rows(0)
            dr.BeginEdit()
            If _project_task_contact_id <> Nothing Then
                dr("project_task_contact_id") = _project_task_contact_id
            End If
            If _task_id <> Nothing Then
                dr("task_id") = _task_id
            End If
            If _contact_id <> Nothing Then
                dr("contact_id") = _contact_id
            End If
            If _ol_client_id <> Nothing Then
                dr("ol_client_id") = _ol_client_id
            End If
            dr.EndEdit()
            _da_project_task_contact.Update(_ds_project_task_contact)
            Return True
        End If
    End Function

#End Region

#Region "Delete"
    Public Function Delete_project_task_contact(ByVal p_id As Guid) As Boolean
        Dim l_str_sql As String
        l_str_sql = "DELETE FROM project_task_contact WHERE project_task_contact_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The second argument is matched against the task_id column, so the row is deleted only if it
    ''' has id p_id and its task_id equals c_id.
    ''' </summary>
    Public Function Delete_project_task_contact(ByVal p_id As Guid, c_id As Guid) As Boolean
        Dim l_str_sql As String
        l_str_sql = "DELETE FROM project_task_contact WHERE project_task_contact_id = '" & p_id.ToString & "' AND task_id = '" & c_id.ToString & "';"
        Dim sql As New SQLNative
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes all contact rows of one task. The ExecuteSql result is returned unchanged as an
    ''' Object rather than converted to Boolean.
    ''' </summary>
    Public Function DeletePTCUsingTask(pPTId As String) As Object
        Dim l_str_sql As String
        l_str_sql = "DELETE FROM project_task_contact WHERE task_id = '" & Replace(pPTId, "'", "''") & "'"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(l_str_sql, False)
    End Function
#End Region

End Class

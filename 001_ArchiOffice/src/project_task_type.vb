' Stores and removes project_task_type rows, which hold a description, a project_phase_id and a
' pref_task_type_id, using the session connection under "cnGlobal". Insert_project_task_type and
' Update_project_task_type copy the set properties into a DataSet row and save it with commands
' generated by an SqlCommandBuilder. Each of those calls rebuilds the shared data access fields.
' Delete_project_task_type removes the type row and then the project_task rows that carry its id.
Imports System.Data.SqlClient
Public Class project_task_type
#Region "My Variables"
    Private _project_task_type_id As Guid
    Private _description As String
    Private _project_phase_id As Guid
    Private _pref_task_type_id As Guid
    Private _ol_client_id As Short

    ' Data access variables
    Dim _ds_project_task_type As System.Data.DataSet
    Dim _da_project_task_type As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Section"
    Property project_task_type_id() As Guid
        Get
            Return _project_task_type_id
        End Get
        Set(ByVal value As Guid)
            _project_task_type_id = value
        End Set
    End Property
    Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Property project_phase_id() As Guid
        Get
            Return _project_phase_id
        End Get
        Set(ByVal value As Guid)
            _project_phase_id = value
        End Set
    End Property
    Property pref_task_type_id() As Guid
        Get
            Return _pref_task_type_id
        End Get
        Set(ByVal value As Guid)
            _pref_task_type_id = value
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

    Public Sub New()

    End Sub

#Region "Insert"
    Public Function Insert_project_task_type() As Boolean
        ' WHERE 1=2 returns no rows, so Fill only brings the column layout. NewRow copies that
        ' layout, and the builder uses it to form the INSERT.
        _da_project_task_type = New SqlDataAdapter("SELECT * FROM project_task_type WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_task_type = New System.Data.DataSet
        _da_project_task_type.Fill(_ds_project_task_type)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task_type)
        Dim dr As System.Data.DataRow
        dr = _ds_project_task_type.Tables(0).NewRow
        dr.BeginEdit()
        If project_task_type_id <> Nothing Then
            dr("project_task_type_id") = _project_task_type_id
        End If
        ' In Visual Basic, a String compared with Nothing is compared with the empty string, so
        ' both a null and an empty description are skipped. Update therefore cannot clear a stored
        ' description.
        If description <> Nothing Then
            dr("description") = _description
        End If
        If project_phase_id <> Nothing Then
            dr("project_phase_id") = _project_phase_id
        End If
        If pref_task_type_id <> Nothing Then
            dr("pref_task_type_id") = _pref_task_type_id
        End If
        ' ol_client_id is a plain Short, so 0 counts as Nothing and is never written.
        If ol_client_id <> Nothing Then
            dr("ol_client_id") = _ol_client_id
        End If
        dr.EndEdit()
        _ds_project_task_type.Tables(0).Rows.Add(dr)
        ' No Try here: a failed INSERT throws to the caller, so True means the row was saved.
        _da_project_task_type.Update(_ds_project_task_type)
        Return True
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Loads the row keyed by p_id and overwrites only the set properties, returning False when no
    ''' row matches. The UPDATE built by the command builder needs a key column in that SELECT.
    ''' </summary>
    Public Function Update_project_task_type(ByVal p_id As Guid) As Boolean
        ' Opens the table for updating
        _da_project_task_type = New SqlDataAdapter("SELECT * FROM project_task_type WHERE project_task_type_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_task_type = New System.Data.DataSet
        _da_project_task_type.Fill(_ds_project_task_type)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task_type)
        ' Update
        '  Initializes a dr to the datarow of the table which user wants to update
        Dim dr As System.Data.DataRow
        If _ds_project_task_type.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            dr = _ds_project_task_type.Tables(0).Rows(0)
            dr.BeginEdit()
            If project_task_type_id <> Nothing Then
                dr("project_task_type_id") = _project_task_type_id
            End If
            If description <> Nothing Then
                dr("description") = _description
            End If
            If project_phase_id <> Nothing Then
                dr("project_phase_id") = _project_phase_id
            End If
            If pref_task_type_id <> Nothing Then
                dr("pref_task_type_id") = _pref_task_type_id
            End If
            If ol_client_id <> Nothing Then
                dr("ol_client_id") = _ol_client_id
            End If
            dr.EndEdit()
            _da_project_task_type.Update(_ds_project_task_type)
            Return True
        End If
    End Function

#End Region

#Region "Delete"
    Public Function Delete_project_task_type(ByVal p_id As Guid) As Boolean
        ' Deletes the type row first, and the outcome of this statement is discarded.
        Dim l_str_sql As String = "DELETE FROM project_task_type WHERE project_task_type_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        ' deleting the reference field
        sql.ExecuteSql(l_str_sql, False)

        ' The return value reports only this second delete, which removes the project_task rows
        ' whose project_task_type_id is p_id.
        l_str_sql = "DELETE FROM project_task WHERE project_task_type_id = '" & p_id.ToString & "';"
        ' deleting the dependent field
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function


#End Region
End Class

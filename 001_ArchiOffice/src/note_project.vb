' Reads and writes note_project rows linking a note to a project, in the same way as note and
' note_contact, on the session connection "cnGlobal". Update can find its row either by link id or
' by note id. Delete removes either one project link or every link of a note. Properties at their
' default value are never written; note_id_old, a String, is written whenever it is not Nothing,
' empty included.
Imports System.Data
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class note_project
    Dim _note_project_id As System.Guid
    Dim _note_id As System.Guid
    Dim _project_id As System.Guid
    Dim _ol_client_id As Short
    Dim _note_id_old As String

    Dim _ds_note_project As DataSet
    Dim _da_note_project As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property note_project_id() As System.Guid
        Get
            Return _note_project_id
        End Get
        Set(ByVal value As System.Guid)
            _note_project_id = value
        End Set
    End Property
    Public Property note_id() As System.Guid
        Get
            Return _note_id
        End Get
        Set(ByVal value As System.Guid)
            _note_id = value
        End Set
    End Property
    Public Property project_id() As System.Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As System.Guid)
            _project_id = value
        End Set
    End Property
    Public Property ol_client_id() As Short
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Short)
            _ol_client_id = value
        End Set
    End Property
    Public Property note_id_old() As String
        Get
            Return _note_id_old
        End Get
        Set(ByVal value As String)
            _note_id_old = value
        End Set
    End Property

    ''' <summary>
    ''' Same schema-only select and builder-generated INSERT as the other classes. Returns True on
    ''' completion and throws on failure.
    ''' </summary>
    Public Function Insert_note_project() As Boolean
        ' Create a new dataadapter based on a select statement.
        _da_note_project = New SqlDataAdapter("SELECT * FROM note_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' Create a new dataset.
        _ds_note_project = New DataSet()
        ' Fill the dataset
        _da_note_project.Fill(_ds_note_project)
        ' Create a new row based on the schema of the table.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_project)
        Dim newrw As DataRow
        newrw = _ds_note_project.Tables(0).NewRow()
        ' Add the changes to the table.
        newrw.BeginEdit()
        If Me.note_project_id <> Nothing Then
            newrw("note_project_id") = Me.note_project_id
        End If
        If Me.note_id <> Nothing Then
            newrw("note_id") = Me.note_id
        End If
        If Me.project_id <> Nothing Then
            newrw("project_id") = Me.project_id
        End If
        ' An ol_client_id of 0 counts as unset and is skipped.
        If Me.ol_client_id <> Nothing Then
            newrw("ol_client_id") = Me.ol_client_id
        End If
        If Me.note_id_old IsNot Nothing Then
            newrw("note_id_old") = Me.note_id_old
        End If

        newrw.EndEdit()
        _ds_note_project.Tables(0).Rows.Add(newrw)
        _da_note_project.Update(_ds_note_project)
        Return True
    End Function

    Function Update_note_project(ByVal p_id As System.Guid, Optional noteid As String = "") As Boolean
        Dim sSQL As String
        If noteid = "" Then
            sSQL = "SELECT * FROM note_project WHERE note_project_id = '" & p_id.ToString & "';"
        Else
            sSQL = "SELECT * FROM note_project WHERE note_id = @note_id;"
        End If

        _da_note_project = New SqlDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' The parameter is added only on the note_id branch, since the other query has no
        ' placeholder. Its value is passed as the string given.
        If noteid <> "" Then
            _da_note_project.SelectCommand.Parameters.AddWithValue("@note_id", noteid)
        End If
        _ds_note_project = New DataSet
        _da_note_project.Fill(_ds_note_project)
        ' CommandBuilder object generates Transact-SQL statements that are used automatically to reconcile changes made when you call Update on the DataAdapter.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_project)

        ' Update dataset table.
        If _ds_note_project.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Selecting by note_id can return several links, but only Rows(0) is changed. The
            ' query has no ORDER BY, so which link comes first is not fixed.
            With _ds_note_project.Tables(0).Rows(0)
                ' Add the changes to the table.
                .BeginEdit()
                If Me.note_project_id <> Nothing Then
                    .Item("note_project_id") = Me.note_project_id
                End If
                If Me.note_id <> Nothing Then
                    .Item("note_id") = Me.note_id
                End If
                If Me.project_id <> Nothing Then
                    .Item("project_id") = Me.project_id
                End If
                If Me.ol_client_id <> Nothing Then
                    .Item("ol_client_id") = Me.ol_client_id
                End If
                If Me.note_id_old IsNot Nothing Then
                    .Item("note_id_old") = Me.note_id_old
                End If
                .EndEdit()
                ' Update  
                _da_note_project.Update(_ds_note_project)
            End With
            Return True
        End If
    End Function

    ''' <summary>
    ''' With project_id blank or whitespace, every link of the note is deleted; otherwise only the
    ''' link to that project is. project_id must not be Nothing, because Trim is called on it.
    ''' </summary>
    Function Delete_note_project(ByVal note_id As System.Guid, Optional project_id As String = "") As Boolean
        Dim sSQL As String
        If project_id.Trim <> "" Then
            ' Single quotes in project_id are doubled so the text stays within its quoted literal.
            ' The untrimmed value is used, so surrounding spaces become part of the compared text.
            sSQL = "DELETE FROM note_project WHERE note_id = '" & note_id.ToString & "' AND project_id='" & project_id.ToString.Replace("'", "''") & "';"
        Else
            sSQL = "DELETE FROM note_project WHERE note_id = '" & note_id.ToString & "';"
        End If

        Dim pSQL As New SQLNative
        Return pSQL.ExecuteSql(sSQL, False)
    End Function

End Class

' Maps one note row to properties and writes it back through ADO.NET. Insert_note and Update_note
' each build a fresh SqlDataAdapter on the SqlConnection stored in the session under "cnGlobal"
' and fill a DataSet. Each then attaches a SqlCommandBuilder so the adapter can generate the
' INSERT or UPDATE, copies the set properties into the row and calls Update. Properties still at
' their type's default are skipped, so callers set only the columns they want written. Delete_note
' instead sends a plain DELETE through SQLNative.
Imports System.Data
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Callers fill the properties first and then call a write method. One instance can be reused,
''' since every method rebuilds its adapter, data set and builder.
''' </summary>
Public Class note
    Dim _note_id As System.Guid
    Dim _created_by_id As System.Guid
    Dim _create_date As DateTime
    Dim _pref_note_type_id As System.Guid
    Dim _note_comment As String
    ''' <summary>
    ''' Being a Short compared with Nothing, meaning 0, an ol_client_id of 0 is never written by
    ''' Insert_note or Update_note.
    ''' </summary>
    Dim _ol_client_id As Short
    Dim _modify_date As DateTime
    Dim _modified_by_id As System.Guid
    Dim _clc_project_name As String
    Dim _clc_contact_name As String
    Dim _clc_project_number As String
    Dim _clc_project_id As System.Guid
    Dim _clc_project_name_full As String
    Dim _clc_note_type As String
    ''' <summary>
    ''' These three are replaced on every Insert_note or Update_note call and hold only the last
    ''' call's objects. No property reads from them.
    ''' </summary>
    Dim _ds_note As DataSet
    Dim _da_note As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property note_id() As System.Guid
        Get
            Return _note_id
        End Get
        Set(ByVal value As System.Guid)
            _note_id = value
        End Set
    End Property
    Public Property created_by_id() As System.Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal value As System.Guid)
            _created_by_id = value
        End Set
    End Property
    Public Property create_date() As DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal value As DateTime)
            _create_date = value
        End Set
    End Property
    Public Property pref_note_type_id() As System.Guid
        Get
            Return _pref_note_type_id
        End Get
        Set(ByVal value As System.Guid)
            _pref_note_type_id = value
        End Set
    End Property
    Public Property note_comment() As String
        Get
            Return _note_comment
        End Get
        Set(ByVal value As String)
            _note_comment = value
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
    Public Property modify_date() As DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal value As DateTime)
            _modify_date = value
        End Set
    End Property
    Public Property modified_by_id() As System.Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As System.Guid)
            _modified_by_id = value
        End Set
    End Property
    Public Property clc_project_name() As String
        Get
            Return _clc_project_name
        End Get
        Set(ByVal value As String)
            _clc_project_name = value
        End Set
    End Property
    Public Property clc_contact_name() As String
        Get
            Return _clc_contact_name
        End Get
        Set(ByVal value As String)
            _clc_contact_name = value
        End Set
    End Property
    Public Property clc_project_number() As String
        Get
            Return _clc_project_number
        End Get
        Set(ByVal value As String)
            _clc_project_number = value
        End Set
    End Property
    Public Property clc_project_id() As System.Guid
        Get
            Return _clc_project_id
        End Get
        Set(ByVal value As System.Guid)
            _clc_project_id = value
        End Set
    End Property
    Public Property clc_project_name_full() As String
        Get
            Return _clc_project_name_full
        End Get
        Set(ByVal value As String)
            _clc_project_name_full = value
        End Set
    End Property
    Public Property clc_note_type() As String
        Get
            Return _clc_note_type
        End Get
        Set(ByVal value As String)
            _clc_note_type = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True whenever it reaches the end and never returns False. A connection or database
    ''' error surfaces as an exception from Fill or Update.
    ''' </summary>
    Public Function Insert_note() As Boolean
        ' Create a new dataadapter based on a select statement.
        _da_note = New SqlDataAdapter("SELECT * FROM note WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' Create a new dataset.
        _ds_note = New DataSet()
        ' Fill the dataset
        _da_note.Fill(_ds_note)
        ' Create a new row based on the schema of the table.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note)
        ' The WHERE 1=2 query matches no rows, so Fill brings back only the column schema. NewRow
        ' then yields an empty row with every note column, and the builder turns it into an INSERT
        ' once Update runs.
        Dim newrw As DataRow
        newrw = _ds_note.Tables(0).NewRow()
        ' Add the changes to the table.
        newrw.BeginEdit()
        ' For value types, <> Nothing compares with the default: Guid.Empty for Guids,
        ' DateTime.MinValue for dates and 0 for Short. A property left unset, or set to that
        ' default, is not assigned and the column keeps what NewRow put there. For example,
        ' note_id left at Guid.Empty is never assigned here, so this class supplies no id for the
        ' new row.
        If Me.note_id <> Nothing Then
            newrw("note_id") = Me.note_id
        End If
        If Me.created_by_id <> Nothing Then
            newrw("created_by_id") = Me.created_by_id
        End If
        If Me.create_date <> Nothing Then
            newrw("create_date") = Me.create_date
        End If
        If Me.pref_note_type_id <> Nothing Then
            newrw("pref_note_type_id") = Me.pref_note_type_id
        End If
        ' Strings are tested with IsNot Nothing, so an empty note_comment is written as an empty
        ' string while Nothing leaves the column unassigned.
        If Me.note_comment IsNot Nothing Then
            newrw("note_comment") = Me.note_comment
        End If
        If Me.ol_client_id <> Nothing Then
            newrw("ol_client_id") = Me.ol_client_id
        End If
        If Me.modify_date <> Nothing Then
            newrw("modify_date") = Me.modify_date
        End If
        If Me.modified_by_id <> Nothing Then
            newrw("modified_by_id") = Me.modified_by_id
        End If
        If Me.clc_project_name IsNot Nothing Then
            newrw("clc_project_name") = Me.clc_project_name
        End If
        If Me.clc_contact_name IsNot Nothing Then
            newrw("clc_contact_name") = Me.clc_contact_name
        End If
        If Me.clc_project_number IsNot Nothing Then
            newrw("clc_project_number") = Me.clc_project_number
        End If
        If Me.clc_project_id <> Nothing Then
            newrw("clc_project_id") = Me.clc_project_id
        End If
        If Me.clc_project_name_full IsNot Nothing Then
            newrw("clc_project_name_full") = Me.clc_project_name_full
        End If
        If Me.clc_note_type IsNot Nothing Then
            newrw("clc_note_type") = Me.clc_note_type
        End If

        newrw.EndEdit()
        ' The row has to be in the table before Update, because the adapter only sends rows that
        ' belong to the table and are marked as added.
        _ds_note.Tables(0).Rows.Add(newrw)
        _da_note.Update(_ds_note)
        Return True
    End Function

    ''' <summary>
    ''' Loads the note whose note_id equals p_id, overwrites only the columns whose properties are
    ''' set, and saves it. Returns False when no row matches and True after a successful Update.
    ''' </summary>
    Function Update_note(ByVal p_id As System.Guid) As Boolean
        ' Get the data into a data Set
        _da_note = New SqlDataAdapter("SELECT * FROM note WHERE note_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_note = New DataSet
        _da_note.Fill(_ds_note)
        ' CommandBuilder object generates Transact-SQL statements that are used automatically to reconcile changes made when you call Update on the DataAdapter.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note)

        ' Update dataset table.
        If _ds_note.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Only Rows(0) is edited. Any further rows returned by the query are left unchanged.
            With _ds_note.Tables(0).Rows(0)
                ' Add the changes to the table.
                .BeginEdit()
                ' Defaults are skipped here as in Insert_note, so this method cannot set a column
                ' back to NULL. A note_id set to something other than p_id is written into the
                ' loaded row's note_id column.
                If Me.note_id <> Nothing Then
                    .Item("note_id") = Me.note_id
                End If
                If Me.created_by_id <> Nothing Then
                    .Item("created_by_id") = Me.created_by_id
                End If
                If Me.create_date <> Nothing Then
                    .Item("create_date") = Me.create_date
                End If
                If Me.pref_note_type_id <> Nothing Then
                    .Item("pref_note_type_id") = Me.pref_note_type_id
                End If
                If Me.note_comment IsNot Nothing Then
                    .Item("note_comment") = Me.note_comment
                End If
                If Me.ol_client_id <> Nothing Then
                    .Item("ol_client_id") = Me.ol_client_id
                End If
                If Me.modify_date <> Nothing Then
                    .Item("modify_date") = Me.modify_date
                End If
                If Me.modified_by_id <> Nothing Then
                    .Item("modified_by_id") = Me.modified_by_id
                End If
                If Me.clc_project_name IsNot Nothing Then
                    .Item("clc_project_name") = Me.clc_project_name
                End If
                ' As with the other string columns, IsNot Nothing lets an empty
                ' clc_contact_name be written and skips only Nothing.
                If Me.clc_contact_name IsNot Nothing Then
                    .Item("clc_contact_name") = Me.clc_contact_name
                End If
                If Me.clc_project_number IsNot Nothing Then
                    .Item("clc_project_number") = Me.clc_project_number
                End If
                If Me.clc_project_id <> Nothing Then
                    .Item("clc_project_id") = Me.clc_project_id
                End If
                If Me.clc_project_name_full IsNot Nothing Then
                    .Item("clc_project_name_full") = Me.clc_project_name_full
                End If
                If Me.clc_note_type IsNot Nothing Then
                    .Item("clc_note_type") = Me.clc_note_type
                End If
                ' The builder's UPDATE compares the values loaded by Fill in its WHERE clause. If
                ' another session changed the row in between, Update raises a
                ' DBConcurrencyException instead of overwriting it.
                .EndEdit()
                ' Update  
                _da_note.Update(_ds_note)
            End With
            Return True
        End If
    End Function

    ''' <summary>
    ''' Removes the note row matching p_id and returns whatever SQLNative.ExecuteSql returns. Rows
    ''' in note_contact or note_project that refer to the note are not touched here.
    ''' </summary>
    Function Delete_note(ByVal p_id As System.Guid) As Boolean
        Dim sSQL As String = "DELETE FROM note WHERE note_id = '" & p_id.ToString & "';"
        Dim pSQL As New SQLNative
        Return pSQL.ExecuteSql(sSQL, False)
    End Function
End Class

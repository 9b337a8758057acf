' Reads and writes note_contact rows, each linking one note to one contact, in the same way as
' note. Insert and update go through an adapter and command builder on the session connection
' "cnGlobal", while deletes go through SQLNative. Properties at their default value are not
' written. Links can be deleted either by their own id or by the note and contact pair.
Imports System.Data
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class note_contact
    Dim _note_contact_id As System.Guid
    Dim _note_id As System.Guid
    Dim _contact_id As System.Guid
    Dim _ol_client_id As Short
    ''' <summary>
    ''' Starting as String.Empty instead of Nothing matters because the insert and update tests
    ''' treat empty and Nothing alike, so an unset full name is never written.
    ''' </summary>
    Dim _clc_contact_fullname As String = String.Empty
    Dim _ds_note_contact As DataSet
    Dim _da_note_contact As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property note_contact_id() As System.Guid
        Get
            Return _note_contact_id
        End Get
        Set(ByVal value As System.Guid)
            _note_contact_id = value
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
    Public Property contact_id() As System.Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal value As System.Guid)
            _contact_id = value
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
    Public Property clc_contact_fullname() As String
        Get
            Return _clc_contact_fullname
        End Get
        Set(ByVal value As String)
            _clc_contact_fullname = value
        End Set
    End Property

    ''' <summary>
    ''' The WHERE 1=2 select loads only the schema, so NewRow gets every note_contact column.
    ''' Returns True on completion; failures arrive as exceptions from Fill or Update.
    ''' </summary>
    Public Function Insert_note_contact() As Boolean
        ' Create a new dataadapter based on a select statement.
        _da_note_contact = New SqlDataAdapter("SELECT * FROM note_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' Create a new dataset.
        _ds_note_contact = New DataSet()
        ' Fill the dataset
        _da_note_contact.Fill(_ds_note_contact)
        ' Create a new row based on the schema of the table.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_contact)
        Dim newrw As DataRow
        newrw = _ds_note_contact.Tables(0).NewRow()
        ' Add the changes to the table.
        newrw.BeginEdit()
        If Me.note_contact_id <> Nothing Then
            newrw("note_contact_id") = Me.note_contact_id
        End If
        If Me.note_id <> Nothing Then
            newrw("note_id") = Me.note_id
        End If
        If Me.contact_id <> Nothing Then
            newrw("contact_id") = Me.contact_id
        End If
        ' A client id of 0 equals Nothing for a Short and is therefore skipped.
        If Me.ol_client_id <> Nothing Then
            newrw("ol_client_id") = Me.ol_client_id
        End If
        ' Unlike the IsNot Nothing tests in note, <> Nothing on a String is a VB string comparison
        ' in which Nothing equals "". Both Nothing and "" are therefore skipped:
        ' clc_contact_fullname = "" leaves the column unassigned, while any non-empty name is
        ' written.
        If Me.clc_contact_fullname <> Nothing Then
            newrw("clc_contact_fullname") = Me.clc_contact_fullname
        End If
        newrw.EndEdit()
        _ds_note_contact.Tables(0).Rows.Add(newrw)
        _da_note_contact.Update(_ds_note_contact)
        Return True
    End Function

    ''' <summary>
    ''' Loads the link whose note_contact_id equals p_id and returns False if there is none.
    ''' Otherwise it edits Rows(0) with the set properties, saves it and returns True. A change made
    ''' elsewhere after Fill makes Update raise a DBConcurrencyException.
    ''' </summary>
    Function Update_note_contact(ByVal p_id As System.Guid) As Boolean
        ' Get the data into a data Set
        _da_note_contact = New SqlDataAdapter("SELECT * FROM note_contact WHERE note_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_note_contact = New DataSet
        _da_note_contact.Fill(_ds_note_contact)
        ' CommandBuilder object generates Transact-SQL statements that are used automatically to reconcile changes made when you call Update on the DataAdapter.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_contact)

        ' Update dataset table.
        If _ds_note_contact.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            With _ds_note_contact.Tables(0).Rows(0)
                ' Add the changes to the table.
                .BeginEdit()
                If Me.note_contact_id <> Nothing Then
                    .Item("note_contact_id") = Me.note_contact_id
                End If
                If Me.note_id <> Nothing Then
                    .Item("note_id") = Me.note_id
                End If
                If Me.contact_id <> Nothing Then
                    .Item("contact_id") = Me.contact_id
                End If
                If Me.ol_client_id <> Nothing Then
                    .Item("ol_client_id") = Me.ol_client_id
                End If
                ' By the same string rule, an existing full name cannot be blanked through this
                ' method.
                If Me.clc_contact_fullname <> Nothing Then
                    .Item("clc_contact_fullname") = Me.clc_contact_fullname
                End If
                .EndEdit()
                ' Update  
                _da_note_contact.Update(_ds_note_contact)
            End With
            Return True
        End If
    End Function

    ''' <summary>
    ''' Removes a single link by its own id and passes back SQLNative.ExecuteSql's result.
    ''' </summary>
    Function Delete_note_contact(ByVal p_id As System.Guid) As Boolean
        Dim sSQL As String = "DELETE FROM note_contact WHERE note_contact_id = '" & p_id.ToString & "';"
        Dim pSQL As New SQLNative
        Return pSQL.ExecuteSql(sSQL, False)
    End Function
    ''' <summary>
    ''' Removes every row pairing this note with this contact, whatever its note_contact_id, so
    ''' duplicate pairs all go in one statement.
    ''' </summary>
    Function Delete_note_contact(ByVal note_id As System.Guid, ByVal contact_id As System.Guid) As Boolean
        Dim sSQL As String = "DELETE FROM note_contact WHERE note_id = '" & note_id.ToString & "' AND contact_id='" & contact_id.ToString & "';"
        Dim pSQL As New SQLNative
        Return pSQL.ExecuteSql(sSQL, False)
    End Function
End Class

' Persists request-for-information records and their links to projects, contacts, and
' note-document pairings, with one class per table whose public properties mirror its columns.
' Each insert and update opens a SqlDataAdapter on the SqlConnection kept in the web session under
' cnGlobal and fills a DataSet. A SqlCommandBuilder then derives the write command that the
' adapter's Update sends. Inserts start from an empty result set to get the table's column layout,
' while updates load an existing row by key and overwrite only the columns whose properties are
' set. Deletes build a SQL string for SQLNative.ExecuteSql and report success when its result is
' nonzero. Callers set the properties before calling a method, since each method reads them at
' call time.
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Holds one rfi row's values. A Guid property counts as unset when it equals Guid.Empty, and a
''' nullable or string property counts as unset when it is Nothing. Unset values stay DBNull in a
''' new row, or keep their stored value on update, with the exceptions noted below.
''' </summary>
Public Class rfi
    Public Property rfi_id As Guid
    Public Property ol_client_id As Short?
    Public Property user_id As Guid
    Public Property event_id As Long?
    Public Property create_date As Date?
    Public Property create_time As String
    Public Property created_by As Guid
    Public Property modify_date As Date?
    Public Property modify_time As String
    Public Property created_by_id As Guid
    Public Property modified_by_id As Guid
    Public Property date_returned As Date?
    Public Property date_received As Date?
    Public Property description As String
    Public Property modified_by As Guid
    Public Property clc_event_id_Selected As Short?
    Public Property clc_due_date As Date?
    Public Property clc_project_name As String
    Public Property clc_project_number As String
    Public Property clc_contact_name As String
    Public Property clc_project_name_full As String
    Public Property rfi_number As String
    Public Property status_id As Guid
    Public Property notes As String

    ''' <summary>
    ''' Each insert or update call replaces these three objects, so after a call they refer only to
    ''' that call's table and row.
    ''' </summary>
    Private _ds_rfi As DataSet
    Private _da_rfi As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_rfi() As Boolean
        ' WHERE 1=2 matches no row, so Fill returns an empty table that still carries every column
        ' of rfi, giving NewRow the right shape without reading any data.
        _da_rfi = New SqlDataAdapter("SELECT * FROM rfi WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi = New DataSet
        _da_rfi.Fill(_ds_rfi)
        ' The builder derives the INSERT from the SELECT text and must exist before Update runs,
        ' or the adapter has no command for the added row.
        _cmdBuilder = New SqlCommandBuilder(_da_rfi)
        Dim drNew As DataRow
        drNew = _ds_rfi.Tables(0).NewRow
        drNew.BeginEdit()
        ' Comparing a Guid with Nothing compares it against Guid.Empty, so an unset id is skipped
        ' and the column stays DBNull in the new row.
        If Me.rfi_id <> Nothing Then drNew("rfi_id") = Me.rfi_id
        ' ol_client_id is written as text here, so 7 becomes "7", whereas the link classes below
        ' assign the Short directly.
        If Me.ol_client_id IsNot Nothing Then drNew("ol_client_id") = Me.ol_client_id.ToString
        If Me.user_id <> Nothing Then drNew("user_id") = Me.user_id
        If Me.event_id IsNot Nothing Then drNew("event_id") = Me.event_id
        If Me.create_date IsNot Nothing Then drNew("create_date") = Me.create_date
        If Me.create_time IsNot Nothing Then drNew("create_time") = Me.create_time
        If Me.created_by <> Nothing Then drNew("created_by") = Me.created_by
        If Me.modify_date IsNot Nothing Then drNew("modify_date") = Me.modify_date
        If Me.modify_time IsNot Nothing Then drNew("modify_time") = Me.modify_time
        If Me.created_by_id <> Nothing Then drNew("created_by_id") = Me.created_by_id
        If Me.modified_by_id <> Nothing Then drNew("modified_by_id") = Me.modified_by_id
        If Me.date_returned IsNot Nothing Then drNew("date_returned") = Me.date_returned
        If Me.date_received IsNot Nothing Then drNew("date_received") = Me.date_received
        ' Strings are tested only against Nothing, so an empty string is still written rather than
        ' skipped.
        If Me.description IsNot Nothing Then drNew("description") = Me.description
        If Me.modified_by <> Nothing Then drNew("modified_by") = Me.modified_by
        If Me.clc_event_id_Selected IsNot Nothing Then drNew("clc_event_id_Selected") = Me.clc_event_id_Selected
        If Me.clc_due_date IsNot Nothing Then drNew("clc_due_date") = Me.clc_due_date
        If Me.clc_project_number IsNot Nothing Then drNew("clc_project_number") = Me.clc_project_number
        If Me.clc_contact_name IsNot Nothing Then drNew("clc_contact_name") = Me.clc_contact_name
        If Me.clc_project_name_full IsNot Nothing Then drNew("clc_project_name_full") = Me.clc_project_name_full
        If Me.rfi_number IsNot Nothing Then drNew("rfi_number") = Me.rfi_number
        If Me.notes IsNot Nothing Then drNew("notes") = Me.notes
        ' status_id always gets a value: the set Guid, or Guid.Empty when unset. For this reason
        ' the new row never leaves this column DBNull.
        If Me.status_id <> Nothing Then drNew("status_id") = Me.status_id Else drNew("status_id") = Guid.Empty
        drNew.EndEdit()
        ' Adding the row marks it Added, which is what makes Update issue the generated INSERT; a
        ' database error surfaces as an exception, not as a False result.
        _ds_rfi.Tables(0).Rows.Add(drNew)
        _da_rfi.Update(_ds_rfi)

        ' True is returned whenever no exception occurred, so there is no other failure signal.
        Return True
    End Function

    ''' <summary>
    ''' Loads the row whose rfi_id equals p_id and overwrites it from the properties. Returns False
    ''' when no such row exists, and True after saving.
    ''' </summary>
    Public Function Update_rfi(ByVal p_id As Guid) As Boolean
        ' Guid.ToString gives the hyphenated 36-character form, which the quoted literal compares
        ' with rfi_id.
        _da_rfi = New SqlDataAdapter("SELECT * FROM rfi WHERE rfi_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi = New DataSet
        _da_rfi.Fill(_ds_rfi)
        _cmdBuilder = New SqlCommandBuilder(_da_rfi)
        ' An unknown id yields an empty table, and returning here writes nothing.
        If _ds_rfi.Tables(0).Rows.Count = 0 Then Return False
        Dim dr As DataRow
        dr = _ds_rfi.Tables(0).Rows(0)
        dr.BeginEdit()
        ' The row was found by p_id, but a set rfi_id different from p_id is written into the key
        ' column, so the row can end up stored under the new id.
        If Me.rfi_id <> Nothing Then dr("rfi_id") = Me.rfi_id
        If Me.ol_client_id IsNot Nothing Then dr("ol_client_id") = Me.ol_client_id.ToString
        If Me.user_id <> Nothing Then dr("user_id") = Me.user_id
        If Me.event_id IsNot Nothing Then dr("event_id") = Me.event_id
        If Me.create_date IsNot Nothing Then dr("create_date") = Me.create_date
        If Me.create_time IsNot Nothing Then dr("create_time") = Me.create_time
        If Me.created_by <> Nothing Then dr("created_by") = Me.created_by
        If Me.modify_date IsNot Nothing Then dr("modify_date") = Me.modify_date
        If Me.modify_time IsNot Nothing Then dr("modify_time") = Me.modify_time
        If Me.created_by_id <> Nothing Then dr("created_by_id") = Me.created_by_id
        If Me.modified_by_id <> Nothing Then dr("modified_by_id") = Me.modified_by_id
        ' date_returned is the one nullable column that gets cleared: when the property is
        ' Nothing, the stored date becomes DBNull, while other unset properties keep their stored
        ' values.
        If Me.date_returned IsNot Nothing Then dr("date_returned") = Me.date_returned Else dr("date_returned") = DBNull.Value
        If Me.date_received IsNot Nothing Then dr("date_received") = Me.date_received
        If Me.description IsNot Nothing Then dr("description") = Me.description
        If Me.modified_by <> Nothing Then dr("modified_by") = Me.modified_by
        If Me.clc_event_id_Selected IsNot Nothing Then dr("clc_event_id_Selected") = Me.clc_event_id_Selected
        If Me.clc_due_date IsNot Nothing Then dr("clc_due_date") = Me.clc_due_date
        If Me.clc_project_number IsNot Nothing Then dr("clc_project_number") = Me.clc_project_number
        If Me.clc_contact_name IsNot Nothing Then dr("clc_contact_name") = Me.clc_contact_name
        If Me.clc_project_name_full IsNot Nothing Then dr("clc_project_name_full") = Me.clc_project_name_full
        If Me.clc_project_name_full IsNot Nothing Then dr("clc_project_name_full") = Me.clc_project_name_full
        If Me.rfi_number IsNot Nothing Then dr("rfi_number") = Me.rfi_number
        ' As in the insert, an unset status_id resets the stored value to Guid.Empty rather than
        ' keeping it.
        If Me.status_id <> Nothing Then dr("status_id") = Me.status_id Else dr("status_id") = Guid.Empty
        If Me.notes IsNot Nothing Then dr("notes") = Me.notes

        dr.EndEdit()
        _da_rfi.Update(_ds_rfi)

        Return True
    End Function

    ''' <summary>
    ''' Removes the rfi row whose id is p_id. It returns True when ExecuteSql's result is not zero,
    ''' and it does not itself touch rfi_project or rfi_contact rows.
    ''' </summary>
    Public Function Delete_rfi(ByVal p_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM rfi WHERE rfi_id = '" & p_id.ToString & "';"
        Dim sn As New SQLNative
        Return sn.ExecuteSql(strSQL, False) <> 0
    End Function
End Class

''' <summary>
''' Link row between an rfi and a project. It uses the same set-or-skip rules as rfi, with
''' ol_client_id assigned as a Short.
''' </summary>
Public Class rfi_project
    Public Property rfi_project_id As Guid
    Public Property rfi_id As Guid
    Public Property project_id As Guid
    Public Property ol_client_id As Short?

    Private _ds_rfi_project As DataSet
    Private _da_rfi_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_rfi_project() As Boolean
        ' Empty-schema select again, so the table has the rfi_project columns and no rows before
        ' NewRow.
        _da_rfi_project = New SqlDataAdapter("SELECT * FROM rfi_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi_project = New DataSet
        _da_rfi_project.Fill(_ds_rfi_project)
        _cmdBuilder = New SqlCommandBuilder(_da_rfi_project)
        Dim drNew As DataRow
        drNew = _ds_rfi_project.Tables(0).NewRow
        drNew.BeginEdit()
        If Me.rfi_project_id <> Nothing Then drNew("rfi_project_id") = Me.rfi_project_id
        If Me.rfi_id <> Nothing Then drNew("rfi_id") = Me.rfi_id
        If Me.project_id <> Nothing Then drNew("project_id") = Me.project_id
        If Me.ol_client_id IsNot Nothing Then drNew("ol_client_id") = Me.ol_client_id
        drNew.EndEdit()
        _ds_rfi_project.Tables(0).Rows.Add(drNew)
        _da_rfi_project.Update(_ds_rfi_project)

        Return True
    End Function

    ''' <summary>
    ''' With rfiid empty, the row is found by rfi_project_id = p_id. With rfiid given, p_id is
    ''' ignored and rows are selected by rfi_id through a parameter.
    ''' </summary>
    Public Function Update_rfi_project(ByVal p_id As Guid, Optional ByVal rfiid As String = "") As Boolean
        Dim strSQl As String
        If rfiid = "" Then
            strSQl = "SELECT * FROM rfi_project WHERE rfi_project_id = '" & p_id.ToString & "';"
        Else
            strSQl = "SELECT * FROM rfi_project WHERE rfi_id = @rfi_id;"
        End If
        Dim cmdSelect As New SqlCommand(strSQl, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' The parameter is added only on the rfi_id branch, because only that query text contains
        ' @rfi_id.
        If rfiid <> "" Then cmdSelect.Parameters.AddWithValue("@rfi_id", rfiid)
        _da_rfi_project = New SqlDataAdapter(cmdSelect)
        _ds_rfi_project = New DataSet
        _da_rfi_project.Fill(_ds_rfi_project)
        ' The builder reads the adapter's SelectCommand, so it derives the UPDATE the same way
        ' whether that command came from text or from cmdSelect.
        _cmdBuilder = New SqlCommandBuilder(_da_rfi_project)
        If _ds_rfi_project.Tables(0).Rows.Count = 0 Then Return False
        Dim dr As DataRow
        ' Only Rows(0) is edited. When an rfi has several project links, the select has no ORDER
        ' BY, so this query does not fix which link gets changed.
        dr = _ds_rfi_project.Tables(0).Rows(0)
        dr.BeginEdit()
        If Me.rfi_project_id <> Nothing Then dr("rfi_project_id") = Me.rfi_project_id
        If Me.rfi_id <> Nothing Then dr("rfi_id") = Me.rfi_id
        If Me.project_id <> Nothing Then dr("project_id") = Me.project_id
        If Me.ol_client_id IsNot Nothing Then dr("ol_client_id") = Me.ol_client_id
        dr.EndEdit()
        _da_rfi_project.Update(_ds_rfi_project)

        Return True
    End Function

    ''' <summary>
    ''' p_id is matched against rfi_id, so one call removes every project link of that rfi; for
    ''' example, an rfi linked to three projects loses all three rows.
    ''' </summary>
    Public Function Delete_rfi_project(ByVal p_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM rfi_project WHERE rfi_id = '" & p_id.ToString & "';"
        Dim sn As New SQLNative
        Return sn.ExecuteSql(strSQL, False) <> 0
    End Function
End Class

''' <summary>
''' Link row between an rfi and a contact, with the same insert and update pattern as rfi_project.
''' </summary>
Public Class rfi_contact
    Public Property rfi_contact_id As Guid
    Public Property rfi_id As Guid
    Public Property contact_id As Guid
    Public Property ol_client_id As Short?

    Private _ds_rfi_contact As DataSet
    Private _da_rfi_contact As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_rfi_contact() As Boolean
        _da_rfi_contact = New SqlDataAdapter("SELECT * FROM rfi_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi_contact = New DataSet
        _da_rfi_contact.Fill(_ds_rfi_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_rfi_contact)
        Dim drNew As DataRow
        drNew = _ds_rfi_contact.Tables(0).NewRow
        drNew.BeginEdit()
        If Me.rfi_contact_id <> Nothing Then drNew("rfi_contact_id") = Me.rfi_contact_id
        If Me.rfi_id <> Nothing Then drNew("rfi_id") = Me.rfi_id
        If Me.contact_id <> Nothing Then drNew("contact_id") = Me.contact_id
        If Me.ol_client_id IsNot Nothing Then drNew("ol_client_id") = Me.ol_client_id
        drNew.EndEdit()
        _ds_rfi_contact.Tables(0).Rows.Add(drNew)
        _da_rfi_contact.Update(_ds_rfi_contact)

        Return True
    End Function

    ''' <summary>
    ''' Unlike Update_rfi_project, this always locates the row by the link's own id, rfi_contact_id.
    ''' </summary>
    Public Function Update_rfi_contact(ByVal p_id As Guid) As Boolean
        _da_rfi_contact = New SqlDataAdapter("SELECT * FROM rfi_contact WHERE rfi_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi_contact = New DataSet
        _da_rfi_contact.Fill(_ds_rfi_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_rfi_contact)
        If _ds_rfi_contact.Tables(0).Rows.Count = 0 Then Return False
        Dim dr As DataRow
        dr = _ds_rfi_contact.Tables(0).Rows(0)
        dr.BeginEdit()
        If Me.rfi_contact_id <> Nothing Then dr("rfi_contact_id") = Me.rfi_contact_id
        If Me.rfi_id <> Nothing Then dr("rfi_id") = Me.rfi_id
        If Me.contact_id <> Nothing Then dr("contact_id") = Me.contact_id
        If Me.ol_client_id IsNot Nothing Then dr("ol_client_id") = Me.ol_client_id
        dr.EndEdit()
        _da_rfi_contact.Update(_ds_rfi_contact)

        Return True
    End Function

    ''' <summary>
    ''' p_id is compared with rfi_id, so this overload clears all contact links of one rfi at once.
    ''' </summary>
    Public Function Delete_rfi_contact(ByVal p_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM rfi_contact WHERE rfi_id = '" & p_id.ToString & "';"
        Dim sn As New SQLNative
        Return sn.ExecuteSql(strSQL, False) <> 0
    End Function

    ''' <summary>
    ''' Removes one link only when both ids match the same row, so a contact link belonging to a
    ''' different rfi is left in place.
    ''' </summary>
    Public Function Delete_rfi_contact(ByVal rfi_contact_id As Guid, ByVal rfi_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM rfi_contact WHERE rfi_contact_id = '" & rfi_contact_id.ToString & "' AND rfi_id='" & rfi_id.ToString & "';"
        Dim sn As New SQLNative
        Return sn.ExecuteSql(strSQL, False) <> 0
    End Function
End Class

''' <summary>
''' Link row between a note and a document. Every method here catches any exception and returns
''' False, so a connection or constraint failure never reaches the caller as an exception.
''' </summary>
Public Class note_document
    Public Property note_document_id As Guid
    Public Property note_id As Guid
    Public Property document_id As Guid
    Public Property ol_client_id As Short?

    Private _ds_note_document As DataSet
    Private _da_note_document As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_note_document() As Boolean
        Try
            _da_note_document = New SqlDataAdapter("SELECT * FROM note_document WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_note_document = New DataSet
            _da_note_document.Fill(_ds_note_document)
            _cmdBuilder = New SqlCommandBuilder(_da_note_document)
            Dim drNew As DataRow
            drNew = _ds_note_document.Tables(0).NewRow
            drNew.BeginEdit()
            If Me.note_document_id <> Nothing Then drNew("note_document_id") = Me.note_document_id
            If Me.note_id <> Nothing Then drNew("note_id") = Me.note_id
            If Me.document_id <> Nothing Then drNew("document_id") = Me.document_id
            If Me.ol_client_id IsNot Nothing Then drNew("ol_client_id") = Me.ol_client_id
            drNew.EndEdit()
            _ds_note_document.Tables(0).Rows.Add(drNew)
            ' Any failure from Fill, the builder, or Update lands in the Catch below and becomes
            ' False.
            _da_note_document.Update(_ds_note_document)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Update_note_document(ByVal p_id As Guid) As Boolean
        Try
            _da_note_document = New SqlDataAdapter("SELECT * FROM note_document WHERE note_document_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_note_document = New DataSet
            _da_note_document.Fill(_ds_note_document)
            _cmdBuilder = New SqlCommandBuilder(_da_note_document)
            ' This False cannot be told apart from a caught error, so a caller cannot distinguish
            ' a missing row from a failure.
            If _ds_note_document.Tables(0).Rows.Count = 0 Then Return False
            Dim dr As DataRow
            dr = _ds_note_document.Tables(0).Rows(0)
            dr.BeginEdit()
            If Me.note_document_id <> Nothing Then dr("note_document_id") = Me.note_document_id
            If Me.note_id <> Nothing Then dr("note_id") = Me.note_id
            If Me.document_id <> Nothing Then dr("document_id") = Me.document_id
            If Me.ol_client_id IsNot Nothing Then dr("ol_client_id") = Me.ol_client_id
            dr.EndEdit()
            _da_note_document.Update(_ds_note_document)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Delete_note_document(ByVal p_id As Guid) As Boolean
        Try
            ' This delete matches the link's own id, note_document_id, unlike the rfi link deletes
            ' above, which match the parent rfi_id.
            Dim strSQL As String = "DELETE FROM note_document WHERE note_document_id = '" & p_id.ToString & "';"
            Dim sn As New SQLNative
            Return sn.ExecuteSql(strSQL, False) <> 0
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

' Maps one row of the document_contact table to typed properties and writes it through ADO.NET.
' Callers set the properties and then call the insert or update method. Each of those methods
' builds a new adapter on the SqlConnection stored in the session under "cnGlobal" and lets
' SqlCommandBuilder generate the write command. It then copies into a DataRow only the properties
' that hold a value. Deletion instead builds a DELETE statement and hands it to SQLNative.
Imports System.Web
Imports System.Data.SqlClient
Public Class document_contact
#Region " Property Declarations "
    ''' <summary>
    ''' Guid properties treat Guid.Empty as "not set": comparing a Guid with Nothing in VB compares
    ''' it with Guid.Empty, so such values are never copied into the row.
    ''' </summary>
    Private _document_contact_id As Guid
    Private _document_id As Guid
    Private _contact_id As Guid
    ''' <summary>
    ''' Nullable integers use Nothing as "not set" and are tested with IsNot Nothing, so a value of
    ''' 0 is still written.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _is_default_contact As Integer?
    Public Property document_contact_id As Guid
        Get
            Return _document_contact_id
        End Get
        Set(value As Guid)
            _document_contact_id = value
        End Set
    End Property
    Public Property document_id As Guid
        Get
            Return _document_id
        End Get
        Set(value As Guid)
            _document_id = value
        End Set
    End Property
    Public Property contact_id As Guid
        Get
            Return _contact_id
        End Get
        Set(value As Guid)
            _contact_id = value
        End Set
    End Property
    Public Property ol_client_id As Integer?
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer?)
            _ol_client_id = value
        End Set
    End Property
    Public Property is_default_contact As Integer?
        Get
            Return _is_default_contact
        End Get
        Set(value As Integer?)
            _is_default_contact = value
        End Set
    End Property

#End Region
#Region " Internal Property Declarations "
    ''' <summary>
    ''' Each insert or update call replaces these, so nothing carries over from one call to the
    ''' next.
    ''' </summary>
    Private _ds_document_contact As DataSet
    Private _da_document_contact As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
#End Region
#Region " Do Inserts "
    ''' <summary>
    ''' Returns True once the adapter has written the row; a database error surfaces as an
    ''' exception, not as False.
    ''' </summary>
    Public Function Insert_document_contact() As Boolean
        'Initialiaze table definitions and datasets
        _da_document_contact = New SqlDataAdapter("SELECT * FROM document_contact WHERE 1=2;", _
                                                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_contact = New DataSet
        ' WHERE 1=2 matches no rows, so Fill only returns the table's columns. That gives NewRow
        ' the right shape and lets the builder derive the INSERT.
        _da_document_contact.Fill(_ds_document_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_document_contact)

        'Prepare for update
        Dim row As DataRow
        row = _ds_document_contact.Tables(0).NewRow
        row.BeginEdit()
        ' A property left at Guid.Empty leaves that column DBNull in the new row, so an object
        ' with only contact_id set sends DBNull for document_contact_id and document_id.
        If Me.document_contact_id <> Nothing Then row("document_contact_id") = Me.document_contact_id
        If Me.document_id <> Nothing Then row("document_id") = Me.document_id
        If Me.contact_id <> Nothing Then row("contact_id") = Me.contact_id
        If Me.ol_client_id IsNot Nothing Then row("ol_client_id") = Me.ol_client_id
        If Me.is_default_contact IsNot Nothing Then row("is_default_contact") = Me.is_default_contact
        row.EndEdit()
        _ds_document_contact.Tables(0).Rows.Add(row)
        ' The row is in the Added state, so Update runs the generated INSERT for it.
        _da_document_contact.Update(_ds_document_contact)

        Return True
    End Function
#End Region
#Region " Do Updates "
    ''' <summary>
    ''' With document_id empty the row is found by p_id; otherwise p_id is ignored and only the
    ''' first row returned for that document is changed. The method returns False only when nothing
    ''' matches.
    ''' </summary>
    Public Function Update_document_contact(ByVal p_id As Guid, Optional ByVal document_id As String = "") As Boolean
        Dim xSQL As String
        If document_id = "" Then
            xSQL = "SELECT * FROM document_contact WHERE document_contact_id = '" & p_id.ToString & "';"
        Else
            ' Doubling each single quote keeps a quote in the value from closing the SQL literal.
            xSQL = "SELECT * FROM document_contact WHERE document_id = '" & Replace(document_id, "'", "''") & "';"
        End If
        _da_document_contact = New SqlDataAdapter(xSQL, _
            CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_contact = New DataSet
        _da_document_contact.Fill(_ds_document_contact)
        ' The builder derives the UPDATE from this SELECT and needs key columns in its result to
        ' do so.
        _cmdBuilder = New SqlCommandBuilder(_da_document_contact)
        If _ds_document_contact.Tables(0).Rows.Count = 0 Then Return False
        Dim row As DataRow = _ds_document_contact.Tables(0).Rows(0)
        'Prepare for update
        row.BeginEdit()
        If Me.document_contact_id <> Nothing Then row("document_contact_id") = Me.document_contact_id
        ' A Nothing string equals "" in VB, so this runs only when document_id was passed. New
        ' Guid throws a FormatException for text that is not in GUID form.
        If document_id <> Nothing Then row("document_id") = New Guid(document_id)
        If Me.contact_id <> Nothing Then row("contact_id") = Me.contact_id
        If Me.ol_client_id IsNot Nothing Then row("ol_client_id") = Me.ol_client_id
        If Me.is_default_contact IsNot Nothing Then row("is_default_contact") = Me.is_default_contact
        row.EndEdit()
        _da_document_contact.Update(_ds_document_contact)
        Return True
    End Function
#End Region
#Region " Do Stored Procedures "
    ''' <summary>
    ''' A non-empty pdocument_id removes every contact row of that document, not just one as the
    ''' update changes.
    ''' </summary>
    Public Function Delete_document_contact(ByVal p_id As Guid, Optional ByVal pdocument_id As String = "") As Boolean
        Dim xSQL As String
        If pdocument_id = "" Then
            xSQL = "DELETE FROM document_contact WHERE document_contact_id = '" & p_id.ToString & "';"
        Else
            xSQL = "DELETE FROM document_contact WHERE document_id = '" & Replace(pdocument_id, "'", "''") & "';"
        End If
        Dim oNative As New SQLNative
        ' The value ExecuteSql returns is converted to the Boolean result with CBool.
        Return CBool(oNative.ExecuteSql(xSQL, False))
    End Function
#End Region
End Class

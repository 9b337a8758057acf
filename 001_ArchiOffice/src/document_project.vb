' Maps one row of the document_project table, which ties a document to a project, and writes it
' with a DataSet, SqlDataAdapter and SqlCommandBuilder over the session's "cnGlobal" connection.
' Insert and update both fill a dataset first, so the builder can read the table layout, then copy
' the set properties into a DataRow and call Update. Delete skips the dataset and sends a DELETE
' statement to SQLNative. Properties must be set before the insert or update call, because those
' calls read them.
Imports System.Web
Imports System.Data.SqlClient
Public Class document_project
#Region " Property Declarations "
    ''' <summary>
    ''' Guid.Empty marks an unset Guid here: the writes compare with Nothing, which for a Guid means
    ''' Guid.Empty.
    ''' </summary>
    Private _document_project_id As Guid
    Private _document_id As Guid
    Private _project_id As Guid
    ''' <summary>
    ''' Nothing means unset; 0 counts as a real value and is written.
    ''' </summary>
    Private _ol_client_id As Integer?
    Public Property document_project_id As Guid
        Get
            Return _document_project_id
        End Get
        Set(value As Guid)
            _document_project_id = value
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
    Public Property project_id As Guid
        Get
            Return _project_id
        End Get
        Set(value As Guid)
            _project_id = value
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

#End Region
#Region " Internal Property Declarations "
    ''' <summary>
    ''' Rebuilt by every insert and update call.
    ''' </summary>
    Private _ds_document_project As DataSet
    Private _da_document_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
#End Region
#Region " Do Inserts "
    ''' <summary>
    ''' Always returns True when no exception occurs.
    ''' </summary>
    Public Function Insert_document_project() As Boolean
        'Initialiaze table definitions and datasets
        _da_document_project = New SqlDataAdapter("SELECT * FROM document_project WHERE 1=2;", _
                                                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_project = New DataSet
        ' Fill on a query that matches no rows still loads the column schema, which NewRow and the
        ' generated INSERT both need.
        _da_document_project.Fill(_ds_document_project)
        _cmdBuilder = New SqlCommandBuilder(_da_document_project)

        'Prepare for update
        Dim row As DataRow
        row = _ds_document_project.Tables(0).NewRow
        row.BeginEdit()
        ' Unset Guids are skipped, so those columns go to the database as DBNull.
        If Me.document_project_id <> Nothing Then row("document_project_id") = Me.document_project_id
        If Me.document_id <> Nothing Then row("document_id") = Me.document_id
        If Me.project_id <> Nothing Then row("project_id") = Me.project_id
        If Me.ol_client_id IsNot Nothing Then row("ol_client_id") = Me.ol_client_id
        row.EndEdit()
        _ds_document_project.Tables(0).Rows.Add(row)
        ' Update sends the added row as an INSERT.
        _da_document_project.Update(_ds_document_project)

        Return True
    End Function
#End Region
#Region " Do Updates "
    ''' <summary>
    ''' When document_id is given, it selects the rows and p_id plays no part. Only Rows(0) is
    ''' edited, so other rows for that document stay as they were.
    ''' </summary>
    Public Function Update_document_project(ByVal p_id As Guid, Optional ByVal document_id As String = "") As Boolean
        Dim xSQL As String
        If document_id = "" Then
            xSQL = "SELECT * FROM document_project WHERE document_project_id = '" & p_id.ToString & "';"
        Else
            xSQL = "SELECT * FROM document_project WHERE document_id = '" & Replace(document_id, "'", "''") & "';"
        End If
        _da_document_project = New SqlDataAdapter(xSQL, _
            CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_project = New DataSet
        _da_document_project.Fill(_ds_document_project)
        ' The generated UPDATE locates the row through the key columns in this SELECT's result.
        _cmdBuilder = New SqlCommandBuilder(_da_document_project)
        ' Returns False when no row matches, before anything is changed.
        If _ds_document_project.Tables(0).Rows.Count = 0 Then Return False
        Dim row As DataRow = _ds_document_project.Tables(0).Rows(0)
        'Prepare for update
        row.BeginEdit()
        If Me.document_project_id <> Nothing Then row("document_project_id") = Me.document_project_id
        ' This runs only for a non-empty document_id, since VB compares a Nothing string as "".
        ' The text must parse as a GUID or New Guid throws.
        If document_id <> Nothing Then row("document_id") = New Guid(document_id)
        If Me.project_id <> Nothing Then row("project_id") = Me.project_id
        If Me.ol_client_id IsNot Nothing Then row("ol_client_id") = Me.ol_client_id
        row.EndEdit()
        _da_document_project.Update(_ds_document_project)
        Return True
    End Function
#End Region
#Region " Do Stored Procedures "
    ''' <summary>
    ''' An empty pdocument_id deletes by p_id. Any other value deletes all rows of that document.
    ''' </summary>
    Public Function Delete_document_project(ByVal p_id As Guid, Optional ByVal pdocument_id As String = "") As Boolean
        Dim xSQL As String
        If pdocument_id = "" Then
            xSQL = "DELETE FROM document_project WHERE document_project_id = '" & p_id.ToString & "';"
        Else
            xSQL = "DELETE FROM document_project WHERE document_id = '" & Replace(pdocument_id, "'", "''") & "';"
        End If
        Dim oNative As New SQLNative
        ' CBool turns the value ExecuteSql returns into this method's result.
        Return CBool(oNative.ExecuteSql(xSQL, False))
    End Function
#End Region
End Class

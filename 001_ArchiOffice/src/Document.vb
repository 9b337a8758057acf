Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' The kind of folder asked of Document.get_DocumentPath; callers also pass the numbers.
''' </summary>
Public Enum DocumentType
    ''' <summary>
    ''' Only 0 and 2 have names. get_DocumentPath sends 1, and any other number that is not 0 or 2,
    ''' to the templates folder through its Case Else.
    ''' </summary>
    Project = 0
    ''' <summary>
    ''' A contact folder is shared by all contacts and does not depend on the id. Callers build each
    ''' contact's own folder beneath it.
    ''' </summary>
    Contact = 2
End Enum

''' <summary>
''' One row of the document table, with the shared path and download helpers of the document pages.
''' Rows are written through an adapter on the session connection "cnGlobal", which is not closed
''' here. A property that was never set is left out of an insert or update, so an update writes
''' only what the caller set.
''' Folders: the storage root is preferences.doc_link_path_win; project documents lie under
''' Storage/Project Docs/&lt;project folder&gt;, contact documents under Storage/Contact Docs and
''' document templates under Storage/Templates. Folder paths end with "/".
''' </summary>
Public Class Document
#Region " Property Declarations "
    ''' <summary>
    ''' The backing fields are nullable, so Nothing means "never set" and lp_SetRow can leave such
    ''' columns out. The public getters hide this by returning GetValueOrDefault: Guid.Empty,
    ''' Date.MinValue or 0.
    ''' </summary>
    Private _document_id As Guid?
    Private _parent_id As Guid?
    Private _clc_file_type_id As Guid?
    Private _clc_project_id As Guid?
    Private _pref_document_type_id As Guid?
    Private _pref_document_template_id As Guid?
    Private _created_by_id As Guid?
    Private _modified_by_id As Guid?
    Private _last_viewed_by_id As Guid?
    Private _create_date As Date?
    Private _modify_date As Date?
    Private _document_date As Date?
    Private _last_viewed_date As Date?
    ''' <summary>
    ''' For the string fields, Nothing means unset. An empty string counts as set and is written to
    ''' the column, except for _sequence_nr.
    ''' </summary>
    Private _title As String
    Private _description As String
    Private _file_name As String
    Private _file_unc_path As String
    Private _doc_path As String
    Private _document_status As String
    Private _record_type As String
    Private _file_storage_structure As String
    ''' <summary>
    ''' This is the only field where an empty string also counts as unset, because lp_SetRow tests
    ''' it with IsNullOrEmpty. An update can therefore never clear it to "".
    ''' </summary>
    Private _sequence_nr As String
    Private _clc_file_ext As String
    Private _clc_file_type As String
    Private _clc_file_type_icon As String
    Private _clc_project_folder As String
    Private _clc_project_name As String
    Private _clc_project_name_full As String
    Private _clc_project_number As String
    Private _ol_client_id As Integer?
    Private _is_folder As Integer?
    Private _is_link As Integer?
    Private _is_email As Integer?
    Private _is_attachment As Integer?
    Private _flag_use As Integer?
    Private _sort_order As Integer?
    Private _use_v9filepath As Integer?

    ''' <summary>
    ''' An id that was never set reads back as Guid.Empty. gf_SaveDocument always sets a new Guid
    ''' before inserting, so the link row can reuse it.
    ''' </summary>
    Public Property document_id As Guid
        Get
            Return _document_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _document_id = value
        End Set
    End Property
    Public Property parent_id As Guid
        Get
            Return _parent_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _parent_id = value
        End Set
    End Property
    Public Property clc_file_type_id As Guid
        Get
            Return _clc_file_type_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _clc_file_type_id = value
        End Set
    End Property
    Public Property clc_project_id As Guid
        Get
            Return _clc_project_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _clc_project_id = value
        End Set
    End Property
    Public Property pref_document_type_id As Guid
        Get
            Return _pref_document_type_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _pref_document_type_id = value
        End Set
    End Property
    Public Property pref_document_template_id As Guid
        Get
            Return _pref_document_template_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _pref_document_template_id = value
        End Set
    End Property
    Public Property created_by_id As Guid
        Get
            Return _created_by_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _created_by_id = value
        End Set
    End Property
    Public Property modified_by_id As Guid
        Get
            Return _modified_by_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _modified_by_id = value
        End Set
    End Property
    Public Property last_viewed_by_id As Guid
        Get
            Return _last_viewed_by_id.GetValueOrDefault
        End Get
        Set(value As Guid)
            _last_viewed_by_id = value
        End Set
    End Property
    ''' <summary>
    ''' An unset date reads as Date.MinValue, which cannot be told apart from a stored minimum date.
    ''' </summary>
    Public Property create_date As Date
        Get
            Return _create_date.GetValueOrDefault
        End Get
        Set(value As Date)
            _create_date = value
        End Set
    End Property
    Public Property modify_date As Date
        Get
            Return _modify_date.GetValueOrDefault
        End Get
        Set(value As Date)
            _modify_date = value
        End Set
    End Property
    Public Property document_date As Date
        Get
            Return _document_date.GetValueOrDefault
        End Get
        Set(value As Date)
            _document_date = value
        End Set
    End Property
    Public Property last_viewed_date As Date
        Get
            Return _last_viewed_date.GetValueOrDefault
        End Get
        Set(value As Date)
            _last_viewed_date = value
        End Set
    End Property
    Public Property title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
        End Set
    End Property
    Public Property description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property
    Public Property file_name As String
        Get
            Return _file_name
        End Get
        Set(value As String)
            _file_name = value
        End Set
    End Property
    Public Property file_unc_path As String
        Get
            Return _file_unc_path
        End Get
        Set(value As String)
            _file_unc_path = value
        End Set
    End Property
    Public Property doc_path As String
        Get
            Return _doc_path
        End Get
        Set(value As String)
            _doc_path = value
        End Set
    End Property
    Public Property document_status As String
        Get
            Return _document_status
        End Get
        Set(value As String)
            _document_status = value
        End Set
    End Property
    Public Property record_type As String
        Get
            Return _record_type
        End Get
        Set(value As String)
            _record_type = value
        End Set
    End Property
    Public Property file_storage_structure As String
        Get
            Return _file_storage_structure
        End Get
        Set(value As String)
            _file_storage_structure = value
        End Set
    End Property
    Public Property sequence_nr As String
        Get
            Return _sequence_nr
        End Get
        Set(value As String)
            _sequence_nr = value
        End Set
    End Property
    Public Property clc_file_ext As String
        Get
            Return _clc_file_ext
        End Get
        Set(value As String)
            _clc_file_ext = value
        End Set
    End Property
    Public Property clc_file_type As String
        Get
            Return _clc_file_type
        End Get
        Set(value As String)
            _clc_file_type = value
        End Set
    End Property
    Public Property clc_file_type_icon As String
        Get
            Return _clc_file_type_icon
        End Get
        Set(value As String)
            _clc_file_type_icon = value
        End Set
    End Property
    Public Property clc_project_folder As String
        Get
            Return _clc_project_folder
        End Get
        Set(value As String)
            _clc_project_folder = value
        End Set
    End Property
    Public Property clc_project_name As String
        Get
            Return _clc_project_name
        End Get
        Set(value As String)
            _clc_project_name = value
        End Set
    End Property
    Public Property clc_project_name_full As String
        Get
            Return _clc_project_name_full
        End Get
        Set(value As String)
            _clc_project_name_full = value
        End Set
    End Property
    Public Property clc_project_number As String
        Get
            Return _clc_project_number
        End Get
        Set(value As String)
            _clc_project_number = value
        End Set
    End Property
    ''' <summary>
    ''' If this is unset it reads as 0. gf_SaveDocument copies the value into the project link, so
    ''' the two rows carry the same client number.
    ''' </summary>
    Public Property ol_client_id As Integer
        Get
            Return _ol_client_id.GetValueOrDefault
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
    ''' <summary>
    ''' Setting 0 still counts as set, so is_folder = 0 is written explicitly. Leaving the property
    ''' untouched writes nothing to that column.
    ''' </summary>
    Public Property is_folder As Integer
        Get
            Return _is_folder.GetValueOrDefault
        End Get
        Set(value As Integer)
            _is_folder = value
        End Set
    End Property
    Public Property is_link As Integer
        Get
            Return _is_link.GetValueOrDefault
        End Get
        Set(value As Integer)
            _is_link = value
        End Set
    End Property
    Public Property is_email As Integer
        Get
            Return _is_email.GetValueOrDefault
        End Get
        Set(value As Integer)
            _is_email = value
        End Set
    End Property
    Public Property is_attachment As Integer
        Get
            Return _is_attachment.GetValueOrDefault
        End Get
        Set(value As Integer)
            _is_attachment = value
        End Set
    End Property
    Public Property flag_use As Integer
        Get
            Return _flag_use.GetValueOrDefault
        End Get
        Set(value As Integer)
            _flag_use = value
        End Set
    End Property
    Public Property sort_order As Integer
        Get
            Return _sort_order.GetValueOrDefault
        End Get
        Set(value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property use_v9filepath As Integer
        Get
            Return _use_v9filepath.GetValueOrDefault
        End Get
        Set(value As Integer)
            _use_v9filepath = value
        End Set
    End Property
#End Region
#Region " Internal Property Declarations "
    ''' <summary>
    ''' These three objects are recreated on every Insert_document or Update_document call. The
    ''' latest call's adapter and builder stay alive until the next call replaces them.
    ''' </summary>
    Private _ds_document As DataSet
    Private _da_document As SqlDataAdapter
    ''' <summary>
    ''' The builder generates the INSERT and UPDATE commands from the adapter's SELECT. Without it,
    ''' Update has no command for the changed row and throws.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder
#End Region
#Region " Do Inserts "
    ''' <summary>
    ''' Insert_document loads an empty table that has the document columns, adds one new row filled
    ''' by lp_SetRow, and sends it through the adapter. Every column whose property was never set
    ''' stays DBNull in that row.
    ''' </summary>
    Public Function Insert_document() As Boolean
        'Initialiaze table definitions and datasets
        _da_document = New SqlDataAdapter("SELECT * FROM document WHERE 1=2;", _
                                          CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' A new DataSet is created on each call, so rows from an earlier insert on the same object
        ' are never sent again.
        _ds_document = New DataSet
        ' The query matches no rows; the fill only loads the columns, so NewRow gets the schema.
        _da_document.Fill(_ds_document)
        ' The builder must exist before Update, so that the adapter can create its INSERT from the
        ' columns loaded by Fill.
        _cmdBuilder = New SqlCommandBuilder(_da_document)

        ' NewRow starts every column as DBNull. Only the values set through the properties are
        ' copied in next.
        Dim row As DataRow = _ds_document.Tables(0).NewRow
        row.BeginEdit()
        lp_SetRow(row)
        row.EndEdit()
        ' Adding the row marks it Added, and that state is what makes Update issue an INSERT
        ' rather than skip the row.
        _ds_document.Tables(0).Rows.Add(row)
        ' An error from the database, such as a missing required column or a duplicate key, is
        ' thrown here to the caller.
        _da_document.Update(_ds_document)

        ' Always True. A failed insert surfaces as an exception from Update.
        Return True
    End Function
#End Region
#Region " Do Updates "
    ''' <summary>
    ''' Writes the properties that were set to the row with this id. Returns False when no row has it.
    ''' </summary>
    Public Function Update_document(ByVal p_id As Guid) As Boolean
        ' The id is passed as a typed uniqueidentifier parameter, so it is never spliced into the
        ' SQL text.
        Dim cmd As New SqlCommand("SELECT * FROM document WHERE document_id = @document_id;", _
                                  CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        cmd.Parameters.Add(New SqlParameter("@document_id", SqlDbType.UniqueIdentifier)).Value = p_id
        _da_document = New SqlDataAdapter(cmd)
        _ds_document = New DataSet
        ' After the fill the table holds zero rows or one row for this id, together with the
        ' column schema the builder needs.
        _da_document.Fill(_ds_document)
        ' Building the UPDATE needs key column information from the SELECT, and that comes from
        ' the document table itself.
        _cmdBuilder = New SqlCommandBuilder(_da_document)
        ' A missing id returns False before anything is written. The adapter and dataset fields
        ' still hold the empty result.
        If _ds_document.Tables(0).Rows.Count = 0 Then Return False
        Dim row As DataRow = _ds_document.Tables(0).Rows(0)
        row.BeginEdit()
        ' lp_SetRow also copies _document_id when it is set. An id that differs from p_id is
        ' therefore written into the fetched row as its new value.
        lp_SetRow(row)
        row.EndEdit()
        ' Only this one modified row is sent. Columns that lp_SetRow skipped keep the values that
        ' were fetched from the database.
        _da_document.Update(_ds_document)
        Return True
    End Function

    ''' <summary>
    ''' Copies each property that was set into its column.
    ''' </summary>
    Private Sub lp_SetRow(ByVal row As DataRow)
        ' Each check below copies a column only when its property was assigned. On insert an unset
        ' column stays DBNull, and on update it keeps its stored value. A value such as Guid.Empty
        ' or 0 that was assigned is still written.
        If _document_id IsNot Nothing Then row("document_id") = _document_id
        If _parent_id IsNot Nothing Then row("parent_id") = _parent_id
        If _clc_file_type_id IsNot Nothing Then row("clc_file_type_id") = _clc_file_type_id
        If _clc_project_id IsNot Nothing Then row("clc_project_id") = _clc_project_id
        If _pref_document_type_id IsNot Nothing Then row("pref_document_type_id") = _pref_document_type_id
        If _pref_document_template_id IsNot Nothing Then row("pref_document_template_id") = _pref_document_template_id
        If _created_by_id IsNot Nothing Then row("created_by_id") = _created_by_id
        If _modified_by_id IsNot Nothing Then row("modified_by_id") = _modified_by_id
        If _last_viewed_by_id IsNot Nothing Then row("last_viewed_by_id") = _last_viewed_by_id
        If _create_date IsNot Nothing Then row("create_date") = _create_date
        If _modify_date IsNot Nothing Then row("modify_date") = _modify_date
        If _document_date IsNot Nothing Then row("document_date") = _document_date
        If _last_viewed_date IsNot Nothing Then row("last_viewed_date") = _last_viewed_date
        If _title IsNot Nothing Then row("title") = _title
        If _description IsNot Nothing Then row("description") = _description
        If _file_name IsNot Nothing Then row("file_name") = _file_name
        If _file_unc_path IsNot Nothing Then row("file_unc_path") = _file_unc_path
        If _doc_path IsNot Nothing Then row("doc_path") = _doc_path
        If _document_status IsNot Nothing Then row("document_status") = _document_status
        If _record_type IsNot Nothing Then row("record_type") = _record_type
        If _file_storage_structure IsNot Nothing Then row("file_storage_structure") = _file_storage_structure
        ' The test is IsNullOrEmpty, not IsNot Nothing, so sequence_nr = "" behaves as if the
        ' property were never set.
        If Not String.IsNullOrEmpty(_sequence_nr) Then row("sequence_nr") = _sequence_nr
        If _clc_file_ext IsNot Nothing Then row("clc_file_ext") = _clc_file_ext
        If _clc_file_type IsNot Nothing Then row("clc_file_type") = _clc_file_type
        If _clc_file_type_icon IsNot Nothing Then row("clc_file_type_icon") = _clc_file_type_icon
        If _clc_project_folder IsNot Nothing Then row("clc_project_folder") = _clc_project_folder
        If _clc_project_name IsNot Nothing Then row("clc_project_name") = _clc_project_name
        If _clc_project_name_full IsNot Nothing Then row("clc_project_name_full") = _clc_project_name_full
        If _clc_project_number IsNot Nothing Then row("clc_project_number") = _clc_project_number
        If _ol_client_id IsNot Nothing Then row("ol_client_id") = _ol_client_id
        If _is_folder IsNot Nothing Then row("is_folder") = _is_folder
        If _is_link IsNot Nothing Then row("is_link") = _is_link
        If _is_email IsNot Nothing Then row("is_email") = _is_email
        If _is_attachment IsNot Nothing Then row("is_attachment") = _is_attachment
        If _flag_use IsNot Nothing Then row("flag_use") = _flag_use
        If _sort_order IsNot Nothing Then row("sort_order") = _sort_order
        If _use_v9filepath IsNot Nothing Then row("use_v9filepath") = _use_v9filepath
    End Sub
#End Region
#Region " Do Deletes "
    ''' <summary>
    ''' Only the document row is deleted here. Rows in document_contact and document_project that
    ''' point at it are left to the caller. The result is ExecuteSql's return value converted with
    ''' CBool.
    ''' </summary>
    Public Function Delete_document(ByVal p_id As Guid) As Boolean
        Dim oNative As New SQLNative
        oNative.AddParameter("@document_id", SqlDbType.UniqueIdentifier, p_id)
        Return CBool(oNative.ExecuteSql("DELETE FROM document WHERE document_id = @document_id;", False))
    End Function

    ''' <summary>
    ''' Deletes the document rows of a folder, given by its path (file_unc_path).
    ''' </summary>
    Public Function Delete_document_Template(ByVal pPath As String) As Boolean
        ' The path must match exactly. Every document row stored with this path is removed, but
        ' rows whose paths lie beneath that folder are not.
        Dim oNative As New SQLNative
        oNative.AddParameter("@file_unc_path", SqlDbType.NVarChar, pPath)
        Return CBool(oNative.ExecuteSql("DELETE FROM document WHERE file_unc_path = @file_unc_path;", False))
    End Function

    ''' <summary>
    ''' Removes only the link of the document to one contact ("CONTACT") or one project (any other
    ''' kind); the document itself stays.
    ''' </summary>
    Public Shared Function Delete_document_Link(ByVal pDocumentId As Guid, ByVal pLinkId As Guid, ByVal pKind As String) As Boolean
        Dim oNative As New SQLNative
        oNative.AddParameter("@document_id", SqlDbType.UniqueIdentifier, pDocumentId)
        oNative.AddParameter("@link_id", SqlDbType.UniqueIdentifier, pLinkId)
        ' The comparison ignores case, so "contact" and "Contact" both remove a contact link. Any
        ' other value, including "", removes a project link, and a null pKind throws at ToUpper.
        If pKind.ToUpper = "CONTACT" Then
            Return CBool(oNative.ExecuteSql("DELETE FROM document_contact WHERE document_id = @document_id AND contact_id = @link_id;", False))
        End If
        Return CBool(oNative.ExecuteSql("DELETE FROM document_project WHERE document_id = @document_id AND project_id = @link_id;", False))
    End Function
#End Region
#Region " Paths "
    ''' <summary>
    ''' The storage root, preferences.doc_link_path_win, with "/" separators and no trailing
    ''' separator.
    ''' </summary>
    Private Shared Function lf_StorageRoot() As String
        ' TOP 1 without ORDER BY takes whichever preferences row the database returns first.
        ' Appending "" turns a NULL or missing value into an empty string.
        Dim oNative As New SQLNative
        Dim lsRoot As String = oNative.ExecuteScalar("SELECT TOP 1 doc_link_path_win FROM preferences") & ""
        ' For example, "D:\Files\" becomes "D:/Files". An empty root yields "", so the folders
        ' built from it start with "/Storage/".
        Return lsRoot.Replace("\", "/").TrimEnd("/"c)
    End Function

    ''' <summary>
    ''' The folder of a project's documents without a trailing separator: the project's own
    ''' project_folder_path when set, otherwise Storage/Project Docs/ and the project's folder (or the
    ''' project folder prefix and number when it has no folder).
    ''' </summary>
    Public Shared Function gf_GetProjectDocPath(ByVal pProjectId As String) As String
        ' Guid.Parse throws a FormatException for an empty or malformed project id.
        ' get_DocumentPath screens out empty ids before calling here.
        Dim oNative As New SQLNative
        oNative.AddParameter("@project_id", SqlDbType.UniqueIdentifier, Guid.Parse(pProjectId))
        ' The reader comes from SQLNative and must be closed before the next query is made below.
        Dim reader As SqlDataReader = oNative.ExecuteSqlReader("SELECT p.project_folder_path, p.folder, p.project_number FROM project p WHERE p.project_id = @project_id")
        Dim lsCustom As String = "", lsFolder As String = "", lsNumber As String = ""
        ' If no project has this id, all three values stay "". The path then falls back to the
        ' prefix alone under Project Docs.
        If reader.Read Then
            lsCustom = reader("project_folder_path") & ""
            lsFolder = reader("folder") & ""
            lsNumber = reader("project_number") & ""
        End If
        reader.Close()
        ' A custom path replaces the storage layout entirely. It is normalised the same way as the
        ' root, with "/" separators and no trailing separator.
        If lsCustom.Trim <> "" Then Return lsCustom.Replace("\", "/").TrimEnd("/"c)
        If lsFolder.Trim = "" Then
            ' A folder name is used as stored, but an empty one is built from the preferences
            ' prefix and the project number. For example, prefix "P-" with number "1042" gives the
            ' folder "P-1042".
            lsFolder = New SQLNative().ExecuteScalar("SELECT TOP 1 project_folder_prefix FROM preferences") & lsNumber
        End If
        ' The folder name is not normalised, so backslashes inside a stored folder value pass
        ' through unchanged.
        Return lf_StorageRoot() & "/Storage/Project Docs/" & lsFolder
    End Function

    ''' <summary>
    ''' A folder ending in "/": 0 the project's documents (pId is the project id), 1 the document
    ''' templates, 2 the contact documents (callers add "C" and the contact id). pId is not used for
    ''' 1 and 2; an empty project id (no project chosen) gives "".
    ''' </summary>
    Public Shared Function get_DocumentPath(ByVal pId As String, ByVal pKind As Integer) As String
        ' pKind is an Integer compared against the enum members, so callers may pass either the
        ' enum or the raw numbers.
        Select Case pKind
            Case DocumentType.Project
                ' Returning "" here avoids the Guid.Parse failure in gf_GetProjectDocPath when no
                ' project is chosen.
                If String.IsNullOrEmpty(pId) Then Return ""
                ' gf_GetProjectDocPath returns the folder without a separator, so the trailing "/"
                ' is added here to match the other kinds.
                Return gf_GetProjectDocPath(pId) & "/"
            Case DocumentType.Contact
                Return lf_StorageRoot() & "/Storage/Contact Docs/"
            Case Else
                Return lf_StorageRoot() & "/Storage/Templates/"
        End Select
    End Function

    ''' <summary>
    ''' The same as get_DocumentPath.
    ''' </summary>
    Public Shared Function DocumentPath(ByVal pId As String, ByVal pKind As Integer) As String
        ' This simply forwards its arguments, with the same results and edge cases as
        ' get_DocumentPath.
        Return get_DocumentPath(pId, pKind)
    End Function

    ''' <summary>
    ''' The stored path (file_unc_path) of a document, or of a document template when pIsTemplate.
    ''' An empty id stands for the top folder: the project's document folder when pProjectId is
    ''' given, otherwise "".
    ''' </summary>
    Public Shared Function getdocFileUNCPath(ByVal pDocId As String, ByVal pIsTemplate As Boolean, ByVal pProjectId As String) As String
        ' An empty document id means the caller is at the tree's top. No query is made in that
        ' case.
        If String.IsNullOrEmpty(pDocId) Then
            If String.IsNullOrEmpty(pProjectId) Then Return ""
            Return gf_GetProjectDocPath(pProjectId)
        End If
        Dim oNative As New SQLNative
        ' Guid.Parse throws for an id that is not empty but is malformed.
        oNative.AddParameter("@id", SqlDbType.UniqueIdentifier, Guid.Parse(pDocId))
        ' Template paths live in pref_document_template, not in the document table, so the flag
        ' selects which table is read.
        If pIsTemplate Then
            Return oNative.ExecuteScalar("SELECT file_unc_path FROM pref_document_template WHERE pref_document_template_id = @id") & ""
        End If
        ' An unknown id or a NULL path both come back as "".
        Return oNative.ExecuteScalar("SELECT file_unc_path FROM document WHERE document_id = @id") & ""
    End Function

    ''' <summary>
    ''' The id of the document stored at this path (linked to the project when pProjectId is given),
    ''' or "" when there is none.
    ''' </summary>
    Public Shared Function gf_GetIdFromPath(ByVal pPath As String, ByVal pProjectId As String) As String
        ' The path comparison is exact. A path with different separators or a trailing "/" finds
        ' no row.
        Dim oNative As New SQLNative
        oNative.AddParameter("@file_unc_path", SqlDbType.NVarChar, pPath)
        ' With no project, the first document that has this path is returned, even if several
        ' share it.
        If String.IsNullOrEmpty(pProjectId) Then
            Return Convert.ToString(oNative.ExecuteScalar("SELECT TOP 1 document_id FROM document WHERE file_unc_path = @file_unc_path"))
        End If
        ' With a project, only documents linked to it through document_project are considered. A
        ' malformed project id throws here.
        oNative.AddParameter("@project_id", SqlDbType.UniqueIdentifier, Guid.Parse(pProjectId))
        ' Convert.ToString gives "" when no row matches, and gf_SaveDocument relies on that to
        ' leave parent_id unset.
        Return Convert.ToString(oNative.ExecuteScalar("SELECT TOP 1 d.document_id FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id " & _
                                     "WHERE d.file_unc_path = @file_unc_path AND dp.project_id = @project_id"))
    End Function

    ''' <summary>
    ''' The file name of a document made from a template: the title (or the template's name when no
    ''' title is given) with the template's extension, after the project number when a project is
    ''' given as "number^name". pNodePath is not part of the name.
    ''' </summary>
    Public Shared Function getDocumentPrefix(ByVal pTemplateName As String, ByVal pTitle As String, ByVal pProjectNumberName As String, ByVal pNodePath As String) As String
        ' For example, template "Letter.docx" with no title and project "1042^Office" gives "1042
        ' Letter.docx". A title made only of spaces trims to "", which gives "1042 .docx".
        Dim lsName As String = If(String.IsNullOrEmpty(pTitle), Path.GetFileNameWithoutExtension(pTemplateName), pTitle.Trim)
        If Not String.IsNullOrEmpty(pProjectNumberName) Then
            ' Only the part before the first "^" is used. A value without "^" is used whole as the
            ' prefix.
            lsName = pProjectNumberName.Split("^"c)(0) & " " & lsName
        End If
        ' GetExtension includes the dot. A template name without an extension adds nothing.
        Return lsName & Path.GetExtension(pTemplateName)
    End Function

    Public Shared Sub gf_Create_Directory(ByVal pPath As String)
        ' CreateDirectory also creates any missing parent folders in the path.
        If Not Directory.Exists(pPath) Then Directory.CreateDirectory(pPath)
    End Sub

    ''' <summary>
    ''' The path is stored exactly as given. gf_GetProjectDocPath normalises it when reading, and an
    ''' empty or blank value sends it back to the default folder under Storage.
    ''' </summary>
    Public Shared Sub gf_UpdateProjectCustomFolderPath(ByVal pProjectId As String, ByVal pPath As String)
        Dim oNative As New SQLNative
        oNative.AddParameter("@project_folder_path", SqlDbType.NVarChar, pPath)
        oNative.AddParameter("@project_id", SqlDbType.UniqueIdentifier, Guid.Parse(pProjectId))
        oNative.ExecuteSql("UPDATE project SET project_folder_path = @project_folder_path WHERE project_id = @project_id", False)
    End Sub
#End Region
#Region " Files "
    ''' <summary>
    ''' Records a file saved in a project folder as a document of the session's project, created by
    ''' the session's user, under the folder's document when the folder has one.
    ''' </summary>
    Public Shared Sub gf_SaveDocument(ByVal pPage As Page, ByVal pFileName As String, ByVal pFilePath As String, ByVal pFolderPath As String, ByVal pRecordType As String)
        ' A missing Session("pid") becomes "", which means the file is recorded without a project
        ' and without a project link.
        Dim lsProjectId As String = pPage.Session("pid") & ""
        ' This throws if the session has no user. That happens before any row is written, so
        ' nothing is half saved.
        Dim lUserId As Guid = Guid.Parse(pPage.Session("gs_user_id").ToString)
        Dim doc As New Document
        With doc
            .document_id = Guid.NewGuid
            .title = pFileName
            .file_name = pFileName
            .file_unc_path = pFilePath
            .doc_path = pFolderPath
            .record_type = pRecordType
            ' The extension keeps its dot, for example ".pdf" for "plan.pdf".
            .clc_file_ext = Path.GetExtension(pFileName)
            .document_status = "Active"
            .is_folder = 0
            .ol_client_id = CInt(pPage.Session("gs_ol_client"))
            .create_date = DateTime.Now
            ' The create, modify and document dates all carry the same timestamp.
            .modify_date = .create_date
            .document_date = .create_date
            .created_by_id = lUserId
            .modified_by_id = lUserId
            ' The parent is the document stored at exactly the folder path and, when there is a
            ' project, linked to that project. Without a match, parent_id stays unset and is left
            ' out of the insert.
            Dim lsParentId As String = gf_GetIdFromPath(pFolderPath, lsProjectId)
            If lsParentId <> "" Then .parent_id = Guid.Parse(lsParentId)
            If lsProjectId <> "" Then .clc_project_id = Guid.Parse(lsProjectId)
            ' The document row must exist before the link below refers to its id. An insert
            ' failure throws here and skips the link.
            .Insert_document()
        End With
        If lsProjectId <> "" Then
            ' The link reuses the new document's id and client number, so the file shows under the
            ' session's project.
            Dim link As New document_project
            link.document_project_id = Guid.NewGuid
            link.document_id = doc.document_id
            link.project_id = Guid.Parse(lsProjectId)
            link.ol_client_id = doc.ol_client_id
            link.Insert_document_project()
        End If
    End Sub

    ''' <summary>
    ''' Sends the file to the browser as an attachment named pFileName (the file's own name when
    ''' empty) and ends the response.
    ''' </summary>
    Public Shared Sub gf_DownloadFile(ByVal pPage As Page, ByVal pPath As String, ByVal pFileName As String)
        ' The name given by the caller is used for the attachment, and the stored file keeps its
        ' own name on disk.
        lp_SendFile(pPage.Response, pPath, pFileName)
    End Sub

    Public Shared Sub gf_DownloadFile(ByVal pResponse As HttpResponse, ByVal pPath As String)
        ' An empty name makes lp_SendFile fall back to the file's own name taken from the path.
        lp_SendFile(pResponse, pPath, "")
    End Sub

    Private Shared Sub lp_SendFile(ByVal pResponse As HttpResponse, ByVal pPath As String, ByVal pFileName As String)
        ' For example, "D:/Files/plan.pdf" is sent as "plan.pdf".
        If String.IsNullOrEmpty(pFileName) Then pFileName = Path.GetFileName(pPath)
        ' Clearing first drops any page output already buffered, so it cannot end up mixed into
        ' the downloaded file.
        pResponse.Clear()
        pResponse.ContentType = "application/octet-stream"
        ' Double quotes are removed because the name sits inside a quoted header value. For
        ' example, My "Plan".pdf is sent as My Plan.pdf.
        pResponse.AddHeader("Content-Disposition", "attachment; filename=""" & pFileName.Replace("""", "") & """")
        ' TransmitFile streams the file from disk without loading it into memory first.
        pResponse.TransmitFile(pPath)
        ' Response.End stops the request by throwing ThreadAbortException. Code placed after this
        ' call in the caller does not run.
        pResponse.End()
    End Sub
#End Region
#Region " Checks "
    ''' <summary>
    ''' True when the template is marked for restricted users only.
    ''' </summary>
    Public Shared Function gf_ValidateDocumentforRestrictUser(ByVal pTemplateId As String) As Boolean
        ' The value is compared as text with "1". A NULL value or an unknown template gives False,
        ' and a malformed id throws.
        Dim oNative As New SQLNative
        oNative.AddParameter("@id", SqlDbType.UniqueIdentifier, Guid.Parse(pTemplateId))
        Return (oNative.ExecuteScalar("SELECT restrict_users FROM pref_document_template WHERE pref_document_template_id = @id") & "") = "1"
    End Function

    ''' <summary>
    ''' True when the template may be used once per project and the project already has a document
    ''' made from it.
    ''' </summary>
    Public Shared Function gf_ValidateDocumentUniqueforProject(ByVal pTemplateId As String, ByVal pProjectId As String) As Boolean
        ' The count joins the template to the project's documents made from it, but only when the
        ' template's unique_for_project is 1. Any count above zero means the template is already
        ' used.
        Dim oNative As New SQLNative
        oNative.AddParameter("@id", SqlDbType.UniqueIdentifier, Guid.Parse(pTemplateId))
        oNative.AddParameter("@project_id", SqlDbType.UniqueIdentifier, Guid.Parse(pProjectId))
        Return CInt(oNative.ExecuteScalar("SELECT COUNT(*) FROM pref_document_template t INNER JOIN document d ON d.pref_document_template_id = t.pref_document_template_id " & _
                    "INNER JOIN document_project dp ON dp.document_id = d.document_id " & _
                    "WHERE t.pref_document_template_id = @id AND t.unique_for_project = 1 AND dp.project_id = @project_id")) > 0
    End Function

    ''' <summary>
    ''' The user's "show document colour scheme" option, saved by UsersOtherOptions.
    ''' </summary>
    Public Shared Function Show_document_colorScheme(ByVal pUserId As String) As Boolean
        ' The setting is read under "DocumentColorScheme|" followed by the user id. Any stored
        ' value other than "1" counts as off.
        Return gf_GetSettings("", "DocumentColorScheme|" & pUserId) = "1"
    End Function
#End Region
End Class

' Holds one project publication entry and writes it to the project_publication table. The caller
' fills the title, author, page, link, year and audit properties, then calls insert for a new row
' or update with an id for an existing one. Delete takes an id and runs a DELETE through
' SQLNative. Insert and update use the session's "cnGlobal" SqlConnection, load a DataSet with a
' SqlDataAdapter and let a SqlCommandBuilder produce the INSERT or UPDATE, copying only set
' properties into the row. page_number is free text, while publication_year is a nullable short.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class project_publication
#Region "Variable Declarations"
    
    ''' <summary>
    ''' Every text field here is tested with = Nothing before it is written, so both Nothing and an
    ''' empty string count as unset and never clear a stored value.
    ''' </summary>
    Dim _project_publication_id As Guid
    Dim _title As String
    Dim _author As String
    ''' <summary>
    ''' Kept as text, so values such as "12-15" fit; nothing parses it.
    ''' </summary>
    Dim _page_number As String
    Dim _project_id As Guid
    Dim _url As String
    Dim _publication_year As Nullable(Of Short)
    ''' <summary>
    ''' Nullable shorts and dates count as unset only while empty; 0 is a real value and is written.
    ''' </summary>
    Dim _sort_order As Nullable(Of Short)
    Dim _shuffle As Nullable(Of Short)
    Dim _ol_client_id As Nullable(Of Short)
    Dim _flag_use As Nullable(Of Short)
    Dim _publication_name As String
    Dim _description As String
    Dim _create_date As Nullable(Of DateTime)
    Dim _modify_date As Nullable(Of DateTime)
    ''' <summary>
    ''' The column here is named created_by_id, unlike create_by_id in the award table. The row
    ''' indexers below must match database column names exactly, or DataRow throws for an unknown
    ''' column.
    ''' </summary>
    Dim _created_by_id As Guid
    Dim _modified_by_id As Guid

    ''' <summary>
    ''' Rebuilt on each insert or update; delete does not touch them.
    ''' </summary>
    Dim _ds_project_publication As DataSet
    Dim _da_project_publication As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Declarations"
    Public Property project_publication_id() As Guid
        Get
            Return _project_publication_id
        End Get
        Set(ByVal value As Guid)
            _project_publication_id = value
        End Set
    End Property
    Public Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    Public Property author() As String
        Get
            Return _author
        End Get
        Set(ByVal value As String)
            _author = value
        End Set
    End Property
    Public Property page_number() As String
        Get
            Return _page_number
        End Get
        Set(ByVal value As String)
            _page_number = value
        End Set
    End Property
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property
    Public Property url() As String
        Get
            Return _url
        End Get
        Set(ByVal value As String)
            _url = value
        End Set
    End Property
    Public Property publication_year() As Nullable(Of Short)
        Get
            Return _publication_year
        End Get
        Set(ByVal value As Nullable(Of Short))
            _publication_year = value
        End Set
    End Property
    Public Property sort_order() As Nullable(Of Short)
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Nullable(Of Short))
            _sort_order = value
        End Set
    End Property
    Public Property shuffle() As Nullable(Of Short)
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Nullable(Of Short))
            _shuffle = value
        End Set
    End Property
    Public Property ol_client_id() As Nullable(Of Short)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Nullable(Of Short))
            _ol_client_id = value
        End Set
    End Property
    Public Property flag_use() As Nullable(Of Short)
        Get
            Return _flag_use
        End Get
        Set(ByVal value As Nullable(Of Short))
            _flag_use = value
        End Set
    End Property
    Public Property publication_name() As String
        Get
            Return _publication_name
        End Get
        Set(ByVal value As String)
            _publication_name = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property create_date() As Nullable(Of DateTime)
        Get
            Return _create_date
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _create_date = value
        End Set
    End Property
    Public Property modify_date() As Nullable(Of DateTime)
        Get
            Return _modify_date
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _modify_date = value
        End Set
    End Property
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal value As Guid)
            _created_by_id = value
        End Set
    End Property
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As Guid)
            _modified_by_id = value
        End Set
    End Property
#End Region

#Region "Method Declarations"

    Public Function Insert_project_publication() As Boolean
        ' The always-false condition brings back the column layout with no data, which is enough
        ' for NewRow and for the builder's INSERT.
        _da_project_publication = New SqlDataAdapter("SELECT * FROM project_publication WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_publication = New DataSet
        _da_project_publication.Fill(_ds_project_publication)
        ' Created before the row is added, so that Update finds the generated insert command; the
        ' builder works through the adapter it was given.
        _cmdBuilder = New SqlCommandBuilder(_da_project_publication)

        Dim _dr As DataRow = _ds_project_publication.Tables(0).NewRow
        _dr.BeginEdit()
        If Not project_publication_id = Guid.Empty Then
            _dr("project_publication_id") = project_publication_id
        End If
        ' An empty title is treated like an unset one, because VB's = compares Nothing and an
        ' empty string as equal.
        If Not title = Nothing Then
            _dr("title") = title
        End If
        If Not author = Nothing Then
            _dr("author") = author
        End If
        If Not page_number = Nothing Then
            _dr("page_number") = page_number
        End If
        If Not project_id = Guid.Empty Then
            _dr("project_id") = project_id
        End If
        If Not url = Nothing Then
            _dr("url") = url
        End If
        ' A Nullable without a value is skipped; one with a value has its Short stored.
        If Not publication_year Is Nothing Then
            _dr("publication_year") = publication_year
        End If
        If Not sort_order Is Nothing Then
            _dr("sort_order") = sort_order
        End If
        If Not shuffle Is Nothing Then
            _dr("shuffle") = shuffle
        End If
        If Not ol_client_id Is Nothing Then
            _dr("ol_client_id") = ol_client_id
        End If
        If Not flag_use Is Nothing Then
            _dr("flag_use") = flag_use
        End If
        If Not description = Nothing Then
            _dr("description") = description
        End If
        If Not create_date Is Nothing Then
            _dr("create_date") = create_date
        End If
        If Not modify_date Is Nothing Then
            _dr("modify_date") = modify_date
        End If
        If Not created_by_id = Guid.Empty Then
            _dr("created_by_id") = created_by_id
        End If
        If Not modified_by_id = Guid.Empty Then
            _dr("modified_by_id") = modified_by_id
        End If
        ' publication_name is copied last, but the order of these assignments does not matter,
        ' since all go into the same row before EndEdit.
        If Not publication_name = Nothing Then
            _dr("publication_name") = publication_name
        End If
        _dr.EndEdit()
        _ds_project_publication.Tables(0).Rows.Add(_dr)
        ' Adds the row as an INSERT. Database exceptions are not caught here, so a caller sees
        ' either True or an exception.
        _da_project_publication.Update(_ds_project_publication)

        Return True
    End Function
    Public Function Update_project_publication(ByVal p_id As Guid) As Boolean
        ' Loads the row whose id equals p_id, written in quotes as the hyphenated Guid text.
        _da_project_publication = New SqlDataAdapter("SELECT * FROM project_publication WHERE project_publication_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_publication = New DataSet
        _da_project_publication.Fill(_ds_project_publication)
        _cmdBuilder = New SqlCommandBuilder(_da_project_publication)

        ' The row is missing, so False is returned and nothing is sent.
        If _ds_project_publication.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim _dr As DataRow = _ds_project_publication.Tables(0).Rows(0)
        _dr.BeginEdit()
        ' If set and different from p_id, this changes the key of the row being updated.
        If Not project_publication_id = Guid.Empty Then
            _dr("project_publication_id") = project_publication_id
        End If
        ' The skip rules are the same as in insert, so only properties with values replace stored
        ' ones. For example, with just title and modify_date set on a new instance, the UPDATE
        ' keeps every other column as it was read.
        If Not title = Nothing Then
            _dr("title") = title
        End If
        If Not author = Nothing Then
            _dr("author") = author
        End If
        If Not page_number = Nothing Then
            _dr("page_number") = page_number
        End If
        If Not project_id = Guid.Empty Then
            _dr("project_id") = project_id
        End If
        If Not url = Nothing Then
            _dr("url") = url
        End If
        If Not publication_year Is Nothing Then
            _dr("publication_year") = publication_year
        End If
        If Not sort_order Is Nothing Then
            _dr("sort_order") = sort_order
        End If
        If Not shuffle Is Nothing Then
            _dr("shuffle") = shuffle
        End If
        If Not ol_client_id Is Nothing Then
            _dr("ol_client_id") = ol_client_id
        End If
        If Not flag_use Is Nothing Then
            _dr("flag_use") = flag_use
        End If
        If Not description = Nothing Then
            _dr("description") = description
        End If
        If Not create_date Is Nothing Then
            _dr("create_date") = create_date
        End If
        If Not modify_date Is Nothing Then
            _dr("modify_date") = modify_date
        End If
        If Not created_by_id = Guid.Empty Then
            _dr("created_by_id") = created_by_id
        End If
        If Not modified_by_id = Guid.Empty Then
            _dr("modified_by_id") = modified_by_id
        End If
        If Not publication_name = Nothing Then
            _dr("publication_name") = publication_name
        End If
        _dr.EndEdit()
        ' The generated UPDATE matches the row by the values Fill read, so if another write
        ' changed it meanwhile, DBConcurrencyException is thrown. The builder also needs key
        ' information from the table to generate it at all.
        _da_project_publication.Update(_ds_project_publication)

        Return True
    End Function
    Public Function Delete_project_publication(ByVal p_id As Guid) As Boolean
        ' Builds the DELETE directly and hands it to SQLNative, with p_id inserted as quoted Guid
        ' text.
        Dim _strSql As String = "DELETE FROM project_publication WHERE project_publication_id = '" & p_id.ToString & "';"
        Dim _f As New SQLNative
        ' Returns True for any non-zero ExecuteSql result.
        Return _f.ExecuteSql(_strSql, False) <> 0
    End Function

#End Region
End Class

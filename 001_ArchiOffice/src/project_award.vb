Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class project_award
#Region "Variable Declarations"
    
    ''' <summary>
    ''' A Guid cannot be Nothing, so Guid.Empty is the "not set" value for these fields; insert and
    ''' update skip any column whose Guid equals it.
    ''' </summary>
    Dim _project_award_id As Guid
    Dim _project_id As Guid
    Dim _description As String
    Dim _name As String
    ''' <summary>
    ''' Nullable shorts and dates count as unset only while they hold no value, so a set value of 0
    ''' is still written to its column.
    ''' </summary>
    Dim _award_year As Nullable(Of Short)
    Dim _sort_order As Nullable(Of Short)
    Dim _shuffle As Nullable(Of Short)
    Dim _ol_client_id As Nullable(Of Short)
    Dim _flag_use As Nullable(Of Short)
    Dim _award_image As String
    Dim _create_date As Nullable(Of DateTime)
    Dim _modify_date As Nullable(Of DateTime)
    Dim _create_by_id As Guid
    Dim _modified_by_id As Guid

    ''' <summary>
    ''' These are replaced on every insert or update call, and delete does not use them; they last
    ''' through a call so the builder stays bound to the adapter until Update runs.
    ''' </summary>
    Dim _ds_project_award As DataSet
    Dim _da_project_award As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Declarations"
    Public Property project_award_id() As Guid
        Get
            Return _project_award_id
        End Get
        Set(ByVal value As Guid)
            _project_award_id = value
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
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property award_year() As Nullable(Of Short)
        Get
            Return _award_year
        End Get
        Set(ByVal value As Nullable(Of Short))
            _award_year = value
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
    Public Property award_image() As String
        Get
            Return _award_image
        End Get
        Set(ByVal value As String)
            _award_image = value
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
    Public Property create_by_id() As Guid
        Get
            Return _create_by_id
        End Get
        Set(ByVal value As Guid)
            _create_by_id = value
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

    Public Function Insert_project_award() As Boolean
        ' The 1=2 condition returns no rows but still returns the column schema, so NewRow yields
        ' a row shaped like the table and the builder can derive an INSERT from this SELECT. If
        ' the session connection is closed, Fill and Update open and close it themselves.
        _da_project_award = New SqlDataAdapter("SELECT * FROM project_award WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_award = New DataSet
        _da_project_award.Fill(_ds_project_award)
        ' The builder must exist before Update is called; without it the adapter has no insert
        ' command and Update throws for the added row.
        _cmdBuilder = New SqlCommandBuilder(_da_project_award)

        Dim _dr As DataRow = _ds_project_award.Tables(0).NewRow
        _dr.BeginEdit()
        If Not project_award_id = Guid.Empty Then
            _dr("project_award_id") = project_award_id
        End If
        If Not project_id = Guid.Empty Then
            _dr("project_id") = project_id
        End If
        ' With = on strings, VB treats an empty string as equal to Nothing, so an empty
        ' description is not written. By contrast, name below uses Is Nothing, so an empty name is
        ' written.
        If Not description = Nothing Then
            _dr("description") = description
        End If
        If Not name Is Nothing Then
            _dr("name") = name
        End If
        ' Is Nothing on a Nullable is true when it has no value; a value such as 2015 is boxed as
        ' a Short into the column.
        If Not award_year Is Nothing Then
            _dr("award_year") = award_year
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
        If Not award_image Is Nothing Then
            _dr("award_image") = award_image
        End If
        If Not create_date Is Nothing Then
            _dr("create_date") = create_date
        End If
        If Not modify_date Is Nothing Then
            _dr("modify_date") = modify_date
        End If
        If Not create_by_id = Guid.Empty Then
            _dr("create_by_id") = create_by_id
        End If
        If Not modified_by_id = Guid.Empty Then
            _dr("modified_by_id") = modified_by_id
        End If
        _dr.EndEdit()
        _ds_project_award.Tables(0).Rows.Add(_dr)
        ' Update sends the one added row as an INSERT, and columns skipped above stay DBNull in
        ' it. Database errors propagate as exceptions, so True only means none was raised.
        _da_project_award.Update(_ds_project_award)

        Return True
    End Function
    Public Function Update_project_award(ByVal p_id As Guid) As Boolean
        ' Guid.ToString gives the 36-character hyphenated form, quoted here so SQL Server converts
        ' it to a uniqueidentifier for the comparison.
        _da_project_award = New SqlDataAdapter("SELECT * FROM project_award WHERE project_award_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_award = New DataSet
        _da_project_award.Fill(_ds_project_award)
        ' To generate an UPDATE, the builder needs key or unique column information from the
        ' selected table; otherwise Update throws when the edited row is sent.
        _cmdBuilder = New SqlCommandBuilder(_da_project_award)

        ' No row has this id, so nothing is written and False is returned.
        If _ds_project_award.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        ' Only the first returned row is edited.
        Dim _dr As DataRow = _ds_project_award.Tables(0).Rows(0)
        _dr.BeginEdit()
        ' A non-empty id property that differs from p_id changes the fetched row's key to that
        ' value; leave it empty to keep the key.
        If Not project_award_id = Guid.Empty Then
            _dr("project_award_id") = project_award_id
        End If
        ' The skip rules are the same as in insert, so update changes only columns whose
        ' properties are set. For example, a fresh instance with just name and sort_order set
        ' rewrites those two columns and leaves the rest as stored.
        If Not project_id = Guid.Empty Then
            _dr("project_id") = project_id
        End If
        If Not description = Nothing Then
            _dr("description") = description
        End If
        If Not name Is Nothing Then
            _dr("name") = name
        End If
        If Not award_year Is Nothing Then
            _dr("award_year") = award_year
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
        If Not award_image Is Nothing Then
            _dr("award_image") = award_image
        End If
        If Not create_date Is Nothing Then
            _dr("create_date") = create_date
        End If
        If Not modify_date Is Nothing Then
            _dr("modify_date") = modify_date
        End If
        If Not create_by_id = Guid.Empty Then
            _dr("create_by_id") = create_by_id
        End If
        If Not modified_by_id = Guid.Empty Then
            _dr("modified_by_id") = modified_by_id
        End If
        _dr.EndEdit()
        ' The UPDATE's WHERE clause uses the values Fill read, so if the row changed in between,
        ' Update throws DBConcurrencyException.
        _da_project_award.Update(_ds_project_award)

        Return True
    End Function
    Public Function Delete_project_award(ByVal p_id As Guid) As Boolean
        Dim _strSql As String = "DELETE FROM project_award WHERE project_award_id = '" & p_id.ToString & "';"
        Dim _f As New SQLNative
        ' True whenever ExecuteSql returns anything other than zero.
        Return _f.ExecuteSql(_strSql, False) <> 0
    End Function

#End Region
End Class

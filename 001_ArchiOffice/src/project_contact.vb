' Maps one row of the project_contact table onto properties and writes it back through ADO.NET,
' using the SqlConnection kept in the web session under cnGlobal. Callers set the properties they
' want stored, then call an insert or update method. Each of those loads a DataSet through a
' SqlDataAdapter, copies only the properties that hold a value into a DataRow, and lets a
' SqlCommandBuilder generate the write. Clearing the default flag for a project and the two
' deletes send a SQL string through helper routines instead. The adapter, DataSet and builder
' fields are rebuilt by every write, so no state carries between methods except the properties.
Imports System.Web

Public Class project_contact

#Region "Private Variables"

    ''' <summary>
    ''' Guid fields count as unset when equal to Guid.Empty, which is what Nothing converts to for a
    ''' Guid, and the write methods skip them in that case.
    ''' </summary>
    Private _project_contact_id As Guid
    ''' <summary>
    ''' Nullable Short fields are unset only while Nothing; a value of 0 is still written, so 0 and
    ''' unset are distinct here.
    ''' </summary>
    Private _is_active As Short?
    Private _contact_id As Guid
    Private _is_default As Short?
    ''' <summary>
    ''' String fields are skipped only when Nothing; an empty string is still written to the column.
    ''' </summary>
    Private _project_number As String
    Private _project_id As Guid
    Private _contact_role As String
    Private _sort_order As Short?
    Private _shuffle As Short?
    Private _ol_client_id As Short?
    Private _role_id As Guid
    Private _qblinkid As String

    ''' <summary>
    ''' Working objects for a single write: each insert or update replaces all three, and the
    ''' builder has to stay attached to the adapter until Update runs.
    ''' </summary>
    Private _ds_project_contact As DataSet
    Private _da_project_contact As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

#End Region


#Region "Public Properties"

    Public Property project_contact_id As Guid
        Get
            Return _project_contact_id
        End Get
        Set(ByVal value As Guid)
            _project_contact_id = value
        End Set
    End Property

    Public Property is_active As Short?
        Get
            Return _is_active
        End Get
        Set(ByVal value As Short?)
            _is_active = value
        End Set
    End Property

    Public Property contact_id As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal value As Guid)
            _contact_id = value
        End Set
    End Property

    Public Property is_default As Short?
        Get
            Return _is_default
        End Get
        Set(ByVal value As Short?)
            _is_default = value
        End Set
    End Property

    Public Property project_number As String
        Get
            Return _project_number
        End Get
        Set(ByVal value As String)
            _project_number = value
        End Set
    End Property

    Public Property project_id As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property

    Public Property contact_role As String
        Get
            Return _contact_role
        End Get
        Set(ByVal value As String)
            _contact_role = value
        End Set
    End Property

    Public Property sort_order As Short?
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Short?)
            _sort_order = value
        End Set
    End Property

    Public Property shuffle As Short?
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Short?)
            _shuffle = value
        End Set
    End Property

    Public Property ol_client_id As Short?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Short?)
            _ol_client_id = value
        End Set
    End Property

    Public Property role_id As Guid
        Get
            Return _role_id
        End Get
        Set(ByVal value As Guid)
            _role_id = value
        End Set
    End Property

    Public Property qblinkid As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Returns True when the new row was saved and False if any step threw, with the exception
    ''' itself discarded.
    ''' </summary>
    Public Function Insert_project_contact() As Boolean
        Try
            ' The WHERE 1=2 filter returns no rows but still yields the table's columns, so NewRow
            ' below gets the right schema and the builder can derive an INSERT from this SELECT.
            _da_project_contact = New SqlClient.SqlDataAdapter("SELECT * FROM project_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project_contact = New DataSet
            _da_project_contact.Fill(_ds_project_contact)
            ' Created after Fill and before Update; it hooks the adapter so Update can run without
            ' hand-written commands.
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_contact)

            Dim _dr_project_contact As DataRow = _ds_project_contact.Tables(0).NewRow
            _dr_project_contact.BeginEdit()

            ' Properties left unset are never assigned, so their columns stay null in the DataRow.
            ' For example, with only contact_id, project_id and is_active = 1 set, those three
            ' columns carry values and the rest are null.
            If project_contact_id <> Nothing Then _dr_project_contact("project_contact_id") = project_contact_id
            If is_active IsNot Nothing Then _dr_project_contact("is_active") = is_active
            If contact_id <> Nothing Then _dr_project_contact("contact_id") = contact_id
            If is_default IsNot Nothing Then _dr_project_contact("is_default") = is_default
            If project_number IsNot Nothing Then _dr_project_contact("project_number") = project_number
            If project_id <> Nothing Then _dr_project_contact("project_id") = project_id
            If contact_role IsNot Nothing Then _dr_project_contact("contact_role") = contact_role
            If sort_order IsNot Nothing Then _dr_project_contact("sort_order") = sort_order
            If shuffle IsNot Nothing Then _dr_project_contact("shuffle") = shuffle
            If ol_client_id IsNot Nothing Then _dr_project_contact("ol_client_id") = ol_client_id
            If role_id <> Nothing Then _dr_project_contact("role_id") = role_id
            If qblinkid IsNot Nothing Then _dr_project_contact("qblinkid") = qblinkid
            _dr_project_contact.EndEdit()

            ' The row has to be added to the table before Update, because Update writes only rows
            ' marked Added, Modified or Deleted.
            _ds_project_contact.Tables(0).Rows.Add(_dr_project_contact)
            _da_project_contact.Update(_ds_project_contact)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Loads the row whose project_contact_id equals p_id and overwrites the columns whose
    ''' properties are set, returning False when no row matches. There is no Try block here, so
    ''' database errors reach the caller instead of becoming False.
    ''' </summary>
    Public Function Update_project_contact(p_id As Guid) As Boolean

        ''-- Get Record...
        _da_project_contact = New SqlClient.SqlDataAdapter("SELECT * FROM project_contact WHERE project_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_contact = New DataSet
        _da_project_contact.Fill(_ds_project_contact)
        ' The builder derives its UPDATE statement from this SELECT, so it must exist before
        ' Update is called.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_contact)

        If Not _ds_project_contact.Tables(0).Rows.Count > 0 Then Return False
        Dim _dr_project_contact As DataRow = _ds_project_contact.Tables(0).Rows(0)
        _dr_project_contact.BeginEdit()

        ' Same skip rules as the insert, so unset properties keep the stored values instead of
        ' clearing them.
        If project_contact_id <> Nothing Then _dr_project_contact("project_contact_id") = project_contact_id
        If is_active IsNot Nothing Then _dr_project_contact("is_active") = is_active
        If contact_id <> Nothing Then _dr_project_contact("contact_id") = contact_id
        If is_default IsNot Nothing Then _dr_project_contact("is_default") = is_default
        If project_number IsNot Nothing Then _dr_project_contact("project_number") = project_number
        If project_id <> Nothing Then _dr_project_contact("project_id") = project_id
        If contact_role IsNot Nothing Then _dr_project_contact("contact_role") = contact_role
        If sort_order IsNot Nothing Then _dr_project_contact("sort_order") = sort_order
        If shuffle IsNot Nothing Then _dr_project_contact("shuffle") = shuffle
        If ol_client_id IsNot Nothing Then _dr_project_contact("ol_client_id") = ol_client_id
        If role_id <> Nothing Then _dr_project_contact("role_id") = role_id
        If qblinkid IsNot Nothing Then _dr_project_contact("qblinkid") = qblinkid

        _dr_project_contact.EndEdit()
        _da_project_contact.Update(_ds_project_contact)
        Return True
    End Function

    ''' <summary>
    ''' Finds the link by project_id and contact_id rather than by its own id. If several rows
    ''' match, only Rows(0) is changed, and errors propagate as in the other overload.
    ''' </summary>
    Public Function Update_project_contact(p_id As Guid, contactId As Guid) As Boolean

        ''-- Get Record...
        _da_project_contact = New SqlClient.SqlDataAdapter("SELECT * FROM project_contact WHERE project_id = '" & p_id.ToString & "' AND contact_id = '" & contactId.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_contact = New DataSet
        _da_project_contact.Fill(_ds_project_contact)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_contact)

        ' An empty result means no link exists for that pair, reported as False before any edit.
        If Not _ds_project_contact.Tables(0).Rows.Count > 0 Then Return False
        Dim _dr_project_contact As DataRow = _ds_project_contact.Tables(0).Rows(0)
        _dr_project_contact.BeginEdit()

        If project_contact_id <> Nothing Then _dr_project_contact("project_contact_id") = project_contact_id
        If is_active IsNot Nothing Then _dr_project_contact("is_active") = is_active
        If contact_id <> Nothing Then _dr_project_contact("contact_id") = contact_id
        If is_default IsNot Nothing Then _dr_project_contact("is_default") = is_default
        If project_number IsNot Nothing Then _dr_project_contact("project_number") = project_number
        If project_id <> Nothing Then _dr_project_contact("project_id") = project_id
        If contact_role IsNot Nothing Then _dr_project_contact("contact_role") = contact_role
        If sort_order IsNot Nothing Then _dr_project_contact("sort_order") = sort_order
        If shuffle IsNot Nothing Then _dr_project_contact("shuffle") = shuffle
        If ol_client_id IsNot Nothing Then _dr_project_contact("ol_client_id") = ol_client_id
        If role_id <> Nothing Then _dr_project_contact("role_id") = role_id
        If qblinkid IsNot Nothing Then _dr_project_contact("qblinkid") = qblinkid

        _dr_project_contact.EndEdit()
        _da_project_contact.Update(_ds_project_contact)
        Return True
    End Function

    ''' <summary>
    ''' Sets is_default to 0 on every contact row of the project. Returns True whenever
    ''' gf_ExecuteQuery does not throw, whatever number of rows it touched.
    ''' </summary>
    Public Function Unchecked_project_contact(p_id As Guid) As Boolean
        Try
            Dim strSQL As String = "UPDATE project_contact " & _
            "SET is_default= 0 " & _
            "WHERE project_id = '" & p_id.ToString & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes a single link by its own id and returns what SQLNative.ExecuteSql reports; there is
    ''' no Try here, unlike the insert.
    ''' </summary>
    Public Function Delete_project_contact(p_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM project_contact WHERE project_contact_id = '" & p_id.ToString & "';"
        Dim l_sqlNative As New SQLNative
        Return l_sqlNative.ExecuteSql(strSQL, False)
    End Function

    ''' <summary>
    ''' Removes every row pairing the given project and contact, so duplicates of that pair all go
    ''' at once.
    ''' </summary>
    Public Function Delete_project_contact(p_id As Guid, c_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM project_contact WHERE project_id = '" & p_id.ToString & "' AND contact_id = '" & c_id.ToString & "';"
        Dim l_sqlNative As New SQLNative
        Return l_sqlNative.ExecuteSql(strSQL, False)
    End Function

End Class

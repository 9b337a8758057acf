' Maps one row of the import_source table onto private fields and writes it back through ADO.NET.
' A caller creates the object, which starts with every field cleared, assigns the properties it
' wants stored, and then calls Insert_import_source or Update_import_source. Only fields that were
' assigned are copied into the DataRow, so other columns stay DBNull on insert or keep their
' stored values on update. Both methods use the SqlConnection held in the ASP.NET session under
' cnGlobal, so they need a current request with session state. Deletes go through SQLNative,
' either by row id or by template id.
Imports System.Web

Public Class import_source

    ''' <summary>
    ''' Adapter, DataSet and command builder are rebuilt by each Insert or Update call and are kept
    ''' only until the next call; the builder has to stay attached to the adapter until Update runs.
    ''' </summary>
    Dim _ds_import_source As DataSet
    Dim _da_import_source As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Dim _import_source_id As Guid
    Dim _field_name As String
    ''' <summary>
    ''' Nullable fields record whether a property was ever assigned. The Integer properties read and
    ''' write them, and any assignment, even 0, makes the field count as set.
    ''' </summary>
    Dim _sort_order As Nullable(Of Integer)
    Dim _ol_client_id As Nullable(Of Integer)
    Dim _import_type_id As Guid
    Dim _import_template_id As Guid
    Dim _import_destination_id As Guid
    Dim _shuffle As Nullable(Of Integer)

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property import_source_id() As Guid
        Get
            Return _import_source_id
        End Get
        Set(ByVal value As Guid)
            _import_source_id = value
        End Set
    End Property

    Public Property field_name() As String
        Get
            Return _field_name
        End Get
        Set(ByVal value As String)
            _field_name = value
        End Set
    End Property

    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property import_type_id() As Guid
        Get
            Return _import_type_id
        End Get
        Set(ByVal value As Guid)
            _import_type_id = value
        End Set
    End Property

    Public Property import_template_id() As Guid
        Get
            Return _import_template_id
        End Get
        Set(ByVal value As Guid)
            _import_template_id = value
        End Set
    End Property

    Public Property import_destination_id() As Guid
        Get
            Return _import_destination_id
        End Get
        Set(ByVal value As Guid)
            _import_destination_id = value
        End Set
    End Property

    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Integer)
            _shuffle = value
        End Set
    End Property

    ''' <summary>
    ''' String and Nullable fields become empty, and Guid fields take their default value, which the
    ''' Guid checks in Insert and Update treat as unset.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _import_source_id = Nothing
        _field_name = Nothing
        _sort_order = Nothing
        _ol_client_id = Nothing
        _import_type_id = Nothing
        _import_template_id = Nothing
        _import_destination_id = Nothing
        _shuffle = Nothing

    End Sub

    Public Function Insert_import_source() As Boolean

        ' WHERE 1=2 matches no row, so Fill loads only the column schema. That gives NewRow the
        ' table's columns and lets the command builder derive an INSERT from this SELECT.
        _da_import_source = New SqlClient.SqlDataAdapter("SELECT * FROM import_source WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_import_source = New DataSet
        _da_import_source.Fill(_ds_import_source)
        ' The builder registers itself with the adapter; without it the Update call below has no
        ' InsertCommand for the added row.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_import_source)

        Dim dataRowNew As DataRow = _ds_import_source.Tables(0).NewRow()
        dataRowNew.BeginEdit()

        ' Guid is a value type, so comparing with Nothing compares with its default value, and a
        ' Guid never assigned is left out of the row.
        If _import_source_id <> Nothing Then
            dataRowNew.Item("import_source_id") = _import_source_id
        End If

        If Not _field_name Is Nothing Then
            dataRowNew.Item("field_name") = _field_name
        End If

        ' Is Nothing on a Nullable tests HasValue. After sort_order = 0 the field has a value, so
        ' 0 is written rather than skipped.
        If Not _sort_order Is Nothing Then
            dataRowNew.Item("sort_order") = _sort_order
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowNew.Item("ol_client_id") = _ol_client_id
        End If

        If _import_type_id <> Nothing Then
            dataRowNew.Item("import_type_id") = _import_type_id
        End If

        If _import_template_id <> Nothing Then
            dataRowNew.Item("import_template_id") = _import_template_id
        End If

        If _import_destination_id <> Nothing Then
            dataRowNew.Item("import_destination_id") = _import_destination_id
        End If

        If Not _shuffle Is Nothing Then
            dataRowNew.Item("shuffle") = _shuffle
        End If

        dataRowNew.EndEdit()
        _ds_import_source.Tables(0).Rows.Add(dataRowNew)
        ' Update sends one INSERT for the single Added row. A database error surfaces as an
        ' exception, so the method returns True only after the insert went through.
        _da_import_source.Update(_ds_import_source)
        Return True
    End Function

    Public Function Update_import_source(ByVal p_id As Guid) As Boolean
        ' The builder needs the table's primary key among the selected columns to generate the
        ' UPDATE statement.
        _da_import_source = New SqlClient.SqlDataAdapter("SELECT * FROM import_source WHERE import_source_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_import_source = New DataSet
        _da_import_source.Fill(_ds_import_source)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_import_source)

        ' No row has that id: nothing is written and the caller gets False.
        If _ds_import_source.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dataRowEdit As DataRow = _ds_import_source.Tables(0).Rows(0)
        dataRowEdit.BeginEdit()

        ' A set id field is also written to the key column, so a value different from p_id gives
        ' the row a new key.
        If _import_source_id <> Nothing Then
            dataRowEdit.Item("import_source_id") = _import_source_id
        End If

        If Not _field_name Is Nothing Then
            dataRowEdit.Item("field_name") = _field_name
        End If

        If Not _sort_order Is Nothing Then
            dataRowEdit.Item("sort_order") = _sort_order
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowEdit.Item("ol_client_id") = _ol_client_id
        End If

        If _import_type_id <> Nothing Then
            dataRowEdit.Item("import_type_id") = _import_type_id
        End If

        If _import_template_id <> Nothing Then
            dataRowEdit.Item("import_template_id") = _import_template_id
        End If

        If _import_destination_id <> Nothing Then
            dataRowEdit.Item("import_destination_id") = _import_destination_id
        End If

        If Not _shuffle Is Nothing Then
            dataRowEdit.Item("shuffle") = _shuffle
        End If

        dataRowEdit.EndEdit()
        ' The row was filled from the database, so unassigned columns keep the values just read.
        ' Example: with only shuffle = 3 set, the row changes shuffle and keeps field_name and
        ' sort_order as stored.
        _da_import_source.Update(_ds_import_source)
        Return True
    End Function

    Public Function Delete_import_source(ByVal p_id As Guid) As Boolean
        Dim strSql As String = "DELETE FROM import_source WHERE import_source_id = '" & p_id.ToString & "';"
        Dim myNativeSql As New SQLNative
        ' Returns whatever SQLNative.ExecuteSql reports; this method adds no check of its own.
        Return myNativeSql.ExecuteSql(strSql, False)
    End Function

    Public Function Delete_import_source_by_import_template_id(ByVal p_id As Guid) As Boolean
        ' Removes every import_source row that refers to the given template, not a single row.
        Dim strSql As String = "DELETE FROM import_source WHERE import_template_id = '" & p_id.ToString & "';"
        Dim myNativeSql As New SQLNative
        Return myNativeSql.ExecuteSql(strSql, False)
    End Function


End Class

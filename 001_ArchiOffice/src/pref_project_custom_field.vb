' Maps one row of the pref_project_custom_field table to an object and writes it back through
' ADO.NET. Callers first set the properties they want stored, then call Insert, Update with a row
' id, or Delete with a row id. A nullable field with no value, or a Guid equal to Guid.Empty,
' means "not set": Insert and Update copy only the set fields into the row and leave the rest as
' the row already has them. Insert and Update go through the SqlConnection kept in the web session
' under "cnGlobal", while Delete goes through SQLNative.
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web


Public Class pref_project_custom_field

    ''' <summary>
    ''' Adapter, data set and command builder are replaced on every Insert or Update call, so they
    ''' only ever hold the state of the most recent call.
    ''' </summary>
    Private _ds_pref_project_custom_field As DataSet
    Private _da_pref_project_custom_field As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _pref_project_custom_field_id As Guid
    ''' <summary>
    ''' Nullable so that "never set" can be told apart from zero. Each getter reads .Value, so
    ''' reading a property that was never assigned throws InvalidOperationException.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _sort_order As Integer?
    Private _shuffle As Integer?
    Private _field_name As String
    Private _flag_use As Integer?
    
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    Public Property pref_project_custom_field_id() As Guid
        Get
            Return _pref_project_custom_field_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_custom_field_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.Value
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Public Property sort_order() As Integer
        Get
            Return _sort_order.Value
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property

    Public Property shuffle() As Integer
        Get
            Return _shuffle.Value
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property

    Public Property field_name() As String
        Get
            Return _field_name
        End Get
        Set(ByVal Value As String)
            _field_name = Value
        End Set
    End Property

    Public Property flag_use() As Integer
        Get
            Return _flag_use.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_use = Value
        End Set
    End Property

    ''' <summary>
    ''' Puts every field back to "not set" (Guid.Empty for the id, no value for the nullables,
    ''' Nothing for the string), so a new object writes nothing until properties are assigned.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_project_custom_field_id = Nothing
        _ol_client_id = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _field_name = Nothing
        _flag_use = Nothing
    End Sub

    Public Function Insert() As Boolean

        ' WHERE 1=2 matches no row, but Fill still builds an empty table with the real column
        ' schema, which NewRow and the command builder need. The connection is read from the
        ' session, so this only works while HttpContext.Current is a live request whose "cnGlobal"
        ' item is a SqlConnection.
        _da_pref_project_custom_field = New SqlDataAdapter("SELECT * FROM pref_project_custom_field WHERE 1=2;", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _ds_pref_project_custom_field = New DataSet
        _da_pref_project_custom_field.Fill(_ds_pref_project_custom_field)
        ' Building the command builder on the adapter lets it generate the INSERT/UPDATE commands
        ' from the selected schema; it has to exist before the adapter's Update call below.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_custom_field)

        Dim l_datarow As DataRow

        l_datarow = _ds_pref_project_custom_field.Tables(0).NewRow
        l_datarow.BeginEdit()
        ' Comparing a Guid with Nothing compares it with Guid.Empty, so an id left unset is not
        ' written to the row.
        If _pref_project_custom_field_id <> Nothing Then
            l_datarow.Item("pref_project_custom_field_id") = _pref_project_custom_field_id
        End If
        If _ol_client_id.HasValue Then
            l_datarow.Item("ol_client_id") = _ol_client_id
        End If
        If _sort_order.HasValue Then
            l_datarow.Item("sort_order") = _sort_order
        End If
        If _shuffle.HasValue Then
            l_datarow.Item("shuffle") = _shuffle
        End If
        If _field_name IsNot Nothing Then
            l_datarow.Item("field_name") = _field_name
        End If
        If _flag_use.HasValue Then
            l_datarow.Item("flag_use") = _flag_use
        End If

        l_datarow.EndEdit()
        _ds_pref_project_custom_field.Tables(0).Rows.Add(l_datarow)
        ' Sends the one added row as an INSERT. Database errors come out as exceptions, so the
        ' True returned below only means that no exception was raised.
        _da_pref_project_custom_field.Update(_ds_pref_project_custom_field)

        Return True
    End Function

    Public Function Update(ByVal p_id As Guid) As Boolean

        ' Loads only the row whose key equals p_id, as the string form of the Guid, so the command
        ' builder can base its UPDATE on it.
        _da_pref_project_custom_field = New SqlDataAdapter("SELECT * FROM pref_project_custom_field WHERE pref_project_custom_field_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _ds_pref_project_custom_field = New DataSet
        _da_pref_project_custom_field.Fill(_ds_pref_project_custom_field)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_custom_field)

        ' No row has that id: nothing is written and False tells the caller.
        If _ds_pref_project_custom_field.Tables(0).Rows.Count = 0 Then
            Return False
        Else

            Dim l_datarow As DataRow

            l_datarow = _ds_pref_project_custom_field.Tables(0).Rows(0)

            l_datarow.BeginEdit()
            ' Only set fields overwrite the loaded values. Example: with only sort_order set to 3,
            ' Update(id) changes sort_order to 3 and keeps every other column as stored. A
            ' non-empty id set here also overwrites the row's key column.
            If _pref_project_custom_field_id <> Nothing Then
                l_datarow.Item("pref_project_custom_field_id") = _pref_project_custom_field_id
            End If
            If _ol_client_id.HasValue Then
                l_datarow.Item("ol_client_id") = _ol_client_id
            End If
            If _sort_order.HasValue Then
                l_datarow.Item("sort_order") = _sort_order
            End If
            If _shuffle.HasValue Then
                l_datarow.Item("shuffle") = _shuffle
            End If
            If _field_name IsNot Nothing Then
                l_datarow.Item("field_name") = _field_name
            End If
            If _flag_use.HasValue Then
                l_datarow.Item("flag_use") = _flag_use
            End If

            l_datarow.EndEdit()
            ' Sends the edited row as an UPDATE through the commands generated by the builder.
            _da_pref_project_custom_field.Update(_ds_pref_project_custom_field)
            Return True

        End If

    End Function

    Public Function Delete(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        ls_sql = "DELETE FROM pref_project_custom_field WHERE pref_project_custom_field_id = '" & p_id.ToString & "';"

        Dim l_sqlnative As New SQLNative
        ' True when ExecuteSql returns a non-zero value, False when it returns zero.
        Return l_sqlnative.ExecuteSql(ls_sql, False) <> 0
    End Function

End Class

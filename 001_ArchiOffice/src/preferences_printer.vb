' Reads and writes one row of the preferences_printer table through a DataSet, a SqlDataAdapter
' and a SqlCommandBuilder on the session connection stored as cnGlobal. The caller assigns the
' properties it wants stored and then calls Insert or Update; only fields that were assigned reach
' the DataRow, since the constructor clears them all first. Delete runs a plain DELETE by id
' through SQLNative.
Imports System.Web

Public Class preferences_printer

    ''' <summary>
    ''' Rebuilt by each Insert or Update; the builder must stay attached to the adapter until Update
    ''' runs.
    ''' </summary>
    Dim _ds_preferences_printer As DataSet
    Dim _da_preferences_printer As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Dim _preferences_printer_id As Guid
    ''' <summary>
    ''' Nullable so an unassigned client id is skipped instead of being written as 0; the Integer
    ''' property sets a value with any assignment.
    ''' </summary>
    Dim _ol_client_id As Nullable(Of Integer)
    Dim _standard_label As String
    Dim _standard_paper As String
    Dim _standard_envelope As String

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property preferences_printer_id() As Guid
        Get
            Return _preferences_printer_id
        End Get
        Set(ByVal value As Guid)
            _preferences_printer_id = value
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

    Public Property standard_label() As String
        Get
            Return _standard_label
        End Get
        Set(ByVal value As String)
            _standard_label = value
        End Set
    End Property

    Public Property standard_paper() As String
        Get
            Return _standard_paper
        End Get
        Set(ByVal value As String)
            _standard_paper = value
        End Set
    End Property

    Public Property standard_envelope() As String
        Get
            Return _standard_envelope
        End Get
        Set(ByVal value As String)
            _standard_envelope = value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        _preferences_printer_id = Nothing
        _ol_client_id = Nothing
        _standard_label = Nothing
        _standard_paper = Nothing
        _standard_envelope = Nothing

    End Sub

    Public Function Insert_preferences_printer() As Boolean

        ' WHERE 1=2 returns no rows, so Fill loads only the schema, which NewRow and the command
        ' builder need.
        _da_preferences_printer = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_printer WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_preferences_printer = New DataSet
        _da_preferences_printer.Fill(_ds_preferences_printer)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_printer)

        Dim dataRowNew As DataRow = _ds_preferences_printer.Tables(0).NewRow()
        dataRowNew.BeginEdit()

        ' A Guid equal to Nothing is still at its default value, so an unassigned id is not
        ' copied.
        If _preferences_printer_id <> Nothing Then
            dataRowNew.Item("preferences_printer_id") = _preferences_printer_id
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowNew.Item("ol_client_id") = _ol_client_id
        End If

        ' A String set to an empty string is not Nothing and is written; only a String never
        ' assigned is skipped.
        If Not _standard_label Is Nothing Then
            dataRowNew.Item("standard_label") = _standard_label
        End If

        If Not _standard_paper Is Nothing Then
            dataRowNew.Item("standard_paper") = _standard_paper
        End If

        If Not _standard_envelope Is Nothing Then
            dataRowNew.Item("standard_envelope") = _standard_envelope
        End If

        dataRowNew.EndEdit()
        _ds_preferences_printer.Tables(0).Rows.Add(dataRowNew)
        ' Update sends an INSERT for the Added row; failures surface as exceptions, so reaching
        ' Return True means the row was written.
        _da_preferences_printer.Update(_ds_preferences_printer)
        Return True
    End Function

    Public Function Update_preferences_printer(ByVal p_id As Guid) As Boolean
        _da_preferences_printer = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_printer WHERE preferences_printer_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_printer = New DataSet
        _da_preferences_printer.Fill(_ds_preferences_printer)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_printer)

        ' No row with that id: False and nothing is written.
        If _ds_preferences_printer.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dataRowEdit As DataRow = _ds_preferences_printer.Tables(0).Rows(0)
        dataRowEdit.BeginEdit()

        ' A set id is written back to the key column, so a value other than p_id changes the row's
        ' key.
        If _preferences_printer_id <> Nothing Then
            dataRowEdit.Item("preferences_printer_id") = _preferences_printer_id
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowEdit.Item("ol_client_id") = _ol_client_id
        End If

        If Not _standard_label Is Nothing Then
            dataRowEdit.Item("standard_label") = _standard_label
        End If

        If Not _standard_paper Is Nothing Then
            dataRowEdit.Item("standard_paper") = _standard_paper
        End If

        If Not _standard_envelope Is Nothing Then
            dataRowEdit.Item("standard_envelope") = _standard_envelope
        End If

        dataRowEdit.EndEdit()
        ' Unassigned columns keep the values just read. Example: with only standard_paper set,
        ' standard_label and standard_envelope stay unchanged.
        _da_preferences_printer.Update(_ds_preferences_printer)
        Return True
    End Function

    Public Function Delete_preferences_printer(ByVal p_id As Guid) As Boolean
        Dim strSql As String = "DELETE FROM preferences_printer WHERE preferences_printer_id = '" & p_id.ToString & "';"
        Dim myNativeSql As New SQLNative
        ' The result comes straight from SQLNative.ExecuteSql.
        Return myNativeSql.ExecuteSql(strSql, False)
    End Function


End Class

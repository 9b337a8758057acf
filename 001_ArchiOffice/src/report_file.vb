' Maps one report_file row onto fields and saves it through a SqlDataAdapter on the session
' connection. Only fields that hold a value are copied into a DataRow, and SqlCommandBuilder then
' generates the INSERT or UPDATE. Deletes send SQL text through SQLNative, either for one row by
' report_file_id or for every row sharing a report_file_join_id.
Imports ArchiOffice.mdlData
Imports System
Imports System.Linq
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI



Public Class report_file
    Private _ds_report_file As DataSet
    Private _da_report_file As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _report_file_id As Guid
    Private _report_id As Guid
    Private _report_file As String
    Private _name As String
    Private _is_caller As System.Nullable(Of Integer)
    Private _report_file_join_id As Guid


    Public Property report_file_id() As Guid
        Get
            Return _report_file_id
        End Get
        Set(value As Guid)
            _report_file_id = value
        End Set
    End Property
    Public Property report_id() As Guid
        Get
            Return _report_id
        End Get
        Set(value As Guid)
            _report_id = value
        End Set
    End Property
    ''' <summary>
    ''' pv reads and writes _report_file, which Insert and Update store in the report_file column.
    ''' </summary>
    Public Property pv() As String
        Get
            Return _report_file
        End Get
        Set(value As String)
            _report_file = value
        End Set
    End Property
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    ''' <summary>
    ''' GetValueOrDefault makes the getter return 0 while no value is set. The setter always sets
    ''' one, so after any assignment Insert and Update write is_caller.
    ''' </summary>
    Public Property is_caller() As Integer
        Get
            Return _is_caller.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _is_caller = value
        End Set
    End Property
    Public Property report_file_join_id() As Guid
        Get
            Return _report_file_join_id
        End Get
        Set(value As Guid)
            _report_file_join_id = value
        End Set
    End Property

    Sub New()
        fpSetVariableToNothing()
    End Sub
    Private Sub fpSetVariableToNothing()
        _report_file_id = Nothing
        _report_id = Nothing
        _report_file = Nothing
        _name = Nothing
        _is_caller = Nothing
        _report_file_join_id = Nothing

    End Sub

    Public Function Insert_report_file() As Boolean
        ' The empty result carries the table's columns without rows, giving NewRow the schema and
        ' the builder what it needs for an INSERT.
        _da_report_file = New SqlDataAdapter("SELECT * FROM report_file WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file = New DataSet() : _da_report_file.Fill(_ds_report_file)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file)

        Dim dataRow1 As DataRow = _ds_report_file.Tables(0).NewRow()
        dataRow1.BeginEdit()
        ' Guid fields still at Guid.Empty, the reset value, are skipped, so those columns keep the
        ' DataRow default instead of a zero Guid.
        If (_report_file_id <> Nothing) Then dataRow1("report_file_id") = _report_file_id
        If (_report_id <> Nothing) Then dataRow1("report_id") = _report_id
        If Not _report_file Is Nothing Then dataRow1("report_file") = _report_file
        If Not _name Is Nothing Then dataRow1("name") = _name
        If _is_caller.HasValue Then dataRow1("is_caller") = _is_caller
        If (_report_file_join_id <> Nothing) Then dataRow1("report_file_join_id") = _report_file_join_id

        dataRow1.EndEdit()
        _ds_report_file.Tables(0).Rows.Add(dataRow1)
        _da_report_file.Update(_ds_report_file)

        ' Always True here; a failing Fill or Update raises an exception rather than returning
        ' False.
        Return True
    End Function
    Public Function Update_report_file(ByVal p_id As Guid) As Boolean
        _da_report_file = New SqlDataAdapter("SELECT * FROM report_file WHERE report_file_id = '" + p_id.ToString() + "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file = New DataSet() : _da_report_file.Fill(_ds_report_file)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file)
        ' When no row matches p_id, the method returns False and writes nothing.
        If _ds_report_file.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim dataRow1 As DataRow = _ds_report_file.Tables(0).Rows(0)
            dataRow1.BeginEdit()
            ' Unset fields leave stored columns untouched, so no column can be cleared this way. A
            ' non-empty report_file_id that differs from p_id rewrites the key.
            If _report_file_id <> Nothing Then dataRow1("report_file_id") = _report_file_id
            If _report_id <> Nothing Then dataRow1("report_id") = _report_id
            If Not _report_file Is Nothing Then dataRow1("report_file") = _report_file
            If Not _name Is Nothing Then dataRow1("name") = _name
            If _is_caller.HasValue Then dataRow1("is_caller") = _is_caller
            If _report_file_join_id <> Nothing Then dataRow1("report_file_join_id") = _report_file_join_id

            dataRow1.EndEdit()
            _da_report_file.Update(_ds_report_file)
            Return True
        End If
    End Function
    Public Function Delete_report_file(ByVal p_id As Guid) As Boolean
        Dim sql_text As String
        sql_text = "DELETE FROM report_file WHERE report_file_id = '" + p_id.ToString() + "';"
        Dim sqlN As New SQLNative
        Return sqlN.ExecuteSql(sql_text, False)
    End Function

    ''' <summary>
    ''' Removes every report_file row whose report_file_join_id equals p_id, which may be none or
    ''' many.
    ''' </summary>
    Public Function Delete_report_file_by_report_file_join_id(ByVal p_id As Guid) As Boolean
        Dim sql_text As String
        sql_text = "DELETE FROM report_file WHERE report_file_join_id = '" + p_id.ToString() + "';"
        Dim sqlN As New SQLNative
        Return sqlN.ExecuteSql(sql_text, False)
    End Function
End Class

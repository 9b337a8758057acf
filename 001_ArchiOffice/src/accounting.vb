' Reads and writes one row of the accounting table; only fields that have been given a value are
' written. A caller sets properties and then calls Insert_accounting to add a row, or
' Update_accounting with a key to change an existing row. Both open a SqlDataAdapter on the
' SqlConnection held in the session under "cnGlobal", let a SqlCommandBuilder generate the write
' command, and push the row back. Delete_accounting instead sends a DELETE statement through
' SQLNative.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Web

Public Class accounting

#Region " Class Member Declarations "
	''' <summary>
	''' Each Insert or Update call recreates the adapter, data set and builder, so they only ever
	''' hold the latest call's table.
	''' </summary>
	Private _ds_accounting As DataSet
	Private _da_accounting As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' Guid.Empty marks this key as unset. Insert and Update skip the column while it equals
    ''' Nothing, which for a Guid is Guid.Empty.
    ''' </summary>
    Private _accounting_id As Guid
    ''' <summary>
    ''' The Integer properties set these nullable fields, so the setter always gives them a value.
    ''' Assigning 0 counts as set and writes 0; a field never assigned is skipped.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    Private _account_memo_format As String
    Private _account_name_format As String
    Private _account_name_format_sample As String
    ' the default for unlock_accounting_process is 0, on only thru-June 30, 2015.
    ' The default is changed to 1 on July 2015.
    ' If the default value is 0, then before an accounting process is started, a time lock
    ' must be opened.
    ' If the default value is 1, then no time lock is needed.
    ' The purpose of unlock_accounting_process is to eliminate corrections when closing the books.
    Private _unlock_accounting_process As Nullable(Of Integer)
    Private _use_qbooks_sync As Nullable(Of Integer)
    Private _export_type As String
    Private _qblinkid As String
#End Region

#Region " Class Properties "
    Public Property accounting_id() As Guid
        Set(ByVal Value As Guid)
            _accounting_id = Value
        End Set
        Get
            Return _accounting_id
        End Get
	End Property
    Public Property ol_client_id() As Integer
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
        Get
            Return _ol_client_id
        End Get
    End Property
    Public Property account_memo_format() As String
        Set(ByVal Value As String)
            _account_memo_format = Value
        End Set
        Get
            Return _account_memo_format
        End Get
	End Property
	Public Property account_name_format() As string
		Set(ByVal Value As String)
			_account_name_format = Value
		End Set
		Get
			Return _account_name_format
		End Get
    End Property
    Public Property account_name_format_sample() As String
        Set(ByVal Value As String)
            _account_name_format_sample = Value
        End Set
        Get
            Return _account_name_format_sample
        End Get
    End Property
    Public Property unlock_accounting_process() As Integer
        Set(ByVal Value As Integer)
            _unlock_accounting_process = Value
        End Set
        Get
            Return _unlock_accounting_process
        End Get
    End Property
    Public Property use_qbooks_sync() As Integer
        Set(ByVal Value As Integer)
            _use_qbooks_sync = Value
        End Set
        Get
            Return _use_qbooks_sync
        End Get
    End Property
    Public Property export_type() As String
        Set(ByVal Value As String)
            _export_type = Value
        End Set
        Get
            Return _export_type
        End Get
    End Property
    Public Property qblinkid() As String
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
        Get
            Return _qblinkid
        End Get
    End Property

#End Region

#Region " Class Methods "
    ' Constructor
	Public Sub New()
		' Puts every field into the unset state that the Insert and Update guards test: empty
		' Guid, no value, or Nothing string.
		fpSetVariableToNothing()
	End Sub
	' Method to set all class level member variables to nothing
	Private Sub fpSetVariableToNothing()
		_accounting_id = Nothing
        _ol_client_id = Nothing
        _account_memo_format = Nothing
        _account_name_format = Nothing
        _account_name_format_sample = Nothing
        _unlock_accounting_process = Nothing
        _use_qbooks_sync = Nothing
        _export_type = Nothing
        _qblinkid = Nothing
    End Sub
    ' Public method to insert clAccounting.
    Public Function Insert_accounting() As Boolean
        ' WHERE 1=2 matches no row, so Fill loads only the column schema into Tables(0). The empty
        ' table supplies NewRow with the right columns and gives the builder a SELECT from which
        ' to derive the INSERT.
        _da_accounting = New SqlDataAdapter("SELECT * FROM accounting WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_accounting = New DataSet
        _da_accounting.Fill(_ds_accounting)
        ' The builder attaches to the adapter and supplies the INSERT that Update uses below, so
        ' it must be created before that call.
        _cmdBuilder = New SqlCommandBuilder(_da_accounting)
        Dim row As DataRow = _ds_accounting.Tables(0).NewRow()

        row.BeginEdit()
        ' Columns whose field is unset keep the DataTable column default, so the database's
        ' nullability decides whether the INSERT succeeds.
        If Not _accounting_id = Nothing Then row("accounting_id") = _accounting_id
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        If _account_memo_format IsNot Nothing Then row("account_memo_format") = _account_memo_format
        If _account_name_format IsNot Nothing Then row("account_name_format") = _account_name_format
        If _account_name_format_sample IsNot Nothing Then row("account_name_format_sample") = _account_name_format_sample
        If _unlock_accounting_process.HasValue Then row("unlock_accounting_process") = _unlock_accounting_process
        If _use_qbooks_sync.HasValue Then row("use_qbooks_sync") = _use_qbooks_sync
        If _export_type IsNot Nothing Then row("export_type") = _export_type
        If _qblinkid IsNot Nothing Then row("qblinkid") = _qblinkid
        row.EndEdit()

        _ds_accounting.Tables(0).Rows.Add(row)
        ' Adding the row marks it Added, so Update issues one INSERT. A database error is thrown
        ' from here, and True is only reached when the write succeeds.
        _da_accounting.Update(_ds_accounting)

        Return True
    End Function
    ' Public method to update an record in clAccounting.
    Public Function Update_accounting(ByVal p_id As Guid) As Boolean
        ' The key goes into the SQL text as the Guid's standard hyphenated string. Fill then loads
        ' the matching row, if one exists.
        _da_accounting = New SqlDataAdapter("SELECT * FROM accounting WHERE accounting_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_accounting = New DataSet
        _da_accounting.Fill(_ds_accounting)

        ' The builder can derive an UPDATE from this SELECT only when the table's primary key is
        ' among the selected columns.
        _cmdBuilder = New SqlCommandBuilder(_da_accounting)

        ' If no row has p_id, nothing is written and the caller gets False.
        If _ds_accounting.Tables(0).Rows.Count = 0 Then Return False

        Dim row As DataRow = _ds_accounting.Tables(0).Rows(0)
        row.BeginEdit()
        ' These are the same set-only guards as in Insert, so unset fields keep the values Fill
        ' read. For example, with only use_qbooks_sync set to 1, only that column changes. Setting
        ' accounting_id to a value other than p_id rewrites the stored key.
        If Not _accounting_id = Nothing Then row("accounting_id") = _accounting_id
        If _ol_client_id.HasValue Then row("ol_client_id") = _ol_client_id
        If _account_memo_format IsNot Nothing Then row("account_memo_format") = _account_memo_format
        If _account_name_format IsNot Nothing Then row("account_name_format") = _account_name_format
        If _account_name_format_sample IsNot Nothing Then row("account_name_format_sample") = _account_name_format_sample
        If _unlock_accounting_process.HasValue Then row("unlock_accounting_process") = _unlock_accounting_process
        If _use_qbooks_sync.HasValue Then row("use_qbooks_sync") = _use_qbooks_sync
        If _export_type IsNot Nothing Then row("export_type") = _export_type
        If _qblinkid IsNot Nothing Then row("qblinkid") = _qblinkid
        row.EndEdit()
        _da_accounting.Update(_ds_accounting)

        Return True
	End Function
	' Public method to delete an record in clAccounting.
	Public Function Delete_accounting(ByVal p_id As Guid) As Boolean
		' A nonzero result from ExecuteSql becomes True, and zero becomes False.
		Dim strSQL As String
		strSQL = "DELETE FROM accounting WHERE accounting_id = '" & p_id.ToString & "';"
		Dim SqlN As New SQLNative()
		Return (SqlN.ExecuteSql(strSQL, False) <> 0)
    End Function
#End Region

End Class

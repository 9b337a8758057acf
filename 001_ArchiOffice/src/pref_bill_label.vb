' Maps one row of the pref_bill_label table onto typed fields and writes it back through ADO.NET.
' Callers set the properties they want stored, then call Insert_pref_bill_label or
' Update_pref_bill_label. Both build a SqlDataAdapter over the SqlConnection kept in the web
' session under "cnGlobal", let a SqlCommandBuilder derive the write command from the SELECT, and
' copy into a DataRow only the fields that were set. Delete_pref_bill_label skips the adapter and
' hands a DELETE statement to SQLNative. Field values stay on the instance after each call, so a
' reused object carries earlier assignments into the next write.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class pref_bill_label
    ''' <summary>
    ''' These three are recreated by every Insert or Update call, so nothing loaded by one call is
    ''' reused by the next.
    ''' </summary>
    Private _ds_pref_bill_label As DataSet
    Private _da_pref_bill_label As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _paramname As String
    Private _paramvalue As String
    ''' <summary>
    ''' Nullable and Guid fields double as "was it set" markers: no value, or Guid.Empty for a Guid,
    ''' means the column is left out of the write.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    Private _description As String
    Private _display_label As String
    Private _pref_bill_label_id As Guid
    Private _rep_section As String
    Private _sort_order As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)

    Public Sub New()
        ' Class constructor, call our "fpSetVariableToNothing" subroutine
        ' to set all of our private class variables to nothing
        fpSetVariableToNothing()
    End Sub

    Public Property paramname() As String
        Get
            Return _paramname
        End Get
        Set(ByVal Value As String)
            _paramname = Value
        End Set
    End Property

    Public Property paramvalue() As String
        Get
            Return _paramvalue
        End Get
        Set(ByVal Value As String)
            _paramvalue = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading this before it has been assigned throws InvalidOperationException, because the
    ''' getter takes .Value of an empty Nullable; sort_order and shuffle behave the same way.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.Value
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property display_label() As String
        Get
            Return _display_label
        End Get
        Set(ByVal Value As String)
            _display_label = Value
        End Set
    End Property

    Public Property pref_bill_label_id() As Guid
        Get
            Return _pref_bill_label_id
        End Get
        Set(ByVal Value As Guid)
            _pref_bill_label_id = Value
        End Set
    End Property

    Public Property rep_section() As String
        Get
            Return _rep_section
        End Get
        Set(ByVal Value As String)
            _rep_section = Value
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

    Private Sub fpSetVariableToNothing()
        ' Simply set each of our class level
        ' variables to "nothing" or in other words, clear their current 
        ' values so that we will then be ready to use the object to
        ' obtain information from the database, to add a new record in the
        ' database or update an existing record in the database.

        _paramname = Nothing
        _paramvalue = Nothing
        ' Nothing leaves a Nullable(Of Integer) without a value and turns a Guid into Guid.Empty,
        ' which are exactly the states the write methods test for.
        _ol_client_id = Nothing
        _description = Nothing
        _display_label = Nothing
        _pref_bill_label_id = Nothing
        _rep_section = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
    End Sub

    ''' <summary>
    ''' Insert_pref_bill_label inserts the information currently
    ''' set in this class object into the pref_bill_label table in
    ''' the database
    ''' </summary>
    ''' <returns>Returns true upon successful insert</returns>
    Public Function Insert_pref_bill_label() As Boolean
        ' WHERE 1=2 matches no row, so Fill returns an empty table that still carries the column
        ' schema NewRow needs, and the command builder can derive an INSERT from this SELECT.
        _da_pref_bill_label = New SqlDataAdapter("SELECT * FROM pref_bill_label WHERE 1=2;",
                                          CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_bill_label = New DataSet
        _da_pref_bill_label.Fill(_ds_pref_bill_label)
        ' The builder must exist before Update runs, because it supplies the INSERT the adapter
        ' executes for rows in the Added state.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_bill_label)
        Dim drNewRow As DataRow = _ds_pref_bill_label.Tables(0).NewRow
        drNewRow.BeginEdit()
        If _paramname IsNot Nothing Then drNewRow("paramname") = _paramname
        If _paramvalue IsNot Nothing Then drNewRow("paramvalue") = _paramvalue
        If _ol_client_id.HasValue Then drNewRow("ol_client_id") = _ol_client_id
        If _description IsNot Nothing Then drNewRow("description") = _description
        If _display_label IsNot Nothing Then drNewRow("display_label") = _display_label
        ' Guid.Empty counts as unset, so that id is never written here, and the column keeps
        ' whatever value the new row starts with.
        If _pref_bill_label_id <> Nothing Then drNewRow("pref_bill_label_id") = _pref_bill_label_id
        If _rep_section IsNot Nothing Then drNewRow("rep_section") = _rep_section
        If _sort_order.HasValue Then drNewRow("sort_order") = _sort_order
        If _shuffle.HasValue Then drNewRow("shuffle") = _shuffle
        drNewRow.EndEdit()
        _ds_pref_bill_label.Tables(0).Rows.Add(drNewRow)
        ' Database errors surface as exceptions from this call, so the True below only means that
        ' no exception was raised.
        _da_pref_bill_label.Update(_ds_pref_bill_label)

        Return True
    End Function

    Public Function Update_pref_bill_label(ByVal p_id As Guid) As Boolean
        _da_pref_bill_label = New SqlDataAdapter("SELECT * FROM pref_bill_label WHERE pref_bill_label_id = '" & p_id.ToString() & "';",
                                      CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_bill_label = New DataSet
        _da_pref_bill_label.Fill(_ds_pref_bill_label)
        ' SqlCommandBuilder can only produce the UPDATE if this SELECT returns a primary key or
        ' unique column.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_bill_label)
        ' When no row has this id, nothing is written, and False tells the caller the id was not
        ' found.
        If _ds_pref_bill_label.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim drEditRow As DataRow = _ds_pref_bill_label.Tables(0).Rows(0)
            drEditRow.BeginEdit()
            ' Unset fields keep the values just loaded, so only assigned columns change; for
            ' example, setting only display_label rewrites that one column.
            If _paramname IsNot Nothing Then drEditRow("paramname") = _paramname
            If _paramvalue IsNot Nothing Then drEditRow("paramvalue") = _paramvalue
            If _ol_client_id.HasValue Then drEditRow("ol_client_id") = _ol_client_id
            If _description IsNot Nothing Then drEditRow("description") = _description
            If _display_label IsNot Nothing Then drEditRow("display_label") = _display_label
            ' If pref_bill_label_id is assigned a value different from p_id, the loaded row's own
            ' key is rewritten to that value.
            If _pref_bill_label_id <> Nothing Then drEditRow("pref_bill_label_id") = _pref_bill_label_id
            If _rep_section IsNot Nothing Then drEditRow("rep_section") = _rep_section
            If _sort_order.HasValue Then drEditRow("sort_order") = _sort_order
            If _shuffle.HasValue Then drEditRow("shuffle") = _shuffle
            drEditRow.EndEdit()
            _da_pref_bill_label.Update(_ds_pref_bill_label)
            Return True
        End If

    End Function

    Public Function Delete_pref_bill_label(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM pref_bill_label WHERE pref_bill_label_id = '" & p_id.ToString() & "';"


        Dim x As New SQLNative
        ' Returns True for any nonzero ExecuteSql result and False for zero.
        Return x.ExecuteSql(strSql, False) <> 0
    End Function
End Class

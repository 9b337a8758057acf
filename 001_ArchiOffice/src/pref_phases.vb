' Holds one pref_phases row as typed fields and persists it. Insert_pref_phases adds a row,
' Update_pref_phases rewrites the row found by pref_phase_id, and Delete_pref_phases removes one
' by the same key. Inserts and updates both load the table shape through a SqlDataAdapter on the
' session connection stored under "cnGlobal", let SqlCommandBuilder produce the write command, and
' copy across only the fields that were assigned. Deletes go straight to SQLNative as a text
' statement. The constructor clears every field first, so a fresh object contributes no column
' values until its properties are set.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class pref_phases
    Private _ds_pref_phases As DataSet
    Private _da_pref_phases As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _pref_phase_id As Guid
    ''' <summary>
    ''' The flags are Integers held as Nullable so that "never assigned" can be told apart from 0; a
    ''' flag explicitly set to 0 is still written.
    ''' </summary>
    Private _hourly_flag As Nullable(Of Integer)
    Private _active_flag As Nullable(Of Integer)
    Private _add_flag As Nullable(Of Integer)
    Private _description As String
    ''' <summary>
    ''' For pref_project_types_id and parent_id, Guid.Empty rather than a missing value marks the
    ''' field as unset.
    ''' </summary>
    Private _pref_project_types_id As Guid
    Private _ol_client_id As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)
    Private _allocated As Nullable(Of Integer)
    Private _parent_id As Guid

    Public Sub New()
        ' Class constructor, call our "fpSetVariableToNothing" subroutine
        ' to set all of our private class variables to nothing
        fpSetVariableToNothing()
    End Sub

    Public Property pref_phase_id() As Guid
        Get
            Return _pref_phase_id
        End Get
        Set(ByVal Value As Guid)
            _pref_phase_id = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads .Value directly, so it throws InvalidOperationException unless hourly_flag
    ''' was assigned first; every Nullable-backed property in this class has the same precondition.
    ''' </summary>
    Public Property hourly_flag() As Integer
        Get
            Return _hourly_flag.Value
        End Get
        Set(ByVal Value As Integer)
            _hourly_flag = Value
        End Set
    End Property

    Public Property active_flag() As Integer
        Get
            Return _active_flag.Value
        End Get
        Set(ByVal Value As Integer)
            _active_flag = Value
        End Set
    End Property

    Public Property add_flag() As Integer
        Get
            Return _add_flag.Value
        End Get
        Set(ByVal Value As Integer)
            _add_flag = Value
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

    Public Property pref_project_types_id() As Guid
        Get
            Return _pref_project_types_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_types_id = Value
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

    Public Property shuffle() As Integer
        Get
            Return _shuffle.Value
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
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

    Public Property allocated() As Integer
        Get
            Return _allocated.Value
        End Get
        Set(ByVal Value As Integer)
            _allocated = Value
        End Set
    End Property

    Public Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal Value As Guid)
            _parent_id = Value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        ' Simply set each of our class level
        ' variables to "nothing" or in other words, clear their current 
        ' values so that we will then be ready to use the object to
        ' obtain information from the database, to add a new record in the
        ' database or update an existing record in the database.

        _pref_phase_id = Nothing
        _hourly_flag = Nothing
        _active_flag = Nothing
        _add_flag = Nothing
        _description = Nothing
        _pref_project_types_id = Nothing
        _ol_client_id = Nothing
        _shuffle = Nothing
        _sort_order = Nothing
        _allocated = Nothing
        _parent_id = Nothing
    End Sub

    ''' <summary>
    ''' Insert_pref_phases inserts the information currently
    ''' set in this class object into the pref_phases table in
    ''' the database
    ''' </summary>
    ''' <returns>Returns true upon successful insert</returns>
    Public Function Insert_pref_phases() As Boolean
        ' The zero-row query leaves the table empty but typed, which gives NewRow the full column
        ' list.
        _da_pref_phases = New SqlDataAdapter("SELECT * FROM pref_phases WHERE 1=2;",
                                          CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases = New DataSet
        _da_pref_phases.Fill(_ds_pref_phases)
        ' This is created after Fill and before Update, so the adapter has an INSERT to run for
        ' the added row.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases)
        Dim drNewRow As DataRow = _ds_pref_phases.Tables(0).NewRow
        drNewRow.BeginEdit()
        If _pref_phase_id <> Nothing Then drNewRow("pref_phase_id") = _pref_phase_id
        If _hourly_flag.HasValue Then drNewRow("hourly_flag") = _hourly_flag
        If _active_flag.HasValue Then drNewRow("active_flag") = _active_flag
        If _add_flag.HasValue Then drNewRow("add_flag") = _add_flag
        If _description IsNot Nothing Then drNewRow("description") = _description
        If _pref_project_types_id <> Nothing Then drNewRow("pref_project_types_id") = _pref_project_types_id
        If _ol_client_id.HasValue Then drNewRow("ol_client_id") = _ol_client_id
        If _shuffle.HasValue Then drNewRow("shuffle") = _shuffle
        If _sort_order.HasValue Then drNewRow("sort_order") = _sort_order
        If _allocated.HasValue Then drNewRow("allocated") = _allocated
        ' parent_id is copied only when it is not Guid.Empty; if it is left unset, the new row
        ' gets no parent value from this object.
        If _parent_id <> Nothing Then drNewRow("parent_id") = _parent_id
        drNewRow.EndEdit()
        _ds_pref_phases.Tables(0).Rows.Add(drNewRow)
        ' The row is inserted in one round trip; a constraint or type error from the server is
        ' thrown here rather than turned into a False result.
        _da_pref_phases.Update(_ds_pref_phases)

        Return True
    End Function

    Public Function Update_pref_phases(ByVal p_id As Guid) As Boolean
        ' Every row with this pref_phase_id is loaded, but only Rows(0) is edited below, so if
        ' several rows shared the id only the first would change.
        _da_pref_phases = New SqlDataAdapter("SELECT * FROM pref_phases WHERE pref_phase_id = '" & p_id.ToString() & "';",
                                      CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases = New DataSet
        _da_pref_phases.Fill(_ds_pref_phases)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases)
        ' An unknown id returns False before anything is sent to the database.
        If _ds_pref_phases.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim drEditRow As DataRow = _ds_pref_phases.Tables(0).Rows(0)
            drEditRow.BeginEdit()
            ' pref_phase_id is itself copied when set, so an object whose pref_phase_id differs
            ' from p_id moves the loaded row to that new key.
            If _pref_phase_id <> Nothing Then drEditRow("pref_phase_id") = _pref_phase_id
            If _hourly_flag.HasValue Then drEditRow("hourly_flag") = _hourly_flag
            If _active_flag.HasValue Then drEditRow("active_flag") = _active_flag
            If _add_flag.HasValue Then drEditRow("add_flag") = _add_flag
            If _description IsNot Nothing Then drEditRow("description") = _description
            If _pref_project_types_id <> Nothing Then drEditRow("pref_project_types_id") = _pref_project_types_id
            If _ol_client_id.HasValue Then drEditRow("ol_client_id") = _ol_client_id
            If _shuffle.HasValue Then drEditRow("shuffle") = _shuffle
            If _sort_order.HasValue Then drEditRow("sort_order") = _sort_order
            If _allocated.HasValue Then drEditRow("allocated") = _allocated
            If _parent_id <> Nothing Then drEditRow("parent_id") = _parent_id
            drEditRow.EndEdit()
            ' The generated UPDATE matches the row on the values read by Fill, so if the row is
            ' changed elsewhere in between, Update throws DBConcurrencyException.
            _da_pref_phases.Update(_ds_pref_phases)
            Return True
        End If

    End Function

    Public Function Delete_pref_phases(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM pref_phases WHERE pref_phase_id = '" & p_id.ToString() & "';"


        Dim x As New SQLNative
        ' Returns True for any nonzero ExecuteSql result and False for zero, as in the other
        ' delete methods of these classes.
        Return x.ExecuteSql(strSql, False) <> 0
    End Function
End Class

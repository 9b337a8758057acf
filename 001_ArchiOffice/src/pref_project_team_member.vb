' Maps one pref_project_team_member row onto fields: four Guid ids, a Double rate and several
' Integer flags and orderings. It writes the row through ADO.NET on the SqlConnection stored in
' the session under "cnGlobal". Insert and update copy only the fields that were assigned,
' detected by HasValue or by comparison with Guid.Empty, and let SqlCommandBuilder generate the
' SQL. Delete_pref_project_team_member sends text SQL to SQLNative and, depending on
' pEmployeeType, removes either one row by its id or a set of a team's rows selected through
' user_table status.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class pref_project_team_member
    Private _ds_pref_project_team_member As DataSet
    Private _da_pref_project_team_member As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _pref_project_team_member_id As Guid
    Private _pref_project_team_id As Guid
    Private _user_id As Guid
    Private _role_id As Guid
    ''' <summary>
    ''' billing_rate is the only Double here; an assigned rate of 0.0 is still written, while an
    ''' unassigned one is skipped.
    ''' </summary>
    Private _billing_rate As Nullable(Of Double)
    Private _flag_active As Nullable(Of Integer)
    Private _flag_approve_slips As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)

    Public Sub New()
        ' Class constructor, call our "fpSetVariableToNothing" subroutine
        ' to set all of our private class variables to nothing
        fpSetVariableToNothing()
    End Sub

    Public Property pref_project_team_member_id() As Guid
        Get
            Return _pref_project_team_member_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_team_member_id = Value
        End Set
    End Property

    Public Property pref_project_team_id() As Guid
        Get
            Return _pref_project_team_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_team_id = Value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal Value As Guid)
            _user_id = Value
        End Set
    End Property

    Public Property role_id() As Guid
        Get
            Return _role_id
        End Get
        Set(ByVal Value As Guid)
            _role_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Throws InvalidOperationException when read before assignment, like every Nullable-backed
    ''' property in this class.
    ''' </summary>
    Public Property billing_rate() As Double
        Get
            Return _billing_rate.Value
        End Get
        Set(ByVal Value As Double)
            _billing_rate = Value
        End Set
    End Property

    Public Property flag_active() As Integer
        Get
            Return _flag_active.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_active = Value
        End Set
    End Property

    Public Property flag_approve_slips() As Integer
        Get
            Return _flag_approve_slips.Value
        End Get
        Set(ByVal Value As Integer)
            _flag_approve_slips = Value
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

    Private Sub fpSetVariableToNothing()
        ' Simply set each of our class level
        ' variables to "nothing" or in other words, clear their current 
        ' values so that we will then be ready to use the object to
        ' obtain information from the database, to add a new record in the
        ' database or update an existing record in the database.

        _pref_project_team_member_id = Nothing
        ' Assigning Nothing sets each Guid id to Guid.Empty, so all four ids start as unset and
        ' stay so until assigned.
        _pref_project_team_id = Nothing
        _user_id = Nothing
        _role_id = Nothing
        _billing_rate = Nothing
        _flag_active = Nothing
        _flag_approve_slips = Nothing
        _ol_client_id = Nothing
        _shuffle = Nothing
        _sort_order = Nothing
    End Sub

    ''' <summary>
    ''' Insert_pref_project_team_member inserts the information currently
    ''' set in this class object into the pref_project_team_member table in
    ''' the database
    ''' </summary>
    ''' <returns>Returns true upon successful insert</returns>
    Public Function Insert_pref_project_team_member() As Boolean
        ' Only the schema is read here; no existing team member rows are loaded for an insert.
        _da_pref_project_team_member = New SqlDataAdapter("SELECT * FROM pref_project_team_member WHERE 1=2;",
                                          CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_project_team_member = New DataSet
        _da_pref_project_team_member.Fill(_ds_pref_project_team_member)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_team_member)
        Dim drNewRow As DataRow = _ds_pref_project_team_member.Tables(0).NewRow
        drNewRow.BeginEdit()
        ' Each of the four Guid columns is written only when it is not Guid.Empty, so an insert
        ' can omit pref_project_team_member_id and leave its value to the row's starting value.
        If _pref_project_team_member_id <> Nothing Then drNewRow("pref_project_team_member_id") = _pref_project_team_member_id
        If _pref_project_team_id <> Nothing Then drNewRow("pref_project_team_id") = _pref_project_team_id
        If _user_id <> Nothing Then drNewRow("user_id") = _user_id
        If _role_id <> Nothing Then drNewRow("role_id") = _role_id
        If _billing_rate.HasValue Then drNewRow("billing_rate") = _billing_rate
        If _flag_active.HasValue Then drNewRow("flag_active") = _flag_active
        If _flag_approve_slips.HasValue Then drNewRow("flag_approve_slips") = _flag_approve_slips
        If _ol_client_id.HasValue Then drNewRow("ol_client_id") = _ol_client_id
        If _shuffle.HasValue Then drNewRow("shuffle") = _shuffle
        If _sort_order.HasValue Then drNewRow("sort_order") = _sort_order
        drNewRow.EndEdit()
        _ds_pref_project_team_member.Tables(0).Rows.Add(drNewRow)
        ' Returns True whenever Update completes; any failure arrives as an exception instead.
        _da_pref_project_team_member.Update(_ds_pref_project_team_member)

        Return True
    End Function

    Public Function Update_pref_project_team_member(ByVal p_id As Guid) As Boolean
        ' The row is picked by pref_project_team_member_id alone; team, user and role ids set on
        ' the object do not narrow the search.
        _da_pref_project_team_member = New SqlDataAdapter("SELECT * FROM pref_project_team_member WHERE pref_project_team_member_id = '" & p_id.ToString() & "';",
                                      CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_project_team_member = New DataSet
        _da_pref_project_team_member.Fill(_ds_pref_project_team_member)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_team_member)
        If _ds_pref_project_team_member.Tables(0).Rows.Count = 0 Then
            ' False means no row had that id and nothing was changed.
            Return False
        Else
            Dim drEditRow As DataRow = _ds_pref_project_team_member.Tables(0).Rows(0)
            drEditRow.BeginEdit()
            If _pref_project_team_member_id <> Nothing Then drEditRow("pref_project_team_member_id") = _pref_project_team_member_id
            If _pref_project_team_id <> Nothing Then drEditRow("pref_project_team_id") = _pref_project_team_id
            If _user_id <> Nothing Then drEditRow("user_id") = _user_id
            If _role_id <> Nothing Then drEditRow("role_id") = _role_id
            ' Unset fields keep their loaded values; for example, with only billing_rate = 95.5
            ' assigned, that column changes while flag_active, sort_order and the rest stay as
            ' stored.
            If _billing_rate.HasValue Then drEditRow("billing_rate") = _billing_rate
            If _flag_active.HasValue Then drEditRow("flag_active") = _flag_active
            If _flag_approve_slips.HasValue Then drEditRow("flag_approve_slips") = _flag_approve_slips
            If _ol_client_id.HasValue Then drEditRow("ol_client_id") = _ol_client_id
            If _shuffle.HasValue Then drEditRow("shuffle") = _shuffle
            If _sort_order.HasValue Then drEditRow("sort_order") = _sort_order
            drEditRow.EndEdit()
            ' Nothing reaches the database until this call; the edits above only change the
            ' in-memory row.
            _da_pref_project_team_member.Update(_ds_pref_project_team_member)
            Return True
        End If

    End Function

    ''' <summary>
    ''' pEmployeeType chooses the rows to delete: an empty string removes the single row whose id is
    ''' p_id, while "InActive", "Terminated" and "All" ignore p_id and delete by team id instead,
    ''' with the first two filtered through user_table status.
    ''' </summary>
    Public Function Delete_pref_project_team_member(ByVal p_id As Guid, Optional pEmployeeType As String = "", Optional pTeamId As String = "") As Boolean
        Dim strSql As String
        ' Doubling each single quote lets pTeamId sit inside a quoted SQL literal, so ab'c becomes
        ' ab''c; p_id needs no such step because a Guid's string form contains no quotes.
        Dim teamId As String = Replace(pTeamId, "'", "''")
        If pEmployeeType = "" Then
            strSql = "DELETE FROM pref_project_team_member WHERE pref_project_team_member_id = '" & p_id.ToString() & "';"
        ElseIf pEmployeeType = "InActive" Then
            ' This matches any status other than 'Active', so members whose user is 'Terminated'
            ' are removed here too, along with every other non-active status.
            strSql = "DELETE FROM pref_project_team_member WHERE  pref_project_team_id='" & teamId & "' AND user_id in(SELECT user_id from user_table where status <>'Active');"
        ElseIf pEmployeeType = "Terminated" Then
            ' Narrower than the InActive case: it removes only members whose user_table status is
            ' exactly 'Terminated'.
            strSql = "DELETE FROM pref_project_team_member WHERE  pref_project_team_id='" & teamId & "' AND user_id in(SELECT user_id from user_table where status ='Terminated');"
        ElseIf pEmployeeType = "All" Then
            ' Removes every member of the team, whatever the user's status.
            strSql = "DELETE FROM pref_project_team_member WHERE  pref_project_team_id='" & teamId & "';"
        End If

        Dim x As New SQLNative
        ' Returns True for any nonzero ExecuteSql result and False for zero.
        Return x.ExecuteSql(strSql, False) <> 0
    End Function
End Class

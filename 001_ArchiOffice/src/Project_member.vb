Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Holds the values for one project_member row. Most numeric and date fields are nullable so that
''' Insert and Update can tell a field that was never set from one set to zero. Only the columns
''' that were set are written.
''' </summary>
Public Class Project_member

    'TABLE ====> project_member 

#Region "INITIALIZE"
    ''' <summary>
    ''' Each Guid field starts as Guid.Empty. Every save method compares it with Nothing, which for
    ''' a Guid means Guid.Empty, and skips it on a match. So a Guid column can be given a new value
    ''' through this class but can never be set back to Guid.Empty.
    ''' </summary>
    Private _project_member_id As Guid
    Private _project_team_id As Guid
    Private _role_id As Guid
    ''' <summary>
    ''' The nullable fields start with no value, and the save methods write one only after its
    ''' property has been assigned. Each getter converts the field to the plain property type, so
    ''' reading it before any assignment throws InvalidOperationException.
    ''' </summary>
    Private _ol_client_id As Int16?
    Private _shuffle As Int16?
    Private _sort_order As Int16?
    Private _bill_rate As Double?
    Private _flag_active As Int16?
    Private _flag_approve_slips As Int16?
    Private _flag_use_for_proposal As Int16?
    ''' <summary>
    ''' vbNullString is Nothing, so user_bio and user_photo are skipped on save until they are
    ''' assigned.
    ''' </summary>
    Private _user_bio As String = vbNullString
    Private _user_id As Guid
    Private _project_id As Guid
    Private _user_photo As String = vbNullString
    ''' <summary>
    ''' These four totals are only copied between the property and the row. Nothing in this class
    ''' computes or refreshes them from other data.
    ''' </summary>
    Private _clc_total_amount_time As Double?
    Private _clc_total_hours_time As Double?
    Private _clc_total_amount_expense As Double?
    Private _clc_total_hours_expense As Double?
    ''' <summary>
    ''' Insert and the Update methods never fill these dates themselves. A caller who wants them
    ''' stored must assign them before saving, or the column is left out.
    ''' </summary>
    Private _create_date As Date?
    Private _modify_date As Date?
    Private _created_by_id As Guid
    Private _modified_by_id As Guid
    ''' <summary>
    ''' Like user_bio, these strings are skipped while they are Nothing, and assigning Nothing again
    ''' makes them skipped again. This differs from the numeric and Date fields, which stay written
    ''' once assigned.
    ''' </summary>
    Private _member_role As String
    Private _qblinkid As String

#End Region

#Region "DATASET"
    ''' <summary>
    ''' Each save method replaces these three with new objects, and they stay on the instance
    ''' between calls. The builder must stay attached to the adapter, because it supplies the INSERT
    ''' and UPDATE commands that Update runs.
    ''' </summary>
    Private _ds_project_member As DataSet
    Private _da_project_member As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

#End Region

#Region "PROPERTIES project_member "
    Public Property project_team_id() As Guid
        Get
            Return _project_team_id
        End Get
        Set(ByVal Value As Guid)
            _project_team_id = Value
        End Set
    End Property
    Public Property project_member_id() As Guid
        Get
            Return _project_member_id
        End Get
        Set(ByVal Value As Guid)
            _project_member_id = Value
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
    ''' The property is Double but the field is Int16?, so assignment narrows the value. 2.5 is
    ''' stored as 2 and 3.5 as 4 (round half to even), and values outside -32768 to 32767 throw
    ''' OverflowException. The same applies to shuffle, flag_active and flag_approve_slips. Once any
    ''' of these is assigned, the field has a value, so assigning Nothing stores 0 and that 0 is
    ''' written.
    ''' </summary>
    Public Property ol_client_id() As Double
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Double)
            _ol_client_id = value
        End Set
    End Property
    Public Property shuffle() As Double
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Double)
            _shuffle = value
        End Set
    End Property
    ''' <summary>
    ''' Integer narrows to Int16? here, so values above 32767 or below -32768 throw
    ''' OverflowException. The same applies to flag_use_for_proposal.
    ''' </summary>
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property

    ''' <summary>
    ''' There is no narrowing here because Double goes into Double?, so 85.75 is kept exactly. As
    ''' with the other numeric properties, assigning Nothing stores 0, and that 0 is then written.
    ''' </summary>
    Public Property bill_rate() As Double
        Get
            Return _bill_rate
        End Get
        Set(ByVal value As Double)
            _bill_rate = value
        End Set
    End Property
    Public Property flag_active() As Double
        Get
            Return _flag_active
        End Get
        Set(ByVal value As Double)
            _flag_active = value
        End Set
    End Property
    Public Property flag_approve_slips() As Double
        Get
            Return _flag_approve_slips
        End Get
        Set(ByVal value As Double)
            _flag_approve_slips = value
        End Set
    End Property
    Public Property flag_use_for_proposal() As Integer
        Get
            Return _flag_use_for_proposal
        End Get
        Set(ByVal value As Integer)
            _flag_use_for_proposal = value
        End Set
    End Property
    Public Property user_bio() As String
        Get
            Return _user_bio
        End Get
        Set(ByVal Value As String)
            _user_bio = Value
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
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property
    Public Property user_photo() As String
        Get
            Return _user_photo
        End Get
        Set(ByVal Value As String)
            _user_photo = Value
        End Set
    End Property

    Public Property clc_total_amount_time() As Double
        Get
            Return _clc_total_amount_time
        End Get
        Set(ByVal value As Double)
            _clc_total_amount_time = value
        End Set
    End Property
    Public Property clc_total_hours_time() As Double
        Get
            Return _clc_total_hours_time
        End Get
        Set(ByVal value As Double)
            _clc_total_hours_time = value
        End Set
    End Property
    Public Property clc_total_amount_expense() As Double
        Get
            Return _clc_total_amount_expense
        End Get
        Set(ByVal value As Double)
            _clc_total_amount_expense = value
        End Set
    End Property
    Public Property clc_total_hours_expense() As Double
        Get
            Return _clc_total_hours_expense
        End Get
        Set(ByVal value As Double)
            _clc_total_hours_expense = value
        End Set
    End Property
    ''' <summary>
    ''' The parameter is a plain Date, so assigning Nothing stores the default Date (1/1/0001) as a
    ''' value. That value is then written rather than skipped. The same holds for modify_date.
    ''' </summary>
    Public Property create_date() As Date
        Get
            Return _create_date
        End Get
        Set(ByVal value As Date)
            _create_date = value
        End Set
    End Property
    Public Property modify_date() As Date
        Get
            Return _modify_date
        End Get
        Set(ByVal value As Date)
            _modify_date = value
        End Set
    End Property
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As Guid)
            _modified_by_id = Value
        End Set
    End Property
    Public Property member_role() As String
        Get
            Return _member_role
        End Get
        Set(ByVal value As String)
            _member_role = value
        End Set
    End Property
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Opens its own connection from SQLNative instead of the session connection, and closes it
    ''' when the Using block exits. Returns one row per project_member match for this user on this
    ''' project, or an empty table when the user is not on the project.
    ''' </summary>
    Public Shared Function gf_GetMemberDetail(ByVal user_id As System.Guid, _
                                                 ByVal project_id As System.Guid) As DataTable
        Try
            ' A new SqlConnection starts closed, so this test always leads to Open here. The Using
            ' block closes the connection on the return path and on any exception.
            Using _Connection As New SqlConnection(New SQLNative().ConnectionString)
                If _Connection.State <> ConnectionState.Open Then _Connection.Open()

                Dim _Command As SqlCommand = _Connection.CreateCommand

                ' isnull turns a missing rate into 0, so callers read a number rather than DBNull.
                ' member_role and role_id can still be DBNull.
                _Command.CommandText = " SELECT isnull(project_member.bill_rate,0) as bill_rate, member_role, role_id FROM project_member WHERE project_member.project_id = @project_id " & _
                                        " AND project_member.user_id = @user_id"

                With _Command
                    .CommandType = CommandType.Text
                    ' The query runs outside any transaction, so it only sees data that is already
                    ' committed or readable under the connection's default isolation.
                    .Transaction = Nothing
                    ' Parameters are bound by name, so the order of these Add calls need not match
                    ' their order in the query text.
                    .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
                    .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id
                End With

                Dim _DataTable As New DataTable("project_member")

                Dim _DataAdapter As New SqlDataAdapter(_Command)
                ' Fill adds the three selected columns to the empty table, plus one row for each
                ' match. Because the connection is already open, Fill leaves it open, and closing
                ' it is left to the Using block.
                _DataAdapter.Fill(_DataTable)

                Return _DataTable
            End Using
        Catch ex As SqlException
            ' Both Catch blocks rethrow, so every failure reaches the caller, whether from Open,
            ' the query or Fill. An empty table is returned only when the query succeeds and finds
            ' no row.
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' There is no Try here. A missing cnGlobal session entry or a row rejected by the database
    ''' raises an exception to the caller. Otherwise the method returns True.
    ''' </summary>
    Public Function Insert_project_member() As Boolean
        ' The WHERE 1=2 query returns no rows but gives the schema that NewRow and the command
        ' builder need.
        _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE 1=2;", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' A new DataSet on each call means rows from an earlier save are not sent again.
        _ds_project_member = New DataSet
        ' Fill opens the session connection if it is closed and returns it to its earlier state
        ' afterwards, so the caller keeps control of whether it stays open.
        _da_project_member.Fill(_ds_project_member)

        ' Creating the builder registers it with the adapter. Without this line the adapter has no
        ' InsertCommand, and Update throws InvalidOperationException.
        _cmdBuilder = New SqlCommandBuilder(_da_project_member)

        ' NewRow returns a detached row that follows the loaded schema. The row belongs to no
        ' table until Rows.Add, so its edits cannot reach the database before then.
        Dim _dr_project_member As DataRow = _ds_project_member.Tables(0).NewRow

        With _dr_project_member

            ' BeginEdit holds these assignments as a proposed version, and EndEdit commits them
            ' all at once. If an assignment throws, for example a type that does not fit its
            ' column, the exception leaves the method before Rows.Add.
            .BeginEdit()
            ' Guid fields equal to Guid.Empty and nullable fields without a value are left out of
            ' the row, so the database default or NULL applies to them.
            If Me._project_member_id <> Nothing Then .Item("project_member_id") = Me._project_member_id
            If Me._project_team_id <> Nothing Then .Item("project_team_id") = Me._project_team_id
            If Me._role_id <> Nothing Then .Item("role_id") = Me._role_id
            If Me._ol_client_id IsNot Nothing Then .Item("ol_client_id") = Me._ol_client_id
            If Me._shuffle IsNot Nothing Then .Item("shuffle") = Me._shuffle
            If Me._sort_order IsNot Nothing Then .Item("sort_order") = Me._sort_order
            If Me._bill_rate IsNot Nothing Then .Item("bill_rate") = Me._bill_rate
            If Me._flag_active IsNot Nothing Then .Item("flag_active") = Me._flag_active
            If Me._flag_approve_slips IsNot Nothing Then .Item("flag_approve_slips") = Me._flag_approve_slips
            If Me._flag_use_for_proposal IsNot Nothing Then .Item("flag_use_for_proposal") = Me._flag_use_for_proposal
            If Me._user_bio IsNot Nothing Then .Item("user_bio") = Me._user_bio
            If Me._user_id <> Nothing Then .Item("user_id") = Me._user_id
            If Me._project_id <> Nothing Then .Item("project_id") = Me._project_id
            If Me._user_photo IsNot Nothing Then .Item("user_photo") = Me._user_photo
            If Me._clc_total_amount_time IsNot Nothing Then .Item("clc_total_amount_time") = Me._clc_total_amount_time
            If Me._clc_total_hours_time IsNot Nothing Then .Item("clc_total_hours_time") = Me._clc_total_hours_time
            If Me._clc_total_amount_expense IsNot Nothing Then .Item("clc_total_amount_expense") = Me._clc_total_amount_expense
            If Me._clc_total_hours_expense IsNot Nothing Then .Item("clc_total_hours_expense") = Me._clc_total_hours_expense
            If Me._create_date IsNot Nothing Then .Item("create_date") = Me._create_date
            If Me._modify_date IsNot Nothing Then .Item("modify_date") = Me._modify_date
            If Me._created_by_id <> Nothing Then .Item("created_by_id") = Me.created_by_id
            If Me._modified_by_id <> Nothing Then .Item("modified_by_id") = Me._modified_by_id
            If Me._member_role IsNot Nothing Then .Item("member_role") = Me._member_role
            If Me._qblinkid IsNot Nothing Then .Item("qblinkid") = Me._qblinkid
            .EndEdit()

        End With

        ' Adding the row marks it Added, which is what makes Update issue an INSERT. Without this
        ' line Update finds no changed rows and writes nothing.
        _ds_project_member.Tables(0).Rows.Add(_dr_project_member)
        ' Update runs the generated INSERT and then accepts the row. A key, constraint or type
        ' error raised by the database comes out of this call.
        _da_project_member.Update(_ds_project_member)

        ' This is reached only when Update did not throw, so True means the insert was sent, while
        ' every failure arrives as an exception instead.
        Return True
    End Function
    Public Function Update_project_member(ByVal p_id As Guid) As Boolean
        Try
            ' A missing row returns False, and so does any exception, including one raised by the
            ' write.
            _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE project_member_id = '" & p_id.ToString & "';", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' Each call gets a new DataSet, so only the row loaded here can be written.
            _ds_project_member = New DataSet
            ' p_id.ToString gives the 36-character hyphenated form. SQL Server converts that
            ' quoted literal to uniqueidentifier for the comparison.
            _da_project_member.Fill(_ds_project_member)
            _cmdBuilder = New SqlCommandBuilder(_da_project_member)

            ' An unknown id gives an empty table, so the method returns before anything is edited
            ' or written.
            If _ds_project_member.Tables(0).Rows.Count = 0 Then
                Return False

            End If

            ' Only the first loaded row is edited. Columns whose fields are unset keep the values
            ' Fill loaded, so they are sent back unchanged.
            Dim _dr_project_member As DataRow = _ds_project_member.Tables(0).Rows(0)

            ' For example, on a new instance where only bill_rate = 90 has been set, this changes
            ' bill_rate on the matched row and leaves every other column as loaded.
            With _dr_project_member
                .BeginEdit()
                ' If _project_member_id holds a value other than p_id, that value is written over
                ' the row's own project_member_id.
                If Me._project_member_id <> Nothing Then .Item("project_member_id") = Me._project_member_id
                If Me._project_team_id <> Nothing Then .Item("project_team_id") = Me._project_team_id
                If Me._role_id <> Nothing Then .Item("role_id") = Me._role_id
                If Me._ol_client_id IsNot Nothing Then .Item("ol_client_id") = Me._ol_client_id
                If Me._shuffle IsNot Nothing Then .Item("shuffle") = Me._shuffle
                If Me._sort_order IsNot Nothing Then .Item("sort_order") = Me._sort_order
                If Me._bill_rate IsNot Nothing Then .Item("bill_rate") = Me._bill_rate
                If Me._flag_active IsNot Nothing Then .Item("flag_active") = Me._flag_active
                If Me._flag_approve_slips IsNot Nothing Then .Item("flag_approve_slips") = Me._flag_approve_slips
                If Me._flag_use_for_proposal IsNot Nothing Then .Item("flag_use_for_proposal") = Me._flag_use_for_proposal
                If Me._user_bio IsNot Nothing Then .Item("user_bio") = Me._user_bio
                If Me._user_id <> Nothing Then .Item("user_id") = Me._user_id
                If Me._project_id <> Nothing Then .Item("project_id") = Me._project_id
                If Me._user_photo IsNot Nothing Then .Item("user_photo") = Me._user_photo
                If Me._clc_total_amount_time IsNot Nothing Then .Item("clc_total_amount_time") = Me._clc_total_amount_time
                If Me._clc_total_hours_time IsNot Nothing Then .Item("clc_total_hours_time") = Me._clc_total_hours_time
                If Me._clc_total_amount_expense IsNot Nothing Then .Item("clc_total_amount_expense") = Me._clc_total_amount_expense
                If Me._clc_total_hours_expense IsNot Nothing Then .Item("clc_total_hours_expense") = Me._clc_total_hours_expense
                If Me._create_date IsNot Nothing Then .Item("create_date") = Me._create_date
                If Me._modify_date IsNot Nothing Then .Item("modify_date") = Me._modify_date
                If Me._created_by_id <> Nothing Then .Item("created_by_id") = Me.created_by_id
                If Me._modified_by_id <> Nothing Then .Item("modified_by_id") = Me._modified_by_id
                If Me._member_role IsNot Nothing Then .Item("member_role") = Me._member_role
                If Me._qblinkid IsNot Nothing Then .Item("qblinkid") = Me._qblinkid

                .EndEdit()
            End With

            ' By default the builder's UPDATE compares the original loaded values. If the row
            ' changed in the database after Fill, no row matches, DBConcurrencyException is raised
            ' and the Catch returns False.
            _da_project_member.Update(_ds_project_member)
            Return True
        Catch ex As Exception
            Return False
        End Try
        
    End Function

    Public Function Update_project_member(ByVal p_id As Guid, ByVal u_id As Guid) As Boolean
        Try
            ' Matches on project and user together. If more than one row matches, only the first
            ' is changed.
            _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE project_id = '" & p_id.ToString & "' and user_id = '" & u_id.ToString & "';", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' Each call gets a new DataSet, so rows loaded by an earlier call are not written
            ' again.
            _ds_project_member = New DataSet
            _da_project_member.Fill(_ds_project_member)
            _cmdBuilder = New SqlCommandBuilder(_da_project_member)

            ' If the user is not a member of that project, nothing is loaded and the method
            ' returns before any write.
            If _ds_project_member.Tables(0).Rows.Count = 0 Then
                Return False

            End If

            ' The query has no ORDER BY, so which row comes first depends on the order the
            ' database returns them in.
            Dim _dr_project_member As DataRow = _ds_project_member.Tables(0).Rows(0)

            With _dr_project_member
                .BeginEdit()
                If Me._project_member_id <> Nothing Then .Item("project_member_id") = Me._project_member_id
                If Me._project_team_id <> Nothing Then .Item("project_team_id") = Me._project_team_id
                If Me._role_id <> Nothing Then .Item("role_id") = Me._role_id
                If Me._ol_client_id IsNot Nothing Then .Item("ol_client_id") = Me._ol_client_id
                If Me._shuffle IsNot Nothing Then .Item("shuffle") = Me._shuffle
                If Me._sort_order IsNot Nothing Then .Item("sort_order") = Me._sort_order
                If Me._bill_rate IsNot Nothing Then .Item("bill_rate") = Me._bill_rate
                If Me._flag_active IsNot Nothing Then .Item("flag_active") = Me._flag_active
                If Me._flag_approve_slips IsNot Nothing Then .Item("flag_approve_slips") = Me._flag_approve_slips
                If Me._flag_use_for_proposal IsNot Nothing Then .Item("flag_use_for_proposal") = Me._flag_use_for_proposal
                If Me._user_bio IsNot Nothing Then .Item("user_bio") = Me._user_bio
                If Me._user_id <> Nothing Then .Item("user_id") = Me._user_id
                ' Setting project_id or user_id moves the matched row to the new pair, because the
                ' row was found by the old p_id and u_id. Leave them unset to keep the row in
                ' place.
                If Me._project_id <> Nothing Then .Item("project_id") = Me._project_id
                If Me._user_photo IsNot Nothing Then .Item("user_photo") = Me._user_photo
                If Me._clc_total_amount_time IsNot Nothing Then .Item("clc_total_amount_time") = Me._clc_total_amount_time
                If Me._clc_total_hours_time IsNot Nothing Then .Item("clc_total_hours_time") = Me._clc_total_hours_time
                If Me._clc_total_amount_expense IsNot Nothing Then .Item("clc_total_amount_expense") = Me._clc_total_amount_expense
                If Me._clc_total_hours_expense IsNot Nothing Then .Item("clc_total_hours_expense") = Me._clc_total_hours_expense
                If Me._create_date IsNot Nothing Then .Item("create_date") = Me._create_date
                If Me._modify_date IsNot Nothing Then .Item("modify_date") = Me._modify_date
                If Me._created_by_id <> Nothing Then .Item("created_by_id") = Me.created_by_id
                If Me._modified_by_id <> Nothing Then .Item("modified_by_id") = Me._modified_by_id
                If Me._member_role IsNot Nothing Then .Item("member_role") = Me._member_role
                If Me._qblinkid IsNot Nothing Then .Item("qblinkid") = Me._qblinkid

                .EndEdit()
            End With

            ' Only the first row was edited, so any further rows that Fill loaded have no changes
            ' and are not written.
            _da_project_member.Update(_ds_project_member)
            Return True
        Catch ex As Exception
            Return False
        End Try
        
    End Function

    Public Function Update_project_member_based_on_UserId(ByVal u_id As Guid) As Boolean
        Try
            ' Every row for this user, across all projects, receives the same set values. Leave
            ' project_member_id, project_id and user_id unset unless each matched row should get
            ' that value.
            _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE user_id = '" & u_id.ToString & "';", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_member = New DataSet
            _da_project_member.Fill(_ds_project_member)
            ' The builder is attached before the loop, so every Update call inside it has an
            ' UPDATE command to use.
            _cmdBuilder = New SqlCommandBuilder(_da_project_member)
            ' A user with no member rows returns False.
            If _ds_project_member.Tables(0).Rows.Count = 0 Then
                Return False
            End If

            ' Each pass applies the same set fields to one row. For example, a user on three
            ' projects with only flag_active = 0 set ends with flag_active 0 on all three rows.
            For Each _dr_project_member As DataRow In _ds_project_member.Tables(0).Rows
                With _dr_project_member
                    .BeginEdit()
                    If Me._project_member_id <> Nothing Then .Item("project_member_id") = Me._project_member_id
                    If Me._project_team_id <> Nothing Then .Item("project_team_id") = Me._project_team_id
                    If Me._role_id <> Nothing Then .Item("role_id") = Me._role_id
                    If Me._ol_client_id IsNot Nothing Then .Item("ol_client_id") = Me._ol_client_id
                    If Me._shuffle IsNot Nothing Then .Item("shuffle") = Me._shuffle
                    If Me._sort_order IsNot Nothing Then .Item("sort_order") = Me._sort_order
                    ' Setting bill_rate here gives the user the same rate on every project they
                    ' belong to. No single project is singled out.
                    If Me._bill_rate IsNot Nothing Then .Item("bill_rate") = Me._bill_rate
                    If Me._flag_active IsNot Nothing Then .Item("flag_active") = Me._flag_active
                    If Me._flag_approve_slips IsNot Nothing Then .Item("flag_approve_slips") = Me._flag_approve_slips
                    If Me._flag_use_for_proposal IsNot Nothing Then .Item("flag_use_for_proposal") = Me._flag_use_for_proposal
                    If Me._user_bio IsNot Nothing Then .Item("user_bio") = Me._user_bio
                    If Me._user_id <> Nothing Then .Item("user_id") = Me._user_id
                    If Me._project_id <> Nothing Then .Item("project_id") = Me._project_id
                    If Me._user_photo IsNot Nothing Then .Item("user_photo") = Me._user_photo
                    If Me._clc_total_amount_time IsNot Nothing Then .Item("clc_total_amount_time") = Me._clc_total_amount_time
                    If Me._clc_total_hours_time IsNot Nothing Then .Item("clc_total_hours_time") = Me._clc_total_hours_time
                    If Me._clc_total_amount_expense IsNot Nothing Then .Item("clc_total_amount_expense") = Me._clc_total_amount_expense
                    If Me._clc_total_hours_expense IsNot Nothing Then .Item("clc_total_hours_expense") = Me._clc_total_hours_expense
                    If Me._create_date IsNot Nothing Then .Item("create_date") = Me._create_date
                    If Me._modify_date IsNot Nothing Then .Item("modify_date") = Me._modify_date
                    ' created_by_id and modified_by_id are copied to every matched row. The code
                    ' sets modify_date only if the caller assigned it.
                    If Me._created_by_id <> Nothing Then .Item("created_by_id") = Me.created_by_id
                    If Me._modified_by_id <> Nothing Then .Item("modified_by_id") = Me._modified_by_id
                    If Me._member_role IsNot Nothing Then .Item("member_role") = Me._member_role
                    If Me._qblinkid IsNot Nothing Then .Item("qblinkid") = Me._qblinkid

                    .EndEdit()
                End With

                ' Update runs on every pass. The adapter accepts rows it has already sent and does
                ' not send them again, so each call writes only the row edited in that pass.
                _da_project_member.Update(_ds_project_member)
            Next
            ' This is reached only after every row's Update has succeeded. If a pass fails
            ' partway, rows saved in earlier passes stay written, and the Catch returns False.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Delete_project_member(ByVal p_id As Guid) As Boolean
        ' The statement is built from p_id.ToString, the hyphenated Guid form, inside a quoted
        ' literal that SQL Server converts for the comparison.
        Dim _strSql As String
        ' Removes only the row whose project_member_id matches p_id.
        _strSql = "DELETE FROM project_member WHERE project_member_id = '" & p_id.ToString & "';"

        ' This runs through a new SQLNative rather than the session connection used by Insert and
        ' the Update methods, so it does not depend on Session.
        Dim _sql As New SQLNative
        ' Returns True when ExecuteSql returns a nonzero value and False when it returns zero.
        ' There is no Try here, so exceptions from ExecuteSql are not caught in this method.
        Return _sql.ExecuteSql(_strSql, False) <> 0
    End Function
    Public Function Delete_project_member(ByVal p_id As Guid, ByVal u_id As Guid) As Boolean
        Dim _strSql As String
        ' Removes every row for this project and user pair, not just one.
        _strSql = "DELETE FROM project_member WHERE project_id = '" & p_id.ToString & "' and user_id = '" & u_id.ToString & "';"

        ' A new SQLNative is used here too, separate from the session connection.
        Dim _sql As New SQLNative
        ' Follows the same result rule as the one-argument overload, so a True result does not say
        ' how many rows the statement touched.
        Return _sql.ExecuteSql(_strSql, False) <> 0
    End Function

End Class

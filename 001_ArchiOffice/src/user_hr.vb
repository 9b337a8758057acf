' Maps one row of the user_hr table (rates, salaries, seven required-hours values, dates, slip
' options, comments and a link to user_id) to an object and writes it back. Callers set the
' properties they want stored, then call Insert_user_hr, Update_user_hr with a row id, or one of
' the two delete methods. A nullable field with no value, a Nothing string or a Guid equal to
' Guid.Empty is skipped by Insert and Update. The one exception is that Update_user_hr always
' writes the three nullable dates. Insert and Update use the session connection "cnGlobal", the
' deletes use SQLNative, and the shared gf_getTimeExpenseSettings opens its own connection and
' reads without any instance state.
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web


Public Class user_hr

    ''' <summary>
    ''' Adapter, data set and command builder are rebuilt by each Insert_user_hr or Update_user_hr
    ''' call, so they only reflect the most recent one.
    ''' </summary>
    Private _ds_user_hr As DataSet
    Private _da_user_hr As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _user_hr_id As Guid
    ''' <summary>
    ''' Nullable fields mark whether a value was assigned. Most getters below return .Value, so
    ''' reading one that was never set throws InvalidOperationException.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _bill_rate As Double?
    Private _bio As String
    Private _cost_rate As Double?
    Private _dpe_salary As Double?
    Private _dse_salary As Double?
    Private _employee_number As String
    Private _hourly_date_of_adjustment As Date?
    Private _hourly_wage As Double?
    Private _overhead_tag As Integer?
    Private _req_hours1 As Double?
    Private _req_hours2 As Double?
    Private _req_hours3 As Double?
    Private _req_hours4 As Double?
    Private _req_hours5 As Double?
    Private _req_hours6 As Double?
    Private _req_hours7 As Double?
    Private _salary_annual As Double?
    Private _salary_date_of_adjustment As Date?
    Private _ssn As String
    ''' <summary>
    ''' These three dates are exposed as Date? (unlike the other dates), so callers can read them
    ''' unset without an exception and can assign Nothing to clear them.
    ''' </summary>
    Private _birth_date As Date?
    Private _start_date As Date?
    Private _termination_date As Date?
    Private _picture_image As String
    
    Private _is_hourly As Integer?
    ''' <summary>
    ''' Written by both Insert_user_hr and Update_user_hr whenever it holds a value.
    ''' </summary>
    Private _is_te_prefilled As Integer?
    Private _time_expense_slip_date_option As String
    Private _time_expense_slip_proj_option As String
    Private _time_expense_slip_emp_option As String
    Private _time_expense_slip_type_option As String
    Private _comments As String
    ''' <summary>
    ''' Guid.Empty means not set. The same value is the key used by
    ''' Delete_user_security_report_by_user_id and gf_getTimeExpenseSettings.
    ''' </summary>
    Private _user_id As Guid

    Private _qblinkid As String
    ''' <summary>
    ''' Nothing in this class fills modify_date itself; it reaches the row only when the caller
    ''' assigns it.
    ''' </summary>
    Private _modify_date As Date?

    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    Public Property user_hr_id() As Guid
        Get
            Return _user_hr_id
        End Get
        Set(ByVal Value As Guid)
            _user_hr_id = Value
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

    Public Property bill_rate() As Double
        Get
            Return _bill_rate.Value
        End Get
        Set(ByVal Value As Double)
            _bill_rate = Value
        End Set
    End Property

    Public Property bio() As String
        Get
            Return _bio
        End Get
        Set(ByVal Value As String)
            _bio = Value
        End Set
    End Property

    Public Property cost_rate() As Double
        Get
            Return _cost_rate.Value
        End Get
        Set(ByVal Value As Double)
            _cost_rate = Value
        End Set
    End Property

    Public Property dpe_salary() As Double
        Get
            Return _dpe_salary.Value
        End Get
        Set(ByVal Value As Double)
            _dpe_salary = Value
        End Set
    End Property

    Public Property dse_salary() As Double
        Get
            Return _dse_salary.Value
        End Get
        Set(ByVal Value As Double)
            _dse_salary = Value
        End Set
    End Property

    Public Property employee_number() As String
        Get
            Return _employee_number
        End Get
        Set(ByVal Value As String)
            _employee_number = Value
        End Set
    End Property

    Public Property hourly_date_of_adjustment() As Date
        Get
            Return _hourly_date_of_adjustment.Value
        End Get
        Set(ByVal Value As Date)
            _hourly_date_of_adjustment = Value
        End Set
    End Property

    Public Property hourly_wage() As Double
        Get
            Return _hourly_wage.Value
        End Get
        Set(ByVal Value As Double)
            _hourly_wage = Value
        End Set
    End Property

    Public Property overhead_tag() As Integer
        Get
            Return _overhead_tag.Value
        End Get
        Set(ByVal Value As Integer)
            _overhead_tag = Value
        End Set
    End Property

    Public Property req_hours1() As Double
        Get
            Return _req_hours1.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours1 = Value
        End Set
    End Property

    Public Property req_hours2() As Double
        Get
            Return _req_hours2.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours2 = Value
        End Set
    End Property

    Public Property req_hours3() As Double
        Get
            Return _req_hours3.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours3 = Value
        End Set
    End Property

    Public Property req_hours4() As Double
        Get
            Return _req_hours4.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours4 = Value
        End Set
    End Property

    Public Property req_hours5() As Double
        Get
            Return _req_hours5.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours5 = Value
        End Set
    End Property

    Public Property req_hours6() As Double
        Get
            Return _req_hours6.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours6 = Value
        End Set
    End Property

    Public Property req_hours7() As Double
        Get
            Return _req_hours7.Value
        End Get
        Set(ByVal Value As Double)
            _req_hours7 = Value
        End Set
    End Property

    Public Property salary_annual() As Double
        Get
            Return _salary_annual.Value
        End Get
        Set(ByVal Value As Double)
            _salary_annual = Value
        End Set
    End Property

    Public Property salary_date_of_adjustment() As Date
        Get
            Return _salary_date_of_adjustment.Value
        End Get
        Set(ByVal Value As Date)
            _salary_date_of_adjustment = Value
        End Set
    End Property

    Public Property ssn() As String
        Get
            Return _ssn
        End Get
        Set(ByVal Value As String)
            _ssn = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the nullable as is, so an unset birth date reads as Nothing instead of throwing like
    ''' the non-nullable getters do.
    ''' </summary>
    Public Property birth_date() As Date?
        Get
            Return _birth_date
        End Get
        Set(ByVal Value As Date?)
            _birth_date = Value
        End Set
    End Property

    Public Property start_date() As Date?
        Get
            Return _start_date
        End Get
        Set(ByVal Value As Date?)
            _start_date = Value
        End Set
    End Property

    Public Property termination_date() As Date?
        Get
            Return _termination_date
        End Get
        Set(ByVal Value As Date?)
            _termination_date = Value
        End Set
    End Property

    Public Property picture_image() As String
        Get
            Return _picture_image
        End Get
        Set(ByVal Value As String)
            _picture_image = Value
        End Set
    End Property

    Public Property is_hourly() As Integer
        Get
            Return _is_hourly.Value
        End Get
        Set(ByVal Value As Integer)
            _is_hourly = Value
        End Set
    End Property

    Public Property is_te_prefilled() As Integer
        Get
            Return _is_te_prefilled.Value
        End Get
        Set(ByVal Value As Integer)
            _is_te_prefilled = Value
        End Set
    End Property

    Public Property time_expense_slip_date_option() As String
        Get
            Return _time_expense_slip_date_option
        End Get
        Set(ByVal Value As String)
            _time_expense_slip_date_option = Value
        End Set
    End Property

    Public Property time_expense_slip_proj_option() As String
        Get
            Return _time_expense_slip_proj_option
        End Get
        Set(ByVal Value As String)
            _time_expense_slip_proj_option = Value
        End Set
    End Property

    Public Property time_expense_slip_emp_option() As String
        Get
            Return _time_expense_slip_emp_option
        End Get
        Set(ByVal Value As String)
            _time_expense_slip_emp_option = Value
        End Set
    End Property

    Public Property time_expense_slip_type_option() As String
        Get
            Return _time_expense_slip_type_option
        End Get
        Set(ByVal Value As String)
            _time_expense_slip_type_option = Value
        End Set
    End Property

    Public Property comments() As String
        Get
            Return _comments
        End Get
        Set(ByVal Value As String)
            _comments = Value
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

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property

    ''' <summary>
    ''' Throws InvalidOperationException when read before being set, because the getter unwraps the
    ''' nullable field.
    ''' </summary>
    Public Property modify_date() As Date
        Get
            Return _modify_date.Value
        End Get
        Set(ByVal Value As Date)
            _modify_date = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the object to "nothing to write": nullables lose their values, strings become
    ''' Nothing and both Guids become Guid.Empty.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _user_hr_id = Nothing
        _ol_client_id = Nothing
        _bill_rate = Nothing
        _bio = Nothing
        _cost_rate = Nothing
        _dpe_salary = Nothing
        _dse_salary = Nothing
        _employee_number = Nothing
        _hourly_date_of_adjustment = Nothing
        _hourly_wage = Nothing
        _overhead_tag = Nothing
        _req_hours1 = Nothing
        _req_hours2 = Nothing
        _req_hours3 = Nothing
        _req_hours4 = Nothing
        _req_hours5 = Nothing
        _req_hours6 = Nothing
        _req_hours7 = Nothing
        _salary_annual = Nothing
        _salary_date_of_adjustment = Nothing
        _ssn = Nothing
        _birth_date = Nothing
        _start_date = Nothing
        _termination_date = Nothing
        _picture_image = Nothing
        _is_hourly = Nothing
        _time_expense_slip_date_option = Nothing
        _time_expense_slip_proj_option = Nothing
        _time_expense_slip_emp_option = Nothing
        _time_expense_slip_type_option = Nothing
        _comments = Nothing
        _user_id = Nothing
        _qblinkid = Nothing
        _modify_date = Nothing
    End Sub

    Public Function Insert_user_hr() As Boolean

        ' WHERE 1=2 returns no rows but gives an empty table with the user_hr column schema, which
        ' NewRow and the command builder both rely on. The connection comes from the current web
        ' session's "cnGlobal" item, so a live request is required.
        _da_user_hr = New SqlDataAdapter("SELECT * FROM user_hr WHERE 1=2;", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _ds_user_hr = New DataSet
        _da_user_hr.Fill(_ds_user_hr)
        ' The builder generates the INSERT from the selected schema. It must be attached before
        ' _da_user_hr.Update runs below.
        _cmdBuilder = New SqlCommandBuilder(_da_user_hr)

        Dim l_datarow As DataRow

        l_datarow = _ds_user_hr.Tables(0).NewRow
        l_datarow.BeginEdit()
        ' A Guid compared with Nothing is compared with Guid.Empty, so an empty key is left out of
        ' the row.
        If _user_hr_id <> Nothing Then
            l_datarow.Item("user_hr_id") = _user_hr_id
        End If
        If _ol_client_id.HasValue Then
            l_datarow.Item("ol_client_id") = _ol_client_id
        End If
        ' Each optional column is copied only when its field holds a value. Example: setting just
        ' user_id and bill_rate = 120 produces a row with those two columns assigned and every
        ' other column left as NewRow created it.
        If _bill_rate.HasValue Then
            l_datarow.Item("bill_rate") = _bill_rate
        End If
        If _bio IsNot Nothing Then
            l_datarow.Item("bio") = _bio
        End If
        If _cost_rate.HasValue Then
            l_datarow.Item("cost_rate") = _cost_rate
        End If
        If _dpe_salary.HasValue Then
            l_datarow.Item("dpe_salary") = _dpe_salary
        End If
        If _dse_salary.HasValue Then
            l_datarow.Item("dse_salary") = _dse_salary
        End If
        If _employee_number IsNot Nothing Then
            l_datarow.Item("employee_number") = _employee_number
        End If
        If _hourly_date_of_adjustment.HasValue Then
            l_datarow.Item("hourly_date_of_adjustment") = _hourly_date_of_adjustment
        End If
        If _hourly_wage.HasValue Then
            l_datarow.Item("hourly_wage") = _hourly_wage
        End If
        If _overhead_tag.HasValue Then
            l_datarow.Item("overhead_tag") = _overhead_tag
        End If
        If _req_hours1.HasValue Then
            l_datarow.Item("req_hours1") = _req_hours1
        End If
        If _req_hours2.HasValue Then
            l_datarow.Item("req_hours2") = _req_hours2
        End If
        If _req_hours3.HasValue Then
            l_datarow.Item("req_hours3") = _req_hours3
        End If
        If _req_hours4.HasValue Then
            l_datarow.Item("req_hours4") = _req_hours4
        End If
        If _req_hours5.HasValue Then
            l_datarow.Item("req_hours5") = _req_hours5
        End If
        If _req_hours6.HasValue Then
            l_datarow.Item("req_hours6") = _req_hours6
        End If
        If _req_hours7.HasValue Then
            l_datarow.Item("req_hours7") = _req_hours7
        End If
        If _salary_annual.HasValue Then
            l_datarow.Item("salary_annual") = _salary_annual
        End If
        If _salary_date_of_adjustment.HasValue Then
            l_datarow.Item("salary_date_of_adjustment") = _salary_date_of_adjustment
        End If
        If _ssn IsNot Nothing Then
            l_datarow.Item("ssn") = _ssn
        End If
        ' On insert the three dates follow the same skip-if-unset rule as every other field,
        ' unlike in Update_user_hr.
        If _birth_date.HasValue Then
            l_datarow.Item("birth_date") = _birth_date
        End If
        If _start_date.HasValue Then
            l_datarow.Item("start_date") = _start_date
        End If
        If _termination_date.HasValue Then
            l_datarow.Item("termination_date") = _termination_date
        End If
        If _picture_image IsNot Nothing Then
            l_datarow.Item("picture_image") = _picture_image
        End If
        If _is_hourly.HasValue Then
            l_datarow.Item("is_hourly") = _is_hourly
        End If
        If _time_expense_slip_date_option IsNot Nothing Then
            l_datarow.Item("time_expense_slip_date_option") = _time_expense_slip_date_option
        End If
        If _time_expense_slip_proj_option IsNot Nothing Then
            l_datarow.Item("time_expense_slip_proj_option") = _time_expense_slip_proj_option
        End If
        If _time_expense_slip_emp_option IsNot Nothing Then
            l_datarow.Item("time_expense_slip_emp_option") = _time_expense_slip_emp_option
        End If
        If _time_expense_slip_type_option IsNot Nothing Then
            l_datarow.Item("time_expense_slip_type_option") = _time_expense_slip_type_option
        End If
        If _comments IsNot Nothing Then
            l_datarow.Item("comments") = _comments
        End If
        If _user_id <> Nothing Then
            l_datarow.Item("user_id") = _user_id
        End If
        If _qblinkid IsNot Nothing Then
            l_datarow.Item("qblinkid") = _qblinkid
        End If
        If _modify_date.HasValue Then
            l_datarow.Item("modify_date") = _modify_date
        End If
        If _is_te_prefilled.HasValue Then
            l_datarow.Item("is_te_prefilled") = _is_te_prefilled
        End If

        ' EndEdit commits the edits into the row before it is added. The adapter's Update then
        ' sends that single added row as an INSERT.
        l_datarow.EndEdit()
        _ds_user_hr.Tables(0).Rows.Add(l_datarow)
        _da_user_hr.Update(_ds_user_hr)

        ' Failures from Fill or Update surface as exceptions, so True only means the call finished
        ' without one.
        Return True
    End Function

    Public Function Update_user_hr(ByVal p_id As Guid) As Boolean

        ' Loads the single row whose user_hr_id equals p_id, inserted as the Guid's string form,
        ' as the basis for the generated UPDATE.
        _da_user_hr = New SqlDataAdapter("SELECT * FROM user_hr WHERE user_hr_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _ds_user_hr = New DataSet
        _da_user_hr.Fill(_ds_user_hr)
        _cmdBuilder = New SqlCommandBuilder(_da_user_hr)

        ' No matching row: nothing is changed and False is returned.
        If _ds_user_hr.Tables(0).Rows.Count = 0 Then
            Return False
        Else

            Dim l_datarow As DataRow

            l_datarow = _ds_user_hr.Tables(0).Rows(0)

            l_datarow.BeginEdit()
            ' A non-empty user_hr_id set on this object overwrites the loaded row's key column.
            ' Other fields follow the same skip-if-unset rule as in Insert_user_hr.
            If _user_hr_id <> Nothing Then
                l_datarow.Item("user_hr_id") = _user_hr_id
            End If
            If _ol_client_id.HasValue Then
                l_datarow.Item("ol_client_id") = _ol_client_id
            End If
            If _bill_rate.HasValue Then
                l_datarow.Item("bill_rate") = _bill_rate
            End If
            If _bio IsNot Nothing Then
                l_datarow.Item("bio") = _bio
            End If
            If _cost_rate.HasValue Then
                l_datarow.Item("cost_rate") = _cost_rate
            End If
            If _dpe_salary.HasValue Then
                l_datarow.Item("dpe_salary") = _dpe_salary
            End If
            If _dse_salary.HasValue Then
                l_datarow.Item("dse_salary") = _dse_salary
            End If
            If _employee_number IsNot Nothing Then
                l_datarow.Item("employee_number") = _employee_number
            End If
            If _hourly_date_of_adjustment.HasValue Then
                l_datarow.Item("hourly_date_of_adjustment") = _hourly_date_of_adjustment
            End If
            If _hourly_wage.HasValue Then
                l_datarow.Item("hourly_wage") = _hourly_wage
            End If
            If _overhead_tag.HasValue Then
                l_datarow.Item("overhead_tag") = _overhead_tag
            End If
            If _req_hours1.HasValue Then
                l_datarow.Item("req_hours1") = _req_hours1
            End If
            If _req_hours2.HasValue Then
                l_datarow.Item("req_hours2") = _req_hours2
            End If
            If _req_hours3.HasValue Then
                l_datarow.Item("req_hours3") = _req_hours3
            End If
            If _req_hours4.HasValue Then
                l_datarow.Item("req_hours4") = _req_hours4
            End If
            If _req_hours5.HasValue Then
                l_datarow.Item("req_hours5") = _req_hours5
            End If
            If _req_hours6.HasValue Then
                l_datarow.Item("req_hours6") = _req_hours6
            End If
            If _req_hours7.HasValue Then
                l_datarow.Item("req_hours7") = _req_hours7
            End If
            If _salary_annual.HasValue Then
                l_datarow.Item("salary_annual") = _salary_annual
            End If
            If _salary_date_of_adjustment.HasValue Then
                l_datarow.Item("salary_date_of_adjustment") = _salary_date_of_adjustment
            End If
            If _ssn IsNot Nothing Then
                l_datarow.Item("ssn") = _ssn
            End If
            ' Unlike every other field, these three dates are always written, and DBNull is stored
            ' when unset. Example: set only bill_rate = 120 and call Update_user_hr(id), and
            ' bill_rate becomes 120 while birth_date, start_date and termination_date all become
            ' NULL. To keep them, load and reassign them first.
            If _birth_date.HasValue Then
                l_datarow.Item("birth_date") = _birth_date
            ElseIf Not _birth_date.HasValue Then
                l_datarow.Item("birth_date") = DBNull.Value
            End If
            If _start_date.HasValue Then
                l_datarow.Item("start_date") = _start_date
            ElseIf Not _start_date.HasValue Then
                l_datarow.Item("start_date") = DBNull.Value
            End If
            If _termination_date.HasValue Then
                l_datarow.Item("termination_date") = _termination_date
            ElseIf Not _termination_date.HasValue Then
                l_datarow.Item("termination_date") = DBNull.Value
            End If
            If _picture_image IsNot Nothing Then
                l_datarow.Item("picture_image") = _picture_image
            End If
            If _is_hourly.HasValue Then
                l_datarow.Item("is_hourly") = _is_hourly
            End If
            ' is_te_prefilled is written in a different position than in Insert_user_hr. The order
            ' has no effect because every assignment goes into the same row before EndEdit.
            If _is_te_prefilled.HasValue Then
                l_datarow.Item("is_te_prefilled") = _is_te_prefilled
            End If
            If _time_expense_slip_date_option IsNot Nothing Then
                l_datarow.Item("time_expense_slip_date_option") = _time_expense_slip_date_option
            End If
            If _time_expense_slip_proj_option IsNot Nothing Then
                l_datarow.Item("time_expense_slip_proj_option") = _time_expense_slip_proj_option
            End If
            If _time_expense_slip_emp_option IsNot Nothing Then
                l_datarow.Item("time_expense_slip_emp_option") = _time_expense_slip_emp_option
            End If
            If _time_expense_slip_type_option IsNot Nothing Then
                l_datarow.Item("time_expense_slip_type_option") = _time_expense_slip_type_option
            End If
            If _comments IsNot Nothing Then
                l_datarow.Item("comments") = _comments
            End If
            If _user_id <> Nothing Then
                l_datarow.Item("user_id") = _user_id
            End If
            If _qblinkid IsNot Nothing Then
                l_datarow.Item("qblinkid") = _qblinkid
            End If
            If _modify_date.HasValue Then
                l_datarow.Item("modify_date") = _modify_date
            End If

            l_datarow.EndEdit()
            ' Sends the edited row as an UPDATE through the builder's commands. A database error
            ' is raised as an exception instead of returning False.
            _da_user_hr.Update(_ds_user_hr)
            Return True

        End If

    End Function

    Public Function Delete_user_hr(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        ls_sql = "DELETE FROM user_hr WHERE user_hr_id = '" & p_id.ToString & "';"

        Dim l_sqlnative As New SQLNative
        ' True when ExecuteSql returns a non-zero value, False when it returns zero.
        Return l_sqlnative.ExecuteSql(ls_sql, False) <> 0
    End Function

    ''' <summary>
    ''' Removes every user_hr row whose user_id matches p_id, not one row by its own key. True when
    ''' ExecuteSql returns a non-zero value, False when it returns zero.
    ''' </summary>
    Public Function Delete_user_security_report_by_user_id(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        ls_sql = "DELETE FROM user_hr WHERE user_id = '" & p_id.ToString & "';"

        Dim l_sqlnative As New SQLNative
        Return l_sqlnative.ExecuteSql(ls_sql, False) <> 0
    End Function

    ''' <summary>
    ''' Shared and independent of the session connection. It returns a table named "timehrsettings"
    ''' holding at most one row of user_hr columns plus time_project_vl_format from user_table for
    ''' the given user.
    ''' </summary>
    Public Shared Function gf_getTimeExpenseSettings(ByVal userid As Guid) As DataTable
        Try

            ' A fresh connection is built from SQLNative's connection string on each call, and
            ' Using disposes it when the method returns or throws.
            Using conn As New SqlConnection(New SQLNative().ConnectionString)
                '   Open the connection if its state is closed.
                If conn.State <> ConnectionState.Open Then
                    conn.Open()
                End If
                ' The left join keeps the user_hr row even when no user_table row matches, leaving
                ' time_project_vl_format NULL. TOP(1) has no ORDER BY, so if several user_hr rows
                ' share the user_id, the query does not fix which one is returned.
                Dim sqlCommand As SqlCommand = conn.CreateCommand
                '   Set up the query.
                sqlCommand.CommandText = "select top(1) u.time_project_vl_format ,uhr.* from [user_hr] uhr left outer join [user_table] u on u.user_id=uhr.user_id where uhr.user_id=@user_id"
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Transaction = Nothing
                '   Set up the parameters.
                sqlCommand.Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = userid
               
                ' The table ends up with zero rows when the user has no user_hr row, so reading
                ' Rows(0) on the result then fails.
                Dim dt As New DataTable("timehrsettings")
                ' The adapter runs the parameterised command on the already open connection; the
                ' connection is closed when the Using block ends.
                Dim unitAdapter As New SqlDataAdapter(sqlCommand)
                '   Execute the query.
                unitAdapter.Fill(dt)
                Return dt
            End Using
        Catch ex As SqlException
            ' Nothing is handled here: both SqlException and any other exception are thrown on to
            ' the caller.
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class

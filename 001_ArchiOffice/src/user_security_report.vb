' Keeps rows of the user_security_report table, each tying a user to a report with allow and
' custom flags and a client number. It follows the same pattern as the privilege class. Insert and
' Update fill a DataSet through the session connection "cnGlobal", write only the assigned fields
' into a DataRow, and let a SqlCommandBuilder issue the SQL. The group update and the deletes send
' hand-built SQL through SQLNative.ExecuteSql. The id column is spelled users_security_report_id,
' with the extra "s".
Imports System.Web

Public Class user_security_report
    ''' <summary>
    ''' These three fields are replaced by each Insert or Update call and keep only that call's
    ''' adapter, data and generated commands.
    ''' </summary>
    Private _ds_user_security_report As DataSet
    Private _da_user_security_report As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Guid.Empty and a nullable with no value both mean "leave this column alone" to Insert and
    ''' Update.
    ''' </summary>
    Private _users_security_report_id As Guid
    Private _report_id As Guid
    Private _user_id As Guid
    Private _is_allowed? As Integer
    Private _ol_client_id? As Integer
    Private _is_custom? As Integer

    ''' <summary>
    ''' Clears all fields, so nothing is written until a property is set.
    ''' </summary>
    Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property users_security_report_id() As Guid
        Get
            Return _users_security_report_id
        End Get
        Set(ByVal value As Guid)
            _users_security_report_id = value
        End Set
    End Property

    Public Property report_id() As Guid
        Get
            Return _report_id
        End Get
        Set(ByVal value As Guid)
            _report_id = value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property

    Public Property is_allowed() As Integer
        Get
            Return _is_allowed
        End Get
        Set(ByVal value As Integer)
            _is_allowed = value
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

    Public Property is_custom() As Integer
        Get
            Return _is_custom
        End Get
        Set(ByVal value As Integer)
            _is_custom = value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()

        ' Nothing makes these Guids Guid.Empty, the same value that Insert and Update compare
        ' against.
        _users_security_report_id = Nothing
        _report_id = Nothing
        _user_id = Nothing
        _is_allowed = Nothing
        _ol_client_id = Nothing
        _is_custom = Nothing

    End Sub
    Public Function Insert() As Boolean
        'insert to database
        _da_user_security_report = New SqlClient.SqlDataAdapter("SELECT * FROM user_security_report WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_security_report = New DataSet
        ' Because 1=2 is never true, Fill loads the column layout only, giving NewRow a row shaped
        ' like the table.
        _da_user_security_report.Fill(_ds_user_security_report)
        ' The command builder must be attached before Update, because the adapter gets its INSERT
        ' from it.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_user_security_report)
        'create a new row in table user_security_report
        Dim _dr_user_security_report As DataRow = _ds_user_security_report.Tables(0).NewRow
        _dr_user_security_report.BeginEdit()
        If _users_security_report_id <> Nothing Then
            _dr_user_security_report("users_security_report_id") = _users_security_report_id
        End If
        If _report_id <> Nothing Then
            _dr_user_security_report("report_id") = _report_id
        End If
        If _user_id <> Nothing Then
            _dr_user_security_report("user_id") = _user_id
        End If
        If _is_allowed IsNot Nothing Then
            _dr_user_security_report("is_allowed") = _is_allowed
        End If
        If _ol_client_id IsNot Nothing Then
            _dr_user_security_report("ol_client_id") = _ol_client_id
        End If

        If _is_custom IsNot Nothing Then
            _dr_user_security_report("is_custom") = _is_custom
        End If

        _dr_user_security_report.EndEdit()
        _ds_user_security_report.Tables(0).Rows.Add(_dr_user_security_report)
        ' The added row is inserted here; an error throws instead of returning False.
        _da_user_security_report.Update(_ds_user_security_report)
        Return True

    End Function

    Public Function Update(ByVal p_id As Guid) As Boolean
        'update to database
        _da_user_security_report = New SqlClient.SqlDataAdapter("SELECT * FROM user_security_report WHERE users_security_report_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_security_report = New DataSet
        ' The row is read whole by users_security_report_id, so the builder can base its UPDATE on
        ' this SELECT.
        _da_user_security_report.Fill(_ds_user_security_report)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_user_security_report)

        ' False means no row had that id and nothing was changed.
        If _ds_user_security_report.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim _dr As DataRow = _ds_user_security_report.Tables(0).Rows(0)
            _dr.BeginEdit()
            ' Each column is overwritten only when its field is set. For example, an instance with
            ' only is_custom = 1 updates just that column.
            If _users_security_report_id <> Nothing Then
                _dr("users_security_report_id") = _users_security_report_id
            End If
            If _report_id <> Nothing Then
                _dr("report_id") = _report_id
            End If
            If _user_id <> Nothing Then
                _dr("user_id") = _user_id
            End If
            If _is_allowed IsNot Nothing Then
                _dr("is_allowed") = _is_allowed
            End If
            If _ol_client_id IsNot Nothing Then
                _dr("ol_client_id") = _ol_client_id
            End If

            If _is_custom IsNot Nothing Then
                _dr("is_custom") = _is_custom
            End If

            _dr.EndEdit()
            _da_user_security_report.Update(_ds_user_security_report)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Writes is_allowed and is_custom to report p_id's row for each user in security group
    ''' p_grp_id by joining user_table. Here the report id comes before the group id, which is the
    ''' reverse order of the privilege class. Unassigned flags still go into the SET clause, and the
    ''' return value is ExecuteSql's.
    ''' </summary>
    Public Function Update_by_security_report_id(ByVal p_id As Guid, ByVal p_grp_id As Guid) As Integer
        'update to database
        Dim sql As String = ""
        sql = " update [user_security_report] SET"
        sql &= " is_allowed =" & _is_allowed
        sql &= " , is_custom =" & _is_custom

        sql &= " from [user_security_report] inner join user_table"
        sql &= " on [user_security_report].user_id = user_table.user_id"
        sql &= " where user_table.[security_group_id] = '" & p_grp_id.ToString & "' AND report_id = '" & p_id.ToString & "';"
        Dim sq As New SQLNative
        Return sq.ExecuteSql(sql, False)
    End Function

    Public Function Delete(ByVal p_id As Guid) As Boolean
        Dim _sql As String = "DELETE FROM user_security_report WHERE users_security_report_id = '" & p_id.ToString & "';"
        Dim _sq = New SQLNative
        Return _sq.ExecuteSql(_sql, False)

    End Function

    ''' <summary>
    ''' Deletes all report rows of user p_id in one statement.
    ''' </summary>
    Public Function Delete_user_security_report_by_user_id(ByVal p_id As Guid) As Boolean
        'Delete record
        Dim _sql As String = "DELETE FROM user_security_report WHERE user_id = '" & p_id.ToString & "';"
        Dim _sq = New SQLNative
        Return _sq.ExecuteSql(_sql, False)

    End Function
End Class

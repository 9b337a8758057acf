' Stores and changes rows of the user_security_privilege table, each tying a user to a security
' privilege with allow and custom flags and a client number. Callers assign the properties and
' then call the insert or single-row update. Those methods load a DataSet through the
' SqlConnection kept in the web session under "cnGlobal", copy only the fields that hold a value
' into a DataRow, and let a SqlCommandBuilder write the SQL. The group update and both deletes
' instead build a SQL string and pass it to SQLNative.ExecuteSql. The adapter, dataset and builder
' fields are rebuilt by each insert or update call.
Imports System.Web

Public Class user_security_privilege

    ''' <summary>
    ''' After an insert call this dataset holds the empty schema table plus the added row; after an
    ''' update call it holds the single row read by id.
    ''' </summary>
    Private _ds_user_security_privilege As DataSet
    Private _da_user_security_privilege As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Guid fields treat Guid.Empty as "not set" and the nullable Integer fields treat having no
    ''' value as "not set"; the save methods skip a column in either case.
    ''' </summary>
    Private _user_security_privilege_id As System.Guid
    Private _security_privilege_id As System.Guid
    ''' <summary>
    ''' The property setter always gives this a value and only the constructor clears it, so reusing
    ''' one instance for several saves carries earlier values forward.
    ''' </summary>
    Private _is_allowed? As Integer
    Private _user_id As System.Guid
    Private _ol_client_id? As Integer
    Private _is_custom? As Integer

    ''' <summary>
    ''' A fresh instance has every field unset, so a save writes no column until its property is
    ''' assigned.
    ''' </summary>
    Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property user_security_privilege_id() As System.Guid
        Get
            Return _user_security_privilege_id
        End Get
        Set(ByVal value As System.Guid)
            _user_security_privilege_id = value
        End Set
    End Property

    Public Property security_privilege_id() As System.Guid
        Get
            Return _security_privilege_id
        End Get
        Set(ByVal value As System.Guid)
            _security_privilege_id = value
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

    Public Property user_id() As System.Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As System.Guid)
            _user_id = value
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

        ' Assigning Nothing to a Guid yields Guid.Empty, while the nullable Integers lose their
        ' value; both states match the tests in the save methods.
        _user_security_privilege_id = Nothing
        _security_privilege_id = Nothing
        _is_allowed = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
        _is_custom = Nothing

    End Sub
    Public Function Insert_user_security_privilege() As Boolean
        'insert to database
        _da_user_security_privilege = New SqlClient.SqlDataAdapter("SELECT * FROM user_security_privilege WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_security_privilege = New DataSet
        ' The WHERE 1=2 filter matches no row, so Fill returns only the table's column schema,
        ' which is what NewRow needs.
        _da_user_security_privilege.Fill(_ds_user_security_privilege)
        ' The builder derives the INSERT command from the adapter's SELECT and has to exist before
        ' Update is called below.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_user_security_privilege)
        'create a new row in table user_security_privilege
        Dim _dr_user_security_privilege As DataRow = _ds_user_security_privilege.Tables(0).NewRow
        _dr_user_security_privilege.BeginEdit()
        ' A Guid.Empty id is skipped, so that column keeps the value NewRow gave it.
        If _user_security_privilege_id <> Nothing Then
            _dr_user_security_privilege("user_security_privilege_id") = _user_security_privilege_id
        End If
        If _security_privilege_id <> Nothing Then
            _dr_user_security_privilege("security_privilege_id") = _security_privilege_id
        End If
        If _is_allowed IsNot Nothing Then
            _dr_user_security_privilege("is_allowed") = _is_allowed
        End If
        If _user_id <> Nothing Then
            _dr_user_security_privilege("user_id") = _user_id
        End If
        If _ol_client_id IsNot Nothing Then
            _dr_user_security_privilege("ol_client_id") = _ol_client_id
        End If

        If _is_custom IsNot Nothing Then
            _dr_user_security_privilege("is_custom") = _is_custom
        End If

        _dr_user_security_privilege.EndEdit()
        _ds_user_security_privilege.Tables(0).Rows.Add(_dr_user_security_privilege)
        ' Update sends the one added row as an INSERT; any failure surfaces as an exception,
        ' because True is returned whenever Update completes.
        _da_user_security_privilege.Update(_ds_user_security_privilege)
        Return True

    End Function

    Public Function Update_user_security_privilege(ByVal p_id As System.Guid) As Boolean
        'update to database
        _da_user_security_privilege = New SqlClient.SqlDataAdapter("SELECT * FROM user_security_privilege WHERE user_security_privilege_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_security_privilege = New DataSet
        ' The whole row is read by its id so the command builder can build an UPDATE from the same
        ' SELECT.
        _da_user_security_privilege.Fill(_ds_user_security_privilege)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_user_security_privilege)

        ' If no row has id p_id, nothing is written and False is returned.
        If _ds_user_security_privilege.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim _dr As DataRow = _ds_user_security_privilege.Tables(0).Rows(0)
            _dr.BeginEdit()
            ' Only fields holding a value overwrite the stored row. For example, setting only
            ' is_allowed to 0 changes that column alone and leaves the rest as stored.
            If _user_security_privilege_id <> Nothing Then
                _dr("user_security_privilege_id") = _user_security_privilege_id
            End If
            If _security_privilege_id <> Nothing Then
                _dr("security_privilege_id") = _security_privilege_id
            End If
            If _is_allowed IsNot Nothing Then
                _dr("is_allowed") = _is_allowed
            End If
            If _user_id <> Nothing Then
                _dr("user_id") = _user_id
            End If
            If _ol_client_id IsNot Nothing Then
                _dr("ol_client_id") = _ol_client_id
            End If

            If _is_custom IsNot Nothing Then
                _dr("is_custom") = _is_custom
            End If

            _dr.EndEdit()
            _da_user_security_privilege.Update(_ds_user_security_privilege)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Sets is_allowed and is_custom on the row for privilege p_id of every user in security group
    ''' p_grp_id, using an UPDATE...FROM join on user_table. The group id comes first here, unlike
    ''' in the report class. With is_allowed = 1 and is_custom = 0 the clause reads "SET is_allowed
    ''' =1 , is_custom =0". The other fields are ignored, and the result is whatever ExecuteSql
    ''' returns.
    ''' </summary>
    Public Function Update_user_security_privilege_by_security_privilege_id(ByVal p_grp_id As System.Guid, ByVal p_id As System.Guid) As Integer
        'update to database
        Dim sql As String = ""
        sql = " update [user_security_privilege] SET"
        sql &= " is_allowed =" & _is_allowed
        sql &= " , is_custom =" & _is_custom

        sql &= " from [user_security_privilege] inner join user_table"
        sql &= " on [user_security_privilege].user_id = user_table.user_id"
        sql &= " where user_table.[security_group_id] = '" & p_grp_id.ToString & "' AND security_privilege_id= '" & p_id.ToString & "';"
        Dim sq As New SQLNative
        Return sq.ExecuteSql(sql, False)
    End Function

    Public Function Delete_user_security_privilege(ByVal p_id As System.Guid) As Boolean
        Dim _sql As String = "DELETE FROM user_security_privilege WHERE user_security_privilege_id = '" & p_id.ToString & "';"
        Dim _sq = New SQLNative
        Return _sq.ExecuteSql(_sql, False)

    End Function

    ''' <summary>
    ''' Removes every privilege row belonging to user p_id, not just one row.
    ''' </summary>
    Public Function Delete_user_security_privilege_by_user_id(ByVal p_id As System.Guid) As Boolean
        Dim _sql As String = "DELETE FROM user_security_privilege WHERE user_id = '" & p_id.ToString & "';"
        Dim _sq = New SQLNative
        Return _sq.ExecuteSql(_sql, False)

    End Function
End Class

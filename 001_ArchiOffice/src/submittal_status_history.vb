' Records and maintains status history entries in the submittal_status_history table. Insert and
' Update follow one pattern. Each builds a new SqlDataAdapter on the SqlConnection kept in the
' session as "cnGlobal", fills a DataSet from a SELECT, lets a SqlCommandBuilder generate the
' write command, copies the set properties onto one DataRow, and calls Update. The two deletes
' differ in scope: one clears all history of a submittal, the other removes a single entry only
' when its is_system column is 0.
Imports Microsoft.VisualBasic
Imports System.DATA
Imports System.DATA.SqlClient
Imports System.Web



Public Class submittal_status_history

#Region " Properties"
    Private _submittal_status_history_id As Guid
        Public Property submittal_status_history_id() As Guid
            Get
                Return _submittal_status_history_id
            End Get
            Set(ByVal Value As Guid)
                _submittal_status_history_id = Value
            End Set
        End Property


        Private _submittal_id As Guid
        Public Property submittal_id() As Guid
            Get
                Return _submittal_id
            End Get
            Set(ByVal Value As Guid)
                _submittal_id = Value
            End Set
        End Property


        Private _ol_client_id As Short?
        Public Property ol_client_id() As Short?
            Get
                Return _ol_client_id
            End Get
            Set(ByVal Value As Short?)
                _ol_client_id = Value
            End Set
        End Property


        ''' <summary>
        ''' Nullable, so Nothing leaves the column out of the copy, while any value is written.
        ''' </summary>
        Private _status_date As DateTime?
        Public Property status_date() As DateTime?
            Get
                Return _status_date
            End Get
            Set(ByVal Value As DateTime?)
                _status_date = Value
            End Set
        End Property

        Private _user_id As Guid
        Public Property user_id() As Guid
            Get
                Return _user_id
            End Get
            Set(ByVal Value As Guid)
                _user_id = Value
            End Set
        End Property


        Private _status_id As Guid
        Public Property status_id() As Guid
            Get
                Return _status_id
            End Get
            Set(ByVal Value As Guid)
                _status_id = Value
            End Set
        End Property


        ''' <summary>
        ''' is_system and temp_internal are Short? rather than Boolean. A value of 0 still counts as
        ''' set and is written. This matters because Delete_submittal_status_history_Byissystem only
        ''' removes rows whose is_system is 0.
        ''' </summary>
        Private _is_system As Short?
        Public Property is_system() As Short?
            Get
                Return _is_system
            End Get
            Set(ByVal Value As Short?)
                _is_system = Value
            End Set
        End Property

        Private _temp_internal As Short?
        Public Property temp_internal() As Short?
            Get
                Return _temp_internal
            End Get
            Set(ByVal Value As Short?)
                _temp_internal = Value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Recreated by each Insert or Update call. Their contents after a call reflect only that
        ''' call's row.
        ''' </summary>
        Private _ds_submittal_status_history As DataSet
        Private _da_submittal_status_history As SqlDataAdapter
        Private _cmdBuilder As SqlCommandBuilder


        ''' <summary>
        ''' Adds one history entry built from the set properties and returns True after Update. Guid
        ''' properties at Guid.Empty and nullable ones without a value stay DBNull in the row.
        ''' </summary>
        Public Function Insert_submittal_status_history() As Boolean

        ' 1=2 returns no rows, only the column layout that NewRow needs.
        _da_submittal_status_history = New SqlDataAdapter("SELECT * FROM submittal_status_history WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_status_history = New DataSet()
        _da_submittal_status_history.Fill(_ds_submittal_status_history)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_status_history)

            Dim drNewRow As DataRow = _ds_submittal_status_history.Tables(0).NewRow()

            drNewRow.BeginEdit()
        If submittal_status_history_id <> Nothing Then
            drNewRow("submittal_status_history_id") = submittal_status_history_id
        End If
        If submittal_id <> Nothing Then
            drNewRow("submittal_id") = submittal_id
        End If
        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If
        If status_date IsNot Nothing Then
            drNewRow("status_date") = status_date
        End If
        If user_id <> Nothing Then
            drNewRow("user_id") = user_id
        End If
        If status_id <> Nothing Then
            drNewRow("status_id") = status_id
        End If
        If is_system IsNot Nothing Then
            drNewRow("is_system") = is_system
        End If
        If temp_internal IsNot Nothing Then
            drNewRow("temp_internal") = temp_internal
        End If

            drNewRow.EndEdit()

            ' Rows.Add marks the row Added, which makes Update issue an INSERT through the
            ' builder's command.
            _ds_submittal_status_history.Tables(0).Rows.Add(drNewRow)
            _da_submittal_status_history.Update(_ds_submittal_status_history)

            Return True

        End Function

    ''' <summary>
    ''' Finds the entry whose submittal_status_history_id equals p_id and overwrites the columns
    ''' whose properties are set. Returns False when no entry matches.
    ''' </summary>
    Public Function Update_submittal_status_history(ByVal p_id As Guid) As Boolean

        _da_submittal_status_history = New SqlDataAdapter("SELECT * FROM submittal_status_history WHERE submittal_status_history_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_status_history = New DataSet()
        _da_submittal_status_history.Fill(_ds_submittal_status_history)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_status_history)

        If _ds_submittal_status_history.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        ' Editing the fetched row marks it Modified. The builder's UPDATE compares the original
        ' values, so a row changed in the database after Fill makes Update throw a
        ' DBConcurrencyException instead of returning False.
        Dim drNewRow As DataRow = _ds_submittal_status_history.Tables(0).Rows(0)

        drNewRow.BeginEdit()
        If submittal_status_history_id <> Nothing Then
            drNewRow("submittal_status_history_id") = submittal_status_history_id
        End If
        If submittal_id <> Nothing Then
            drNewRow("submittal_id") = submittal_id
        End If
        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If
        If status_date IsNot Nothing Then
            drNewRow("status_date") = status_date
        End If
        If user_id <> Nothing Then
            drNewRow("user_id") = user_id
        End If
        If status_id <> Nothing Then
            drNewRow("status_id") = status_id
        End If
        If is_system IsNot Nothing Then
            drNewRow("is_system") = is_system
        End If
        If temp_internal IsNot Nothing Then
            drNewRow("temp_internal") = temp_internal
        End If
        drNewRow.EndEdit()

        _da_submittal_status_history.Update(_ds_submittal_status_history)

        Return True

    End Function

    ''' <summary>
    ''' p_id is compared with submittal_id, not with the entry id, so this removes every history
    ''' entry of that submittal at once. Example: a submittal with three status entries loses all
    ''' three.
    ''' </summary>
    Public Function Delete_submittal_status_history(ByVal p_id As Guid) As Boolean

        Dim sSQL As String = "DELETE FROM submittal_status_history WHERE submittal_id = '" + p_id.ToString + "';"
        Dim oSQL As New SQLNative

        Return oSQL.ExecuteSql(sSQL, False)

    End Function

    ''' <summary>
    ''' Deletes only the entry with this id, and only if its is_system is 0. An entry with is_system
    ''' 1 or NULL is kept, since NULL = 0 is not true in SQL. Returns ExecuteSql's result.
    ''' </summary>
    Public Function Delete_submittal_status_history_Byissystem(ByVal p_id As Guid) As Boolean
        Dim sSQL As String = "DELETE FROM submittal_status_history WHERE submittal_status_history_id = '" + p_id.ToString + "' AND is_system=0;"
        Dim oSQL As New SQLNative
        Return oSQL.ExecuteSql(sSQL, False)
    End Function

End Class

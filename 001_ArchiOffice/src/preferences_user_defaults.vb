' Maps one row of preferences_user_defaults onto private fields and saves it through ADO.NET on
' the SqlConnection that the ASP.NET session holds under cnGlobal. The constructor clears every
' field; the caller assigns the properties to store and calls Insert_preferences_user_defaults for
' a new row or Update_preferences_user_defaults with the row's id. Each write copies only assigned
' fields into the DataRow, so an insert leaves the other columns DBNull and an update leaves them
' as stored. Delete_preferences_user_defaults removes a row by id through SQLNative.
Imports System.Web

Public Class preferences_user_defaults

    ''' <summary>
    ''' Recreated by each Insert or Update call and held only until the next one; the builder has to
    ''' stay attached to the adapter until Update has run.
    ''' </summary>
    Dim _ds_preferences_user_defaults As DataSet
    Dim _da_preferences_user_defaults As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Dim _preferences_user_default_id As Guid
    Dim _auto_assign_workgroup As Nullable(Of Integer)
    Dim _use_skype As Nullable(Of Integer)
    Dim _ol_client_id As Nullable(Of Integer)
    ''' <summary>
    ''' Double values are stored as Nullable so that an unassigned rate differs from 0.0; once the
    ''' Double property is assigned, even 0.0, the value is written.
    ''' </summary>
    Dim _dse_salary As Nullable(Of Double)
    Dim _dpe_salary As Nullable(Of Double)
    Dim _cost_rate As Nullable(Of Double)
    Dim _charge_rate As Nullable(Of Double)

    ''' <summary>
    ''' Clearing the fields first is what lets Insert and Update tell assigned fields from
    ''' unassigned ones.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property preferences_user_default_id() As Guid
        Get
            Return _preferences_user_default_id
        End Get
        Set(ByVal value As Guid)
            _preferences_user_default_id = value
        End Set
    End Property

    Public Property auto_assign_workgroup() As Integer
        Get
            Return _auto_assign_workgroup
        End Get
        Set(ByVal value As Integer)
            _auto_assign_workgroup = value
        End Set
    End Property

    Public Property use_skype() As Integer
        Get
            Return _use_skype
        End Get
        Set(ByVal value As Integer)
            _use_skype = value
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

    Public Property dse_salary() As Double
        Get
            Return _dse_salary
        End Get
        Set(ByVal value As Double)
            _dse_salary = value
        End Set
    End Property

    Public Property dpe_salary() As Double
        Get
            Return _dpe_salary
        End Get
        Set(ByVal value As Double)
            _dpe_salary = value
        End Set
    End Property

    Public Property cost_rate() As Double
        Get
            Return _cost_rate
        End Get
        Set(ByVal value As Double)
            _cost_rate = value
        End Set
    End Property

    Public Property charge_rate() As Double
        Get
            Return _charge_rate
        End Get
        Set(ByVal value As Double)
            _charge_rate = value
        End Set
    End Property

    ''' <summary>
    ''' Guid fields take their default value and Nullable fields lose their value, which the checks
    ''' in Insert and Update read as unassigned.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _preferences_user_default_id = Nothing
        _auto_assign_workgroup = Nothing
        _use_skype = Nothing
        _ol_client_id = Nothing
        _dse_salary = Nothing
        _dpe_salary = Nothing
        _cost_rate = Nothing
        _charge_rate = Nothing

    End Sub

    Public Function Insert_preferences_user_defaults() As Boolean

        ' WHERE 1=2 selects no rows; Fill still loads the column schema that NewRow and the
        ' command builder need.
        _da_preferences_user_defaults = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_user_defaults WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_preferences_user_defaults = New DataSet
        _da_preferences_user_defaults.Fill(_ds_preferences_user_defaults)
        ' The builder gives the adapter the InsertCommand that Update uses for the new row.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_user_defaults)

        Dim dataRowNew As DataRow = _ds_preferences_user_defaults.Tables(0).NewRow()
        dataRowNew.BeginEdit()

        ' Nothing for a Guid is its default value, so an unassigned id is left out of the row.
        If _preferences_user_default_id <> Nothing Then
            dataRowNew.Item("preferences_user_default_id") = _preferences_user_default_id
        End If

        If Not _auto_assign_workgroup Is Nothing Then
            dataRowNew.Item("auto_assign_workgroup") = _auto_assign_workgroup
        End If

        If Not _use_skype Is Nothing Then
            dataRowNew.Item("use_skype") = _use_skype
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowNew.Item("ol_client_id") = _ol_client_id
        End If

        ' Example: dse_salary = 0 gives the Nullable a value, so 0 is written; a salary never
        ' assigned stays DBNull.
        If Not _dse_salary Is Nothing Then
            dataRowNew.Item("dse_salary") = _dse_salary
        End If

        If Not _dpe_salary Is Nothing Then
            dataRowNew.Item("dpe_salary") = _dpe_salary
        End If

        If Not _cost_rate Is Nothing Then
            dataRowNew.Item("cost_rate") = _cost_rate
        End If

        If Not _charge_rate Is Nothing Then
            dataRowNew.Item("charge_rate") = _charge_rate
        End If

        dataRowNew.EndEdit()
        _ds_preferences_user_defaults.Tables(0).Rows.Add(dataRowNew)
        ' One INSERT for the Added row; an error surfaces as an exception, so True follows a
        ' successful write.
        _da_preferences_user_defaults.Update(_ds_preferences_user_defaults)
        Return True
    End Function

    Public Function Update_preferences_user_defaults(ByVal p_id As Guid) As Boolean
        ' The filter column is preferences_user_default_id, singular, matching the field name; the
        ' builder needs this table's primary key in the result to build the UPDATE.
        _da_preferences_user_defaults = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_user_defaults WHERE preferences_user_default_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_user_defaults = New DataSet
        _da_preferences_user_defaults.Fill(_ds_preferences_user_defaults)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_user_defaults)

        ' No row matches p_id: False and nothing is written.
        If _ds_preferences_user_defaults.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dataRowEdit As DataRow = _ds_preferences_user_defaults.Tables(0).Rows(0)
        dataRowEdit.BeginEdit()

        ' A set id field is written to the key column as well, so a Guid different from p_id gives
        ' the row a new key.
        If _preferences_user_default_id <> Nothing Then
            dataRowEdit.Item("preferences_user_default_id") = _preferences_user_default_id
        End If

        If Not _auto_assign_workgroup Is Nothing Then
            dataRowEdit.Item("auto_assign_workgroup") = _auto_assign_workgroup
        End If

        If Not _use_skype Is Nothing Then
            dataRowEdit.Item("use_skype") = _use_skype
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowEdit.Item("ol_client_id") = _ol_client_id
        End If

        If Not _dse_salary Is Nothing Then
            dataRowEdit.Item("dse_salary") = _dse_salary
        End If

        If Not _dpe_salary Is Nothing Then
            dataRowEdit.Item("dpe_salary") = _dpe_salary
        End If

        If Not _cost_rate Is Nothing Then
            dataRowEdit.Item("cost_rate") = _cost_rate
        End If

        If Not _charge_rate Is Nothing Then
            dataRowEdit.Item("charge_rate") = _charge_rate
        End If

        dataRowEdit.EndEdit()
        ' Columns not assigned keep their stored values. Example: with only charge_rate = 85.5
        ' set, cost_rate and both salaries remain as read.
        _da_preferences_user_defaults.Update(_ds_preferences_user_defaults)
        Return True
    End Function

    Public Function Delete_preferences_user_defaults(ByVal p_id As Guid) As Boolean
        Dim strSql As String = "DELETE FROM preferences_user_defaults WHERE preferences_user_default_id = '" & p_id.ToString & "';"
        Dim myNativeSql As New SQLNative
        ' Deletes by the singular id column; the returned value is whatever SQLNative.ExecuteSql
        ' reports.
        Return myNativeSql.ExecuteSql(strSql, False)
    End Function


End Class

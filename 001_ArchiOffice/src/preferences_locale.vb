' Maps one row of preferences_locale onto private fields and writes it through a DataSet, a
' SqlDataAdapter and a SqlCommandBuilder on the session connection stored as cnGlobal. Callers
' create the object, which clears all fields, assign the properties to store, then call
' Insert_preferences_locale or Update_preferences_locale; only assigned fields are copied into the
' DataRow. Insert also links the new locale row to a row of the preferences table for the client
' in session gs_ol_client, updating the first such row or creating one. Update and Delete touch
' only preferences_locale.
Imports System.Web

Public Class preferences_locale

    ''' <summary>
    ''' Recreated on every Insert or Update call; the builder must stay attached to the adapter
    ''' until that call's Update has run.
    ''' </summary>
    Dim _ds_preferences_locale As DataSet
    Dim _da_preferences_locale As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Dim _preferences_locale_id As Guid
    Dim _phone_number_format As String
    ''' <summary>
    ''' Nullable so that an unassigned value can be told apart from 0. The Integer, Double and Date
    ''' properties below convert to and from these fields, and any assignment marks the field as
    ''' set.
    ''' </summary>
    Dim _phone_number_split_extension As Nullable(Of Integer)
    Dim _currency_format As String
    Dim _date_format As String
    Dim _time_format As String
    Dim _test_phone_format As String
    Dim _test_currency_format As Nullable(Of Double)
    ''' <summary>
    ''' A set Date is copied as is; there is no check on its range before it reaches the column.
    ''' </summary>
    Dim _test_date_format As Nullable(Of Date)
    Dim _test_time_format_hours As Nullable(Of Integer)
    Dim _test_time_format_minutes As Nullable(Of Integer)
    Dim _ol_client_id As Nullable(Of Integer)

    ''' <summary>
    ''' Clears all fields, including those declared further down, so a fresh object writes only what
    ''' the caller assigns.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property preferences_locale_id() As Guid
        Get
            Return _preferences_locale_id
        End Get
        Set(ByVal value As Guid)
            _preferences_locale_id = value
        End Set
    End Property

    Public Property phone_number_format() As String
        Get
            Return _phone_number_format
        End Get
        Set(ByVal value As String)
            _phone_number_format = value
        End Set
    End Property

    Public Property phone_number_split_extension() As Integer
        Get
            Return _phone_number_split_extension
        End Get
        Set(ByVal value As Integer)
            _phone_number_split_extension = value
        End Set
    End Property

    Public Property currency_format() As String
        Get
            Return _currency_format
        End Get
        Set(ByVal value As String)
            _currency_format = value
        End Set
    End Property

    Public Property date_format() As String
        Get
            Return _date_format
        End Get
        Set(ByVal value As String)
            _date_format = value
        End Set
    End Property

    Public Property time_format() As String
        Get
            Return _time_format
        End Get
        Set(ByVal value As String)
            _time_format = value
        End Set
    End Property

    Public Property test_phone_format() As String
        Get
            Return _test_phone_format
        End Get
        Set(ByVal value As String)
            _test_phone_format = value
        End Set
    End Property

    Public Property test_currency_format() As Double
        Get
            Return _test_currency_format
        End Get
        Set(ByVal value As Double)
            _test_currency_format = value
        End Set
    End Property

    Public Property test_date_format() As Date
        Get
            Return _test_date_format
        End Get
        Set(ByVal value As Date)
            _test_date_format = value
        End Set
    End Property

    Public Property test_time_format_hours() As Integer
        Get
            Return _test_time_format_hours
        End Get
        Set(ByVal value As Integer)
            _test_time_format_hours = value
        End Set
    End Property

    Public Property test_time_format_minutes() As Integer
        Get
            Return _test_time_format_minutes
        End Get
        Set(ByVal value As Integer)
            _test_time_format_minutes = value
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

    ''' <summary>
    ''' These fields are handled exactly like the ones above: cleared by fpSetVariableToNothing and
    ''' copied by Insert and Update only when assigned.
    ''' </summary>
    Dim _contact_name_display_format As String
    Dim _test_first_name As String
    Dim _test_middle_initial As String
    Dim _test_last_name As String
    Dim _test_login_name As String
    Dim _currency_locale As String
    Dim _user_name_display_format As String
    ''' <summary>
    ''' Integer flags stored as Nullable; assigning 0 still writes 0, because only a field without a
    ''' value is skipped.
    ''' </summary>
    Dim _flag_use_no_phone_format As Nullable(Of Integer)
    Dim _flag_show_currency_to_right As Nullable(Of Integer)

    Public Property contact_name_display_format() As String
        Get
            Return _contact_name_display_format
        End Get
        Set(ByVal value As String)
            _contact_name_display_format = value
        End Set
    End Property

    Public Property test_first_name() As String
        Get
            Return _test_first_name
        End Get
        Set(ByVal value As String)
            _test_first_name = value
        End Set
    End Property

    Public Property test_middle_initial() As String
        Get
            Return _test_middle_initial
        End Get
        Set(ByVal value As String)
            _test_middle_initial = value
        End Set
    End Property

    Public Property test_last_name() As String
        Get
            Return _test_last_name
        End Get
        Set(ByVal value As String)
            _test_last_name = value
        End Set
    End Property

    Public Property test_login_name() As String
        Get
            Return _test_login_name
        End Get
        Set(ByVal value As String)
            _test_login_name = value
        End Set
    End Property

    Public Property currency_locale() As String
        Get
            Return _currency_locale
        End Get
        Set(ByVal value As String)
            _currency_locale = value
        End Set
    End Property

    Public Property user_name_display_format() As String
        Get
            Return _user_name_display_format
        End Get
        Set(ByVal value As String)
            _user_name_display_format = value
        End Set
    End Property

    Public Property flag_use_no_phone_format() As Integer
        Get
            Return _flag_use_no_phone_format
        End Get
        Set(ByVal value As Integer)
            _flag_use_no_phone_format = value
        End Set
    End Property

    Public Property flag_show_currency_to_right() As Integer
        Get
            Return _flag_show_currency_to_right
        End Get
        Set(ByVal value As Integer)
            _flag_show_currency_to_right = value
        End Set
    End Property

    ''' <summary>
    ''' Any field added to the class has to be reset here as well as copied in Insert and Update, or
    ''' a new object would not start cleared.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _preferences_locale_id = Nothing
        _phone_number_format = Nothing
        _phone_number_split_extension = Nothing
        _currency_format = Nothing
        _date_format = Nothing
        _time_format = Nothing
        _test_phone_format = Nothing
        _test_currency_format = Nothing
        _test_date_format = Nothing
        _test_time_format_hours = Nothing
        _test_time_format_minutes = Nothing
        _ol_client_id = Nothing
        _contact_name_display_format = Nothing
        _test_first_name = Nothing
        _test_middle_initial = Nothing
        _test_last_name = Nothing
        _test_login_name = Nothing
        _currency_locale = Nothing
        _user_name_display_format = Nothing
        _flag_use_no_phone_format = Nothing
        _flag_show_currency_to_right = Nothing

    End Sub

    Public Function Insert_preferences_locale() As Boolean

        '*** Add row to preferences_locale
        _da_preferences_locale = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_locale WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_preferences_locale = New DataSet
        ' The WHERE 1=2 query returns no rows, so Fill brings only the column schema; NewRow then
        ' has every column of preferences_locale, all DBNull until assigned.
        _da_preferences_locale.Fill(_ds_preferences_locale)
        ' Creating the builder gives the adapter an InsertCommand derived from the SELECT; Update
        ' below would have no command for the new row without it.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_locale)

        Dim dataRowNew As DataRow = _ds_preferences_locale.Tables(0).NewRow()
        dataRowNew.BeginEdit()

        ' A Guid compared with Nothing is compared with its default value, so an unassigned id is
        ' not copied into the row.
        If _preferences_locale_id <> Nothing Then
            dataRowNew.Item("preferences_locale_id") = _preferences_locale_id
        End If

        If Not _phone_number_format Is Nothing Then
            dataRowNew.Item("phone_number_format") = _phone_number_format
        End If

        ' Is Nothing on a Nullable is True only when it has no value. Example:
        ' phone_number_split_extension = 0 leaves HasValue True, so 0 is written.
        If Not _phone_number_split_extension Is Nothing Then
            dataRowNew.Item("phone_number_split_extension") = _phone_number_split_extension
        End If

        If Not _currency_format Is Nothing Then
            dataRowNew.Item("currency_format") = _currency_format
        End If

        If Not _date_format Is Nothing Then
            dataRowNew.Item("date_format") = _date_format
        End If

        If Not _time_format Is Nothing Then
            dataRowNew.Item("time_format") = _time_format
        End If

        If Not _test_phone_format Is Nothing Then
            dataRowNew.Item("test_phone_format") = _test_phone_format
        End If

        If Not _test_currency_format Is Nothing Then
            dataRowNew.Item("test_currency_format") = _test_currency_format
        End If

        If Not _test_date_format Is Nothing Then
            dataRowNew.Item("test_date_format") = _test_date_format
        End If

        If Not _test_time_format_hours Is Nothing Then
            dataRowNew.Item("test_time_format_hours") = _test_time_format_hours
        End If

        If Not _test_time_format_minutes Is Nothing Then
            dataRowNew.Item("test_time_format_minutes") = _test_time_format_minutes
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowNew.Item("ol_client_id") = _ol_client_id
        End If

        If Not _contact_name_display_format Is Nothing Then
            dataRowNew.Item("contact_name_display_format") = _contact_name_display_format
        End If

        If Not _test_first_name Is Nothing Then
            dataRowNew.Item("test_first_name") = _test_first_name
        End If

        If Not _test_middle_initial Is Nothing Then
            dataRowNew.Item("test_middle_initial") = _test_middle_initial
        End If

        If Not _test_last_name Is Nothing Then
            dataRowNew.Item("test_last_name") = _test_last_name
        End If

        If Not _test_login_name Is Nothing Then
            dataRowNew.Item("test_login_name") = _test_login_name
        End If

        If Not _currency_locale Is Nothing Then
            dataRowNew.Item("currency_locale") = _currency_locale
        End If

        If Not _user_name_display_format Is Nothing Then
            dataRowNew.Item("user_name_display_format") = _user_name_display_format
        End If

        If Not _flag_use_no_phone_format Is Nothing Then
            dataRowNew.Item("flag_use_no_phone_format") = _flag_use_no_phone_format
        End If

        If Not _flag_show_currency_to_right Is Nothing Then
            dataRowNew.Item("flag_show_currency_to_right") = _flag_show_currency_to_right
        End If

        dataRowNew.EndEdit()
        ' The row has to be added to the table before Update; a detached row is not sent to the
        ' database.
        _ds_preferences_locale.Tables(0).Rows.Add(dataRowNew)
        ' One INSERT is sent for the Added row. The preferences link below runs only after this
        ' returns, so an insert that fails with an exception also skips the link.
        _da_preferences_locale.Update(_ds_preferences_locale)

        '*** Insert parent preferences item for backwards campatibility
        Dim strSql As String = "SELECT TOP(1) pref_id FROM preferences WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        ' The scalar result replaces the query text in strSql and from here on holds the pref_id
        ' found for the session's client, or nothing when no row matched. The filter uses the
        ' session client gs_ol_client, not the ol_client_id field of this object.
        strSql = gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))

        Dim myPreferences As New preferences
        ' The link takes this object's id field, so the caller sets preferences_locale_id before
        ' Insert for the same Guid to be stored in both tables.
        myPreferences.preferences_locale_id = _preferences_locale_id

        ' A found pref_id is parsed as a Guid, and Guid.Parse throws FormatException on text that
        ' is not one; when no preferences row matched, a new one is created with a fresh Guid.
        If strSql <> "" Then
            myPreferences.Update_preferences(Guid.Parse(strSql))
        Else
            myPreferences.pref_id = Guid.NewGuid
            myPreferences.Insert_preferences()
        End If

        ' True only reports that no exception occurred; the results of the preferences update or
        ' insert are not checked.
        Return True
    End Function

    Public Function Update_preferences_locale(ByVal p_id As Guid) As Boolean
        ' The SqlCommandBuilder needs the table's primary key in this result to build an UPDATE.
        _da_preferences_locale = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_locale WHERE preferences_locale_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_locale = New DataSet
        _da_preferences_locale.Fill(_ds_preferences_locale)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_locale)

        ' No row has p_id: nothing is written and the caller gets False.
        If _ds_preferences_locale.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dataRowEdit As DataRow = _ds_preferences_locale.Tables(0).Rows(0)
        dataRowEdit.BeginEdit()

        ' When the id field is set it is written to the key column too, so a value different from
        ' p_id gives the row a new id.
        If _preferences_locale_id <> Nothing Then
            dataRowEdit.Item("preferences_locale_id") = _preferences_locale_id
        End If

        If Not _phone_number_format Is Nothing Then
            dataRowEdit.Item("phone_number_format") = _phone_number_format
        End If

        If Not _phone_number_split_extension Is Nothing Then
            dataRowEdit.Item("phone_number_split_extension") = _phone_number_split_extension
        End If

        If Not _currency_format Is Nothing Then
            dataRowEdit.Item("currency_format") = _currency_format
        End If

        If Not _date_format Is Nothing Then
            dataRowEdit.Item("date_format") = _date_format
        End If

        If Not _time_format Is Nothing Then
            dataRowEdit.Item("time_format") = _time_format
        End If

        If Not _test_phone_format Is Nothing Then
            dataRowEdit.Item("test_phone_format") = _test_phone_format
        End If

        If Not _test_currency_format Is Nothing Then
            dataRowEdit.Item("test_currency_format") = _test_currency_format
        End If

        If Not _test_date_format Is Nothing Then
            dataRowEdit.Item("test_date_format") = _test_date_format
        End If

        If Not _test_time_format_hours Is Nothing Then
            dataRowEdit.Item("test_time_format_hours") = _test_time_format_hours
        End If

        If Not _test_time_format_minutes Is Nothing Then
            dataRowEdit.Item("test_time_format_minutes") = _test_time_format_minutes
        End If

        If Not _ol_client_id Is Nothing Then
            dataRowEdit.Item("ol_client_id") = _ol_client_id
        End If

        If Not _contact_name_display_format Is Nothing Then
            dataRowEdit.Item("contact_name_display_format") = _contact_name_display_format
        End If

        If Not _test_first_name Is Nothing Then
            dataRowEdit.Item("test_first_name") = _test_first_name
        End If

        If Not _test_middle_initial Is Nothing Then
            dataRowEdit.Item("test_middle_initial") = _test_middle_initial
        End If

        If Not _test_last_name Is Nothing Then
            dataRowEdit.Item("test_last_name") = _test_last_name
        End If

        If Not _test_login_name Is Nothing Then
            dataRowEdit.Item("test_login_name") = _test_login_name
        End If

        If Not _currency_locale Is Nothing Then
            dataRowEdit.Item("currency_locale") = _currency_locale
        End If

        If Not _user_name_display_format Is Nothing Then
            dataRowEdit.Item("user_name_display_format") = _user_name_display_format
        End If

        If Not _flag_use_no_phone_format Is Nothing Then
            dataRowEdit.Item("flag_use_no_phone_format") = _flag_use_no_phone_format
        End If

        If Not _flag_show_currency_to_right Is Nothing Then
            dataRowEdit.Item("flag_show_currency_to_right") = _flag_show_currency_to_right
        End If

        dataRowEdit.EndEdit()
        ' Columns not assigned in this object keep the values just read from the row. Example:
        ' with only date_format set, the row changes date_format and every other column stays as
        ' stored; the preferences table is not touched here.
        _da_preferences_locale.Update(_ds_preferences_locale)
        Return True
    End Function

    Public Function Delete_preferences_locale(ByVal p_id As Guid) As Boolean
        Dim strSql As String = "DELETE FROM preferences_locale WHERE preferences_locale_id = '" & p_id.ToString & "';"
        Dim myNativeSql As New SQLNative
        ' Deletes only the locale row; a preferences row that refers to this id is left as it is.
        ' The result is whatever SQLNative.ExecuteSql returns.
        Return myNativeSql.ExecuteSql(strSql, False)
    End Function


End Class

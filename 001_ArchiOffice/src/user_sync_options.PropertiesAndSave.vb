' Carries one row of the user_sync_options table and saves it. A caller creates an instance, sets
' the properties to store, and calls Insert_user_sync_options for a new row or
' Update_user_sync_options with an existing user_sync_options_id. Both fetch through a
' SqlDataAdapter on the SqlConnection held in session under cnGlobal, copy only the fields that
' were set into a DataRow, and let a SqlCommandBuilder generate the INSERT or UPDATE.
' Delete_user_sync_options removes a row by key through SQLNative, and the shared delete in
' user_sync_options.vb uses none of these fields.
Imports System.Data.SqlClient
Imports System.Web


Partial Public Class user_sync_options

    ''' <summary>
    ''' Insert and Update rebuild these on each call, so no DataSet state carries from one save to
    ''' the next. The command builder is attached before the adapter's Update so that INSERT and
    ''' UPDATE commands exist.
    ''' </summary>
    Private _ds_user_sync_options As DataSet
    Private _da_user_sync_options As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

        ''' <summary>
        ''' This is the row key. Guid.Empty counts as not set, so Insert leaves the column DBNull
        ''' and Update keeps the stored key. Any other value is written, and on Update it replaces
        ''' the key of the row found by p_id.
        ''' </summary>
        Private _user_sync_options_id As Guid
        Public Property user_sync_options_id() As Guid
            Set(value As Guid)
                _user_sync_options_id = value
            End Set
            Get
                Return _user_sync_options_id
            End Get
        End Property

        ''' <summary>
        ''' String settings follow one rule: Nothing means not set and the column is left alone,
        ''' while any other value, an empty string included, is written.
        ''' </summary>
        Private _mac_contacts_client As String
        Public Property mac_contacts_client() As String
            Set(value As String)
                _mac_contacts_client = value
            End Set
            Get
                Return _mac_contacts_client
            End Get
        End Property

        Private _mac_events_client As String
        Public Property mac_events_client() As String
            Set(value As String)
                _mac_events_client = value
            End Set
            Get
                Return _mac_events_client
            End Get
        End Property

        Private _mac_tasks_client As String
        Public Property mac_tasks_client() As String
            Set(value As String)
                _mac_tasks_client = value
            End Set
            Get
                Return _mac_tasks_client
            End Get
        End Property


        ''' <summary>
        ''' Integer settings are stored as Integer? so a stored 0 differs from "not set". The public
        ''' property is a plain Integer, so it can never put NULL back into a column. Reading it
        ''' before it is set throws InvalidOperationException.
        ''' </summary>
        Private _email_show_new_message As Integer?
        Public Property email_show_new_message() As Integer
            Set(value As Integer)
                _email_show_new_message = value
            End Set
            Get
                Return _email_show_new_message.Value
            End Get
        End Property

        Private _email_signature As String
        Public Property email_signature() As String
            Set(value As String)
                _email_signature = value
            End Set
            Get
                Return _email_signature
            End Get
        End Property

        Private _email_signature_type As String
        Public Property email_signature_type() As String
            Set(value As String)
                _email_signature_type = value
            End Set
            Get
                Return _email_signature_type
            End Get
        End Property

        Private _outlook_folder As String
        Public Property outlook_folder() As String
            Set(value As String)
                _outlook_folder = value
            End Set
            Get
                Return _outlook_folder
            End Get
        End Property

        Private _personal_mail_folder As String
        Public Property personal_mail_folder() As String
            Set(value As String)
                _personal_mail_folder = value
            End Set
            Get
                Return _personal_mail_folder
            End Get
        End Property


        ''' <summary>
        ''' This class neither checks nor limits the flag values; it writes whatever integer was
        ''' set.
        ''' </summary>
        Private _sync_contacts_flag As Integer?
        Public Property sync_contacts_flag() As Integer
            Set(value As Integer)
                _sync_contacts_flag = value
            End Set
            Get
                Return _sync_contacts_flag.Value
            End Get
        End Property

        Private _sync_emails_flag As Integer?
        Public Property sync_emails_flag() As Integer
            Set(value As Integer)
                _sync_emails_flag = value
            End Set
            Get
                Return _sync_emails_flag.Value
            End Get
        End Property

        Private _sync_events_flag As Integer?
        Public Property sync_events_flag() As Integer
            Set(value As Integer)
                _sync_events_flag = value
            End Set
            Get
                Return _sync_events_flag.Value
            End Get
        End Property

        Private _sync_tasks_flag As Integer?
        Public Property sync_tasks_flag() As Integer
            Set(value As Integer)
                _sync_tasks_flag = value
            End Set
            Get
                Return _sync_tasks_flag.Value
            End Get
        End Property

        Private _use_sync_flag As Integer?
        Public Property use_sync_flag() As Integer
            Set(value As Integer)
                _use_sync_flag = value
            End Set
            Get
                Return _use_sync_flag.Value
            End Get
        End Property

        Private _ol_client_id As Integer?
        Public Property ol_client_id() As Integer
            Set(value As Integer)
                _ol_client_id = value
            End Set
            Get
                Return _ol_client_id.Value
            End Get
        End Property

        Private _email_default_type As String
        Public Property email_default_type() As String
            Set(value As String)
                _email_default_type = value
            End Set
            Get
                Return _email_default_type
            End Get
        End Property

        Private _mac_email_client As String
        Public Property mac_email_client() As String
            Set(value As String)
                _mac_email_client = value
            End Set
            Get
                Return _mac_email_client
            End Get
        End Property

        ''' <summary>
        ''' Written as given with no range check, so 0 or a negative number is stored unchanged.
        ''' </summary>
        Private _days_to_sync As Integer?
        Public Property days_to_sync() As Integer
            Set(value As Integer)
                _days_to_sync = value
            End Set
            Get
                Return _days_to_sync.Value
            End Get
        End Property

        Private _pc_client As String
        Public Property pc_client() As String
            Set(value As String)
                _pc_client = value
            End Set
            Get
                Return _pc_client
            End Get
        End Property

        Private _sync_folder As String
        Public Property sync_folder() As String
            Set(value As String)
                _sync_folder = value
            End Set
            Get
                Return _sync_folder
            End Get
        End Property

        ''' <summary>
        ''' A nullable DateTime with the same not-set rule as the integer fields. Insert and Update
        ''' write it only after the setter has run, and the getter throws while it has no value.
        ''' </summary>
        Private _last_sync_contacts As DateTime?
        Public Property last_sync_contacts() As DateTime
            Set(value As DateTime)
                _last_sync_contacts = value
            End Set
            Get
                Return _last_sync_contacts.Value
            End Get
        End Property

        Private _last_sync_events As DateTime?
        Public Property last_sync_events() As DateTime
            Set(value As DateTime)
                _last_sync_events = value
            End Set
            Get
                Return _last_sync_events.Value
            End Get
        End Property

        Private _last_sync_emails As DateTime?
        Public Property last_sync_emails() As DateTime
            Set(value As DateTime)
                _last_sync_emails = value
            End Set
            Get
                Return _last_sync_emails.Value
            End Get
        End Property

        Private _flag_attachments_orig As Integer?
        Public Property flag_attachments_orig() As Integer
            Set(value As Integer)
                _flag_attachments_orig = value
            End Set
            Get
                Return _flag_attachments_orig.Value
            End Get
        End Property

        Private _flag_attachments_encoded As Integer?
        Public Property flag_attachments_encoded() As Integer
            Set(value As Integer)
                _flag_attachments_encoded = value
            End Set
            Get
                Return _flag_attachments_encoded.Value
            End Get
        End Property

        ''' <summary>
        ''' Guid.Empty counts as not set, so Insert leaves user_id DBNull unless a non-empty Guid is
        ''' assigned.
        ''' </summary>
        Private _user_id As Guid
        Public Property user_id() As Guid
            Set(value As Guid)
                _user_id = value
            End Set
            Get
                Return _user_id
            End Get
        End Property

        Private _qblinkid As String
        Public Property qblinkid() As String
            Set(value As String)
                _qblinkid = value
            End Set
            Get
                Return _qblinkid
            End Get
        End Property

        Private _flag_upload_attachment_on_server As Integer?
        Public Property flag_upload_attachment_on_server() As Integer
            Set(value As Integer)
                _flag_upload_attachment_on_server = value
            End Set
            Get
                Return _flag_upload_attachment_on_server.Value
            End Get
        End Property

        ''' <summary>
        ''' Fields keep the same order here, in the reset and in both save methods. A new column
        ''' needs a field, a property, a reset line and a copy block in both Insert and Update.
        ''' </summary>
        Private _flag_auto_sync_emails As Integer?
        Public Property flag_auto_sync_emails() As Integer
            Set(value As Integer)
                _flag_auto_sync_emails = value
            End Set
            Get
                Return _flag_auto_sync_emails.Value
            End Get
        End Property


    ''' <summary>
    ''' Sets the not-set state the save methods test for: Guid.Empty for the two Guids, Nothing for
    ''' the strings, and no value for every nullable. Only the constructor calls it, so values set
    ''' for one save remain for the next save on the same instance.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _user_sync_options_id = Nothing
        _mac_contacts_client = Nothing
        _mac_events_client = Nothing
        _mac_tasks_client = Nothing
        _email_show_new_message = Nothing
        _email_signature = Nothing
        _email_signature_type = Nothing
        _outlook_folder = Nothing
        _personal_mail_folder = Nothing
        _sync_contacts_flag = Nothing
        _sync_emails_flag = Nothing
        _sync_events_flag = Nothing
        _sync_tasks_flag = Nothing
        _use_sync_flag = Nothing
        _ol_client_id = Nothing
        _email_default_type = Nothing
        _mac_email_client = Nothing
        _days_to_sync = Nothing
        _pc_client = Nothing
        _sync_folder = Nothing
        _last_sync_contacts = Nothing
        _last_sync_events = Nothing
        _last_sync_emails = Nothing
        _flag_attachments_orig = Nothing
        _flag_attachments_encoded = Nothing
        _user_id = Nothing
        _qblinkid = Nothing
        _flag_upload_attachment_on_server = Nothing
        _flag_auto_sync_emails = Nothing
    End Sub

    Public Function Insert_user_sync_options() As Boolean
        ' WHERE 1=2 matches no row, so Fill only builds the DataTable's columns from
        ' user_sync_options; NewRow and the command builder both need those columns.
        _da_user_sync_options = New SqlDataAdapter("SELECT * FROM user_sync_options WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_sync_options = New DataSet()
        _da_user_sync_options.Fill(_ds_user_sync_options)
        ' Must come after Fill and before Update, because the builder takes the adapter's SELECT
        ' to derive the INSERT it supplies during Update.
        _cmdBuilder = New SqlCommandBuilder(_da_user_sync_options)
        Dim objRow As DataRow
        ' NewRow gives a detached row whose columns start as DBNull, since Fill loaded no default
        ' values.
        objRow = _ds_user_sync_options.Tables(0).NewRow
        objRow.BeginEdit()
        ' Each block copies one field only if it was set. Assigning an Integer? or DateTime? that
        ' has a value stores the plain value, so days_to_sync = 30 puts 30 in the column. Unset
        ' fields stay DBNull in the row.
        If _user_sync_options_id <> Nothing Then
            objRow("user_sync_options_id") = _user_sync_options_id
        End If
        If _mac_contacts_client IsNot Nothing Then
            objRow("mac_contacts_client") = _mac_contacts_client
        End If
        If _mac_events_client IsNot Nothing Then
            objRow("mac_events_client") = _mac_events_client
        End If
        If _mac_tasks_client IsNot Nothing Then
            objRow("mac_tasks_client") = _mac_tasks_client
        End If
        If _email_show_new_message.HasValue Then
            objRow("email_show_new_message") = _email_show_new_message
        End If
        If _email_signature IsNot Nothing Then
            objRow("email_signature") = _email_signature
        End If
        If _email_signature_type IsNot Nothing Then
            objRow("email_signature_type") = _email_signature_type
        End If
        If _outlook_folder IsNot Nothing Then
            objRow("outlook_folder") = _outlook_folder
        End If
        If _personal_mail_folder IsNot Nothing Then
            objRow("personal_mail_folder") = _personal_mail_folder
        End If
        If _sync_contacts_flag.HasValue Then
            objRow("sync_contacts_flag") = _sync_contacts_flag
        End If
        If _sync_emails_flag.HasValue Then
            objRow("sync_emails_flag") = _sync_emails_flag
        End If
        If _sync_events_flag.HasValue Then
            objRow("sync_events_flag") = _sync_events_flag
        End If
        If _sync_tasks_flag.HasValue Then
            objRow("sync_tasks_flag") = _sync_tasks_flag
        End If
        If _use_sync_flag.HasValue Then
            objRow("use_sync_flag") = _use_sync_flag
        End If
        If _ol_client_id.HasValue Then
            objRow("ol_client_id") = _ol_client_id
        End If
        If _email_default_type IsNot Nothing Then
            objRow("email_default_type") = _email_default_type
        End If
        If _mac_email_client IsNot Nothing Then
            objRow("mac_email_client") = _mac_email_client
        End If
        If _days_to_sync.HasValue Then
            objRow("days_to_sync") = _days_to_sync
        End If
        If _pc_client IsNot Nothing Then
            objRow("pc_client") = _pc_client
        End If
        If _sync_folder IsNot Nothing Then
            objRow("sync_folder") = _sync_folder
        End If
        ' The three DateTime? fields go into the row exactly as they were set.
        If _last_sync_contacts.HasValue Then
            objRow("last_sync_contacts") = _last_sync_contacts
        End If
        If _last_sync_events.HasValue Then
            objRow("last_sync_events") = _last_sync_events
        End If
        If _last_sync_emails.HasValue Then
            objRow("last_sync_emails") = _last_sync_emails
        End If
        If _flag_attachments_orig.HasValue Then
            objRow("flag_attachments_orig") = _flag_attachments_orig
        End If
        If _flag_attachments_encoded.HasValue Then
            objRow("flag_attachments_encoded") = _flag_attachments_encoded
        End If
        ' user_id is a value type, so this test compares it with Guid.Empty rather than checking
        ' for a null reference.
        If _user_id <> Nothing Then
            objRow("user_id") = _user_id
        End If
        If _qblinkid IsNot Nothing Then
            objRow("qblinkid") = _qblinkid
        End If
        If _flag_upload_attachment_on_server.HasValue Then
            objRow("flag_upload_attachment_on_server") = _flag_upload_attachment_on_server
        End If
        If _flag_auto_sync_emails.HasValue Then
            objRow("flag_auto_sync_emails") = _flag_auto_sync_emails
        End If
        ' EndEdit closes the edit opened by BeginEdit, committing the values to the row before it
        ' is added.
        objRow.EndEdit()
        ' Adding the row puts it in the Added state. Update sends only rows in a changed state, so
        ' without this step nothing would be saved.
        _ds_user_sync_options.Tables(0).Rows.Add(objRow)
        ' Update opens the session connection if it is closed and closes it again afterwards. A
        ' database error surfaces as an exception, so True is returned only after the row was
        ' sent.
        _da_user_sync_options.Update(_ds_user_sync_options)
        Return True
    End Function

    Public Function Update_user_sync_options(ByVal p_id As System.Guid) As Boolean
        ' Loads the one row to edit by its key, written into the SELECT in the Guid's standard
        ' hyphenated string form.
        _da_user_sync_options = New SqlDataAdapter("SELECT * FROM user_sync_options WHERE user_sync_options_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_sync_options = New DataSet()
        _da_user_sync_options.Fill(_ds_user_sync_options)
        _cmdBuilder = New SqlCommandBuilder(_da_user_sync_options)
        ' No match returns False and leaves the database untouched. This method never creates a
        ' row, so new keys go through Insert.
        If _ds_user_sync_options.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim objRow As DataRow
        objRow = _ds_user_sync_options.Tables(0).Rows(0)
        objRow.BeginEdit()
        ' These are the same copy blocks as Insert, but on a loaded row: a set field replaces the
        ' stored value and an unset one keeps it. For example, setting only sync_folder and
        ' calling Update changes that one column, and every other column keeps what the database
        ' had.
        If _user_sync_options_id <> Nothing Then
            objRow("user_sync_options_id") = _user_sync_options_id
        End If
        If _mac_contacts_client IsNot Nothing Then
            objRow("mac_contacts_client") = _mac_contacts_client
        End If
        If _mac_events_client IsNot Nothing Then
            objRow("mac_events_client") = _mac_events_client
        End If
        If _mac_tasks_client IsNot Nothing Then
            objRow("mac_tasks_client") = _mac_tasks_client
        End If
        If _email_show_new_message.HasValue Then
            objRow("email_show_new_message") = _email_show_new_message
        End If
        If _email_signature IsNot Nothing Then
            objRow("email_signature") = _email_signature
        End If
        If _email_signature_type IsNot Nothing Then
            objRow("email_signature_type") = _email_signature_type
        End If
        If _outlook_folder IsNot Nothing Then
            objRow("outlook_folder") = _outlook_folder
        End If
        If _personal_mail_folder IsNot Nothing Then
            objRow("personal_mail_folder") = _personal_mail_folder
        End If
        If _sync_contacts_flag.HasValue Then
            objRow("sync_contacts_flag") = _sync_contacts_flag
        End If
        If _sync_emails_flag.HasValue Then
            objRow("sync_emails_flag") = _sync_emails_flag
        End If
        If _sync_events_flag.HasValue Then
            objRow("sync_events_flag") = _sync_events_flag
        End If
        If _sync_tasks_flag.HasValue Then
            objRow("sync_tasks_flag") = _sync_tasks_flag
        End If
        If _use_sync_flag.HasValue Then
            objRow("use_sync_flag") = _use_sync_flag
        End If
        If _ol_client_id.HasValue Then
            objRow("ol_client_id") = _ol_client_id
        End If
        If _email_default_type IsNot Nothing Then
            objRow("email_default_type") = _email_default_type
        End If
        If _mac_email_client IsNot Nothing Then
            objRow("mac_email_client") = _mac_email_client
        End If
        If _days_to_sync.HasValue Then
            objRow("days_to_sync") = _days_to_sync
        End If
        If _pc_client IsNot Nothing Then
            objRow("pc_client") = _pc_client
        End If
        If _sync_folder IsNot Nothing Then
            objRow("sync_folder") = _sync_folder
        End If
        If _last_sync_contacts.HasValue Then
            objRow("last_sync_contacts") = _last_sync_contacts
        End If
        If _last_sync_events.HasValue Then
            objRow("last_sync_events") = _last_sync_events
        End If
        If _last_sync_emails.HasValue Then
            objRow("last_sync_emails") = _last_sync_emails
        End If
        If _flag_attachments_orig.HasValue Then
            objRow("flag_attachments_orig") = _flag_attachments_orig
        End If
        If _flag_attachments_encoded.HasValue Then
            objRow("flag_attachments_encoded") = _flag_attachments_encoded
        End If
        If _user_id <> Nothing Then
            objRow("user_id") = _user_id
        End If
        If _qblinkid IsNot Nothing Then
            objRow("qblinkid") = _qblinkid
        End If
        If _flag_upload_attachment_on_server.HasValue Then
            objRow("flag_upload_attachment_on_server") = _flag_upload_attachment_on_server
        End If
        If _flag_auto_sync_emails.HasValue Then
            objRow("flag_auto_sync_emails") = _flag_auto_sync_emails
        End If
        ' After EndEdit the row is in the Modified state, which makes Update issue the builder's
        ' UPDATE. The builder needs key column information from SELECT *, so the table must have a
        ' primary key or unique column.
        objRow.EndEdit()
        ' Returns True once Update finishes without an exception; a failed write raises an
        ' exception instead of returning False.
        _da_user_sync_options.Update(_ds_user_sync_options)
        Return True
    End Function

    Public Function Delete_user_sync_options(ByVal p_id As System.Guid) As Boolean
        Dim strSql As String
        Dim iNumRows As Integer
        ' The key is written into the statement as its Guid string, so only the row with exactly
        ' this key is removed.
        strSql = "DELETE FROM user_sync_options WHERE user_sync_options_id = '" & p_id.ToString & "';"
        Dim objSql As New SQLNative()
        iNumRows = objSql.ExecuteSql(strSql, False)
        objSql = Nothing
        ' Returns False only when ExecuteSql returns 0; every other value returns True.
        If (iNumRows = 0) Then
            Return False
        End If
        Return True
    End Function

End Class

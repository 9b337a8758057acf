''' <summary>
''' Holds one row of the contact_misc table in memory and moves it to and from the database through
''' SQLNative. The id constructor runs a parameterized SELECT and hands the row to LoadFromReader,
''' which fills the fields by column position. The insert and update methods read every property
''' back out as named parameters, and both rely on contacts_misc_id being set first because it is
''' the row key. String fields start as String.Empty, so NULL columns leave them blank rather than
''' Nothing.
''' </summary>
Public Class ContactMiscellaneousDetails
    Private _contacts_misc_id As Guid
    Private _field_name As String = String.Empty
    Private _field_value As String = String.Empty
    Private _sort_order As Integer
    Private _shuffle As Integer
    Private _image As String = String.Empty
    Private _ol_client_id As Integer
    Private _contact_id As Guid
    Private _notes_secure As String = String.Empty

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads the row whose key equals id, or throws ApplicationException if there is none, so a
    ''' caller never gets a half-filled object from this constructor. Only the first row read is
    ''' used.
    ''' </summary>
    Public Sub New(ByVal id As Guid)
        Dim sql As New SQLNative
        sql.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, id)
        Dim reader As SqlClient.SqlDataReader = sql.ExecuteSqlReader("SELECT * FROM contact_misc WHERE contacts_misc_id = @contacts_misc_id")
        If reader.Read Then
            LoadFromReader(reader)
            reader.Close()
        Else
            ' The reader is closed before throwing so the failed lookup does not leave it open.
            If Not reader.IsClosed Then reader.Close()
            Throw New ApplicationException("Miscellaneous Details do not exist.")
        End If
    End Sub

    Public Property contacts_misc_id() As Guid
        Get
            Return _contacts_misc_id
        End Get
        Set(ByVal Value As Guid)
            _contacts_misc_id = Value
        End Set
    End Property

    Public Property image() As String
        Get
            Return _image
        End Get
        Set(ByVal Value As String)
            _image = Value
        End Set
    End Property

    Public Property field_name() As String
        Get
            Return _field_name
        End Get
        Set(ByVal Value As String)
            _field_name = Value
        End Set
    End Property

    Public Property field_value() As String
        Get
            Return _field_value
        End Get
        Set(ByVal Value As String)
            _field_value = Value
        End Set
    End Property

    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property

    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
        End Set
    End Property

    Public Property notes_secure() As String
        Get
            ' The getter cuts the stored text to its first 5000 characters while the field keeps
            ' the full value. Insert and update read through this property, so they never send
            ' more than that. For example, a 6000-character value is saved as its first 5000
            ' characters.
            Return Left(_notes_secure, 5000)
        End Get
        Set(ByVal Value As String)
            _notes_secure = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads columns by ordinal 0 to 8, so it depends on SELECT * returning them in this order. A
    ''' DBNull column is skipped, leaving that field at its current value, which is empty, zero or
    ''' Guid.Empty on a new object. The caller must already have called Read so the reader sits on a
    ''' row. A null or closed reader leaves the object unchanged.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlClient.SqlDataReader)
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            If Not reader.IsDBNull(0) Then _contacts_misc_id = reader.GetGuid(0)
            If Not reader.IsDBNull(1) Then _field_name = reader.GetString(1)
            If Not reader.IsDBNull(2) Then _field_value = reader.GetString(2)
            If Not reader.IsDBNull(3) Then _sort_order = reader.GetInt32(3)
            If Not reader.IsDBNull(4) Then _shuffle = reader.GetInt32(4)
            If Not reader.IsDBNull(5) Then _image = reader.GetString(5)
            If Not reader.IsDBNull(6) Then _ol_client_id = reader.GetInt32(6)
            If Not reader.IsDBNull(7) Then _contact_id = reader.GetGuid(7)
            If Not reader.IsDBNull(8) Then _notes_secure = reader.GetString(8)
        End If
    End Sub

    Public Sub InsertMiscellaneousDetails()
        Dim data_access As New SQLNative
        Dim updatestring As New System.Text.StringBuilder
        data_access.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, contacts_misc_id)
        updatestring.Append("@contacts_misc_id")
        data_access.AddParameter("@field_name", SqlDbType.NVarChar, field_name)
        updatestring.Append(", @field_name")
        data_access.AddParameter("@field_value", SqlDbType.NVarChar, field_value)
        updatestring.Append(", @field_value")
        data_access.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        updatestring.Append(", @sort_order")
        data_access.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        updatestring.Append(", @shuffle")
        data_access.AddParameter("@image", SqlDbType.NText, image)
        updatestring.Append(", @image")
        data_access.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        updatestring.Append(", @ol_client_id")
        data_access.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        updatestring.Append(", @contact_id")
        data_access.AddParameter("@notes_secure", SqlDbType.NVarChar, notes_secure)
        updatestring.Append(", @notes_secure")

        ' Stripping "@" gives the column list. For example, "@contacts_misc_id, @field_name"
        ' becomes "contacts_misc_id, field_name", while the unchanged string fills VALUES in the
        ' same order.
        Dim SqlString As String = String.Format("Insert Into contact_misc ({0}) Values ({1})", updatestring.ToString.Replace("@", ""), updatestring.ToString)
        data_access.ExecuteSql(SqlString, True)
    End Sub

    ''' <summary>
    ''' Writes every column, matching on the current contacts_misc_id. The key is assigned its own
    ''' value, so this cannot move a row to a new key. If no row has that key, the UPDATE changes
    ''' nothing.
    ''' </summary>
    Public Sub UpdateMiscellaneousDetails()
        Dim data_access As New SQLNative
        Dim updatestring As New System.Text.StringBuilder

        data_access.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, contacts_misc_id)
        updatestring.Append("contacts_misc_id = @contacts_misc_id")
        data_access.AddParameter("@field_name", SqlDbType.NVarChar, field_name)
        updatestring.Append(", field_name = @field_name")
        data_access.AddParameter("@field_value", SqlDbType.NVarChar, field_value)
        updatestring.Append(", field_value = @field_value")
        data_access.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        updatestring.Append(", sort_order = @sort_order")
        data_access.AddParameter("@image", SqlDbType.NText, image)
        updatestring.Append(", image = @image")
        data_access.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        updatestring.Append(", shuffle = @shuffle")
        data_access.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        updatestring.Append(", ol_client_id = @ol_client_id")
        data_access.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        updatestring.Append(", contact_id = @contact_id")
        data_access.AddParameter("@notes_secure", SqlDbType.NVarChar, notes_secure)
        updatestring.Append(", notes_secure = @notes_secure")
        Dim SqlString As String = String.Format("Update contact_misc Set {0} Where contacts_misc_id = @contacts_misc_id", updatestring.ToString)
        data_access.ExecuteSql(SqlString, True)
    End Sub

    ''' <summary>
    ''' Uses only the id argument, not this object's contacts_misc_id, so it removes whichever row
    ''' has that key. An id with no row deletes nothing.
    ''' </summary>
    Public Sub DeleteMiscellaneousDetails(ByVal id As Guid)
        Dim sql As New SQLNative
        sql.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, id)
        sql.ExecuteSql("Delete FROM contact_misc WHERE contacts_misc_id = @contacts_misc_id", True)
    End Sub
End Class

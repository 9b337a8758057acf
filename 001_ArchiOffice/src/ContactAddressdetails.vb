Imports System.Data.SqlClient
''' <summary>
''' One address tab of a contact (table address), written by the contact, user and sync pages.
''' The address table has no create_date, created_by_id, modified_by_id or qblinkid column, so
''' those properties are kept on the object only.
''' </summary>
Public Class ContactAddressdetails
    ''' <summary>
    ''' Key of the row in the address table; the single-row constructor, UpdateAddressDetails and
    ''' the flag lookups in ContactEdit all find the row through it.
    ''' </summary>
    Private _address_id As Guid
    ''' <summary>
    ''' Owning contact; together with _tab_number it picks the row that the flag setters change.
    ''' </summary>
    Private _contact_id As Guid
    Private _ol_client_id As Integer
    Private _company_name As String = String.Empty
    Private _salutation As String = String.Empty
    Private _first_name As String = String.Empty
    Private _middle_initial As String = String.Empty
    Private _last_name As String = String.Empty
    Private _address1 As String = String.Empty
    Private _address2 As String = String.Empty
    Private _city As String = String.Empty
    Private _state As String = String.Empty
    Private _zip As String = String.Empty
    Private _country As String = String.Empty
    Private _tab_name As String = String.Empty
    ''' <summary>
    ''' Position of the tab among the contact's tabs. ContactEdit numbers new contacts' tabs by rank
    ''' from 1, and numbers added tabs as the highest number plus one.
    ''' </summary>
    Private _tab_number As Integer
    ''' <summary>
    ''' The four flags are read as checked only when they equal 1. A new object holds 0, so a
    ''' freshly inserted tab starts with every flag off.
    ''' </summary>
    Private _billing_flag As Integer
    Private _directory_flag As Integer
    Private _mailing_flag As Integer
    Private _sync_flag As Integer
    Private _qblinkid As String = String.Empty
    Private _create_date As Date
    ''' <summary>
    ''' Left as Date's default (Nothing) until set; lf_AddParameters turns that default into NULL.
    ''' </summary>
    Private _modify_date As Date
    Private _created_by_id As Guid
    Private _modified_by_id As Guid
    Public Property address_id() As Guid
        Get
            Return _address_id
        End Get
        Set(ByVal value As Guid)
            _address_id = value
        End Set
    End Property
    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal value As Guid)
            _contact_id = value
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
    Public Property company_name() As String
        Get
            Return _company_name
        End Get
        Set(ByVal value As String)
            _company_name = value
        End Set
    End Property
    Public Property salutation() As String
        Get
            Return _salutation
        End Get
        Set(ByVal value As String)
            _salutation = value
        End Set
    End Property
    Public Property first_name() As String
        Get
            Return _first_name
        End Get
        Set(ByVal value As String)
            _first_name = value
        End Set
    End Property
    Public Property middle_initial() As String
        Get
            Return _middle_initial
        End Get
        Set(ByVal value As String)
            _middle_initial = value
        End Set
    End Property
    Public Property last_name() As String
        Get
            Return _last_name
        End Get
        Set(ByVal value As String)
            _last_name = value
        End Set
    End Property
    Public Property address1() As String
        Get
            Return _address1
        End Get
        Set(ByVal value As String)
            _address1 = value
        End Set
    End Property
    Public Property address2() As String
        Get
            Return _address2
        End Get
        Set(ByVal value As String)
            _address2 = value
        End Set
    End Property
    Public Property city() As String
        Get
            Return _city
        End Get
        Set(ByVal value As String)
            _city = value
        End Set
    End Property
    Public Property state() As String
        Get
            Return _state
        End Get
        Set(ByVal value As String)
            _state = value
        End Set
    End Property
    Public Property zip() As String
        Get
            Return _zip
        End Get
        Set(ByVal value As String)
            _zip = value
        End Set
    End Property
    Public Property country() As String
        Get
            Return _country
        End Get
        Set(ByVal value As String)
            _country = value
        End Set
    End Property
    Public Property tab_name() As String
        Get
            Return _tab_name
        End Get
        Set(ByVal value As String)
            _tab_name = value
        End Set
    End Property
    Public Property tab_number() As Integer
        Get
            Return _tab_number
        End Get
        Set(ByVal value As Integer)
            _tab_number = value
        End Set
    End Property
    Public Property billing_flag() As Integer
        Get
            Return _billing_flag
        End Get
        Set(ByVal value As Integer)
            _billing_flag = value
        End Set
    End Property
    Public Property directory_flag() As Integer
        Get
            Return _directory_flag
        End Get
        Set(ByVal value As Integer)
            _directory_flag = value
        End Set
    End Property
    Public Property mailing_flag() As Integer
        Get
            Return _mailing_flag
        End Get
        Set(ByVal value As Integer)
            _mailing_flag = value
        End Set
    End Property
    Public Property sync_flag() As Integer
        Get
            Return _sync_flag
        End Get
        Set(ByVal value As Integer)
            _sync_flag = value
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
        Set(ByVal value As Guid)
            _created_by_id = value
        End Set
    End Property
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As Guid)
            _modified_by_id = value
        End Set
    End Property
    ''' <summary>
    ''' Empty object for building a new row; every field keeps its initializer until a caller sets
    ''' it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Loads one address by its key and throws ApplicationException when no row matches.
    ''' </summary>
    Public Sub New(ByVal id As Guid)
        Dim sql As New SQLNative
        ' The key is passed as a typed parameter, not spliced into the SQL text.
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, id)
        Dim reader As SqlDataReader = sql.ExecuteSqlReader("SELECT * FROM address WHERE address_id = @address_id")
        ' Only the first row is read; when address_id matches nothing, the else branch closes the
        ' reader and throws.
        If reader.Read Then
            LoadFromReader(reader)
            reader.Close()
        Else
            If Not reader.IsClosed Then
                reader.Close()
            End If
            Throw New ApplicationException("address does not exist.")
        End If
    End Sub
    ''' <summary>
    ''' Reads the columns by name; a NULL column leaves the field as it was.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)
        ' A Nothing or already closed reader is ignored, so the object keeps whatever values it
        ' had.
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            For i As Integer = 0 To reader.FieldCount - 1
                ' Skipping NULLs leaves a string field as String.Empty, a number as 0 and a Guid
                ' as Guid.Empty, rather than failing on DBNull.
                If reader.IsDBNull(i) Then Continue For
                Dim v As Object = reader.GetValue(i)
                ' Names are matched in lower case, so the column's casing in the database does not
                ' matter. Columns not named here are passed over.
                Select Case reader.GetName(i).ToLower
                    ' Each assignment converts the boxed value to the field's type at run time; a
                    ' value that does not convert throws out of the constructor.
                    Case "address_id" : _address_id = v
                    Case "contact_id" : _contact_id = v
                    Case "ol_client_id" : _ol_client_id = v
                    Case "company_name" : _company_name = v
                    Case "salutation" : _salutation = v
                    Case "first_name" : _first_name = v
                    Case "middle_initial" : _middle_initial = v
                    Case "last_name" : _last_name = v
                    Case "address1" : _address1 = v
                    Case "address2" : _address2 = v
                    Case "city" : _city = v
                    Case "state" : _state = v
                    Case "zip" : _zip = v
                    Case "country" : _country = v
                    Case "tab_name" : _tab_name = v
                    Case "tab_number" : _tab_number = v
                    Case "billing_flag" : _billing_flag = v
                    Case "directory_flag" : _directory_flag = v
                    Case "mailing_flag" : _mailing_flag = v
                    Case "sync_flag" : _sync_flag = v
                    Case "qblinkid" : _qblinkid = v
                    Case "create_date" : _create_date = v
                    Case "modify_date" : _modify_date = v
                    Case "created_by_id" : _created_by_id = v
                    Case "modified_by_id" : _modified_by_id = v
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds the parameters for both the insert and the update, so the two statements can share one
    ''' parameter set. The update leaves the four flag parameters unused.
    ''' </summary>
    Private Sub lf_AddParameters(ByVal sql As SQLNative)
        ' Every value comes from the properties, so a field the caller never set goes out as its
        ' default: an empty string, 0 or Guid.Empty.
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, address_id)
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sql.AddParameter("@company_name", SqlDbType.VarChar, company_name)
        sql.AddParameter("@salutation", SqlDbType.NVarChar, salutation)
        sql.AddParameter("@first_name", SqlDbType.NVarChar, first_name)
        sql.AddParameter("@middle_initial", SqlDbType.NVarChar, middle_initial)
        sql.AddParameter("@last_name", SqlDbType.NVarChar, last_name)
        sql.AddParameter("@address1", SqlDbType.NVarChar, address1)
        sql.AddParameter("@address2", SqlDbType.NVarChar, address2)
        sql.AddParameter("@city", SqlDbType.NVarChar, city)
        sql.AddParameter("@state", SqlDbType.NVarChar, state)
        sql.AddParameter("@zip", SqlDbType.NVarChar, zip)
        sql.AddParameter("@country", SqlDbType.NVarChar, country)
        sql.AddParameter("@tab_name", SqlDbType.NVarChar, tab_name)
        sql.AddParameter("@tab_number", SqlDbType.Int, tab_number)
        sql.AddParameter("@billing_flag", SqlDbType.Int, billing_flag)
        sql.AddParameter("@directory_flag", SqlDbType.Int, directory_flag)
        sql.AddParameter("@mailing_flag", SqlDbType.Int, mailing_flag)
        sql.AddParameter("@sync_flag", SqlDbType.Int, sync_flag)
        ' An unset date is written as NULL rather than as 1 January of year 1.
        sql.AddParameter("@modify_date", SqlDbType.DateTime, If(modify_date = Nothing, DBNull.Value, CObj(modify_date)))
    End Sub
    ''' <summary>
    ''' The key comes from address_id as set by the caller and is not generated here.
    ''' </summary>
    Public Sub InsertAddressDetails()
        ' No key is made here. A caller that leaves address_id unset inserts Guid.Empty, which the
        ' following insert of an unset key would collide with.
        Dim sql As New SQLNative
        ' All parameters are added before ExecuteSql, because the statement refers to them by
        ' name.
        lf_AddParameters(sql)
        sql.ExecuteSql("INSERT INTO address (address_id, contact_id, ol_client_id, company_name, salutation, first_name, middle_initial, last_name, " & _
            "address1, address2, city, state, zip, country, tab_name, tab_number, billing_flag, directory_flag, mailing_flag, sync_flag, modify_date) " & _
            "VALUES (@address_id, @contact_id, @ol_client_id, @company_name, @salutation, @first_name, @middle_initial, @last_name, @address1, @address2, " & _
            "@city, @state, @zip, @country, @tab_name, @tab_number, @billing_flag, @directory_flag, @mailing_flag, @sync_flag, @modify_date)", True)
    End Sub
    ''' <summary>
    ''' Writes the address details by address_id. The flags are left as stored; they have their own
    ''' setters.
    ''' </summary>
    Public Sub UpdateAddressDetails()
        ' Every detail column is overwritten from the object. Callers therefore load the row with
        ' New(id) and change only the fields they edit; otherwise the other columns would be
        ' blanked.
        Dim sql As New SQLNative
        lf_AddParameters(sql)
        ' Only the row whose address_id matches is changed. An unknown key changes nothing and
        ' raises no error.
        sql.ExecuteSql("UPDATE address SET contact_id = @contact_id, ol_client_id = @ol_client_id, company_name = @company_name, salutation = @salutation, " & _
            "first_name = @first_name, middle_initial = @middle_initial, last_name = @last_name, address1 = @address1, address2 = @address2, " & _
            "city = @city, state = @state, zip = @zip, country = @country, tab_name = @tab_name, tab_number = @tab_number, " & _
            "modify_date = @modify_date WHERE address_id = @address_id", True)
    End Sub
    ''' <summary>
    ''' The four flag setters ignore this object's fields and act on the arguments alone, so they
    ''' can be called on a bare New ContactAddressdetails. Example: Update_AddressBillingFlag(c, 2,
    ''' 1) sets billing_flag = 1 on contact c's tab 2.
    ''' </summary>
    Public Sub Update_AddressBillingFlag(ByVal contact_id As Guid, ByVal tab_number As Integer, ByVal flag As Integer)
        lf_UpdateFlag("billing_flag", contact_id, tab_number, flag)
    End Sub
    Public Sub Update_AddressDirectoryFlag(ByVal contact_id As Guid, ByVal tab_number As Integer, ByVal flag As Integer)
        lf_UpdateFlag("directory_flag", contact_id, tab_number, flag)
    End Sub
    Public Sub Update_AddressMailingFlag(ByVal contact_id As Guid, ByVal tab_number As Integer, ByVal flag As Integer)
        lf_UpdateFlag("mailing_flag", contact_id, tab_number, flag)
    End Sub
    Public Sub Update_AddressSyncFlag(ByVal contact_id As Guid, ByVal tab_number As Integer, ByVal flag As Integer)
        lf_UpdateFlag("sync_flag", contact_id, tab_number, flag)
    End Sub
    ''' <summary>
    ''' Sets the flag on the contact's address tab tab_number.
    ''' </summary>
    Private Shared Sub lf_UpdateFlag(ByVal column As String, ByVal contact_id As Guid, ByVal tab_number As Integer, ByVal flag As Integer)
        ' The row is found by contact and tab number, not by address_id. Every row of that contact
        ' with that tab_number changes, and none changes if the number is absent.
        Dim sql As New SQLNative
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sql.AddParameter("@tab_number", SqlDbType.Int, tab_number)
        sql.AddParameter("@flag", SqlDbType.Int, flag)
        ' A column name cannot be a SQL parameter, so it is joined into the text. Only the four
        ' fixed names passed by the setters above reach this point.
        sql.ExecuteSql("UPDATE address SET " & column & " = @flag WHERE contact_id = @contact_id AND tab_number = @tab_number", True)
    End Sub
End Class

' Maps one row of the contact table to a Contact object and back. The constructors first reset
' every string field to empty, then either stop there, load a row by id, or copy the current row
' of a reader the caller supplies; all loading goes through LoadFromReader, which reads columns by
' position. Create and Update send every property as a parameter to a generated INSERT or UPDATE.
' The shared Delete runs CheckRecordsForContact first and removes the row only when no blocking
' records are found, logging the contact's sync ids as deleted. Several shared helpers read
' HttpContext.Current.Session, so they only work inside a web request with that session populated.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.UI.WebControls
Imports System.Web

Public Class Contact

    ''' <summary>
    ''' Creates an unsaved contact. Each string field is set to String.Empty so getters never return
    ''' Nothing. Guid, numeric and Date fields keep their type defaults: Guid.Empty, 0 and
    ''' Date.MinValue.
    ''' </summary>
    Public Sub New()

        ' These resets matter for loading too, because LoadFromReader skips NULL columns and
        ' leaves whatever value is already in the field.
        _contact_name = String.Empty
        _company_name = String.Empty
        _category = String.Empty
        _account_number = String.Empty
        _job_title = String.Empty
        _clc_primarycommunication = String.Empty
        _first_name = String.Empty
        _last_name = String.Empty
        _salutation = String.Empty
        _name_suffix = String.Empty
        _middle_initial = String.Empty
        _clc_contact_name_display = String.Empty
        _clc_sync_method = String.Empty
        _misc_comments = String.Empty
        _misc_keywords = String.Empty
        _misc_referred = String.Empty
        _misc_image = String.Empty
        _clc_flag_billing = String.Empty
        _qb_id = String.Empty
        _contact_type = String.Empty
        _qblinkid = String.Empty
        _clc_primary_communication = String.Empty

    End Sub

    ''' <summary>
    ''' Loads one contact by primary key. It throws ApplicationException when no row matches, so
    ''' callers that may pass an unknown id must catch it.
    ''' </summary>
    Public Sub New(ByVal id As Guid)

        ' The same empty-string resets as the parameterless constructor; they run before the query
        ' so that NULL columns come back as empty strings.
        _contact_name = String.Empty
        _company_name = String.Empty
        _category = String.Empty
        _account_number = String.Empty
        _job_title = String.Empty
        _clc_primarycommunication = String.Empty
        _first_name = String.Empty
        _last_name = String.Empty
        _salutation = String.Empty
        _name_suffix = String.Empty
        _middle_initial = String.Empty
        _clc_contact_name_display = String.Empty
        _clc_sync_method = String.Empty
        _misc_comments = String.Empty
        _misc_keywords = String.Empty
        _misc_referred = String.Empty
        _misc_image = String.Empty
        _clc_flag_billing = String.Empty
        _qb_id = String.Empty
        _contact_type = String.Empty
        _qblinkid = String.Empty
        _clc_primary_communication = String.Empty

        Dim oNative As New SQLNative

        ' The id is passed as a typed UniqueIdentifier parameter, not spliced into the SQL text.
        oNative.AddParameter(("@contact_id"), SqlDbType.UniqueIdentifier, id)

        Dim oReader As SqlDataReader
        ' SELECT * ties this query to LoadFromReader's ordinal mapping: the table's column order
        ' must match ordinals 0 to 36 there.
        oReader = oNative.ExecuteSqlReader("SELECT * FROM contact WHERE contact_id = @contact_id")

        ' Only the first row is read; contact_id is expected to match at most one row.
        If oReader.Read Then

            ' The reader is closed only after LoadFromReader has copied every column it needs.
            LoadFromReader(oReader)
            oReader.Close()

        Else

            ' The reader is closed before throwing so the failed lookup doesn't leave it open.
            If Not oReader.IsClosed Then
                oReader.Close()
            End If

            Throw New ApplicationException("contact does not exist.")

        End If

    End Sub

    ''' <summary>
    ''' Builds a contact from a reader the caller has already advanced with Read. The caller keeps
    ''' ownership and must close the reader. If the reader is Nothing or closed, LoadFromReader does
    ''' nothing and only the defaults remain.
    ''' </summary>
    Public Sub New(ByVal reader As SqlDataReader)

        _contact_name = String.Empty
        _company_name = String.Empty
        _category = String.Empty
        _account_number = String.Empty
        _job_title = String.Empty
        _clc_primarycommunication = String.Empty
        _first_name = String.Empty
        _last_name = String.Empty
        _salutation = String.Empty
        _name_suffix = String.Empty
        _middle_initial = String.Empty
        _clc_contact_name_display = String.Empty
        _clc_sync_method = String.Empty
        _misc_comments = String.Empty
        _misc_keywords = String.Empty
        _misc_referred = String.Empty
        _misc_image = String.Empty
        _clc_flag_billing = String.Empty
        _qb_id = String.Empty
        _contact_type = String.Empty
        _qblinkid = String.Empty
        _clc_primary_communication = String.Empty

        LoadFromReader(reader)

    End Sub

#Region " public properties "

    Private _contact_name As String
    Public Property contact_name() As String
        Get
            Return _contact_name
        End Get
        Set(ByVal Value As String)
            _contact_name = Value
        End Set
    End Property


    ''' <summary>
    ''' Loaded from column 1. Create and Update write it, and both checkbox procedures pass it
    ''' along.
    ''' </summary>
    Private _ol_client_id As Integer
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property


    Private _company_name As String
    Public Property company_name() As String
        Get
            Return _company_name
        End Get
        Set(ByVal Value As String)
            _company_name = Value
        End Set
    End Property


    ''' <summary>
    ''' Primary key. Update's WHERE clause and the instance Delete use it, and Newcontact sets it
    ''' for new rows.
    ''' </summary>
    Private _contact_id As Guid
    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
        End Set
    End Property


    Private _category As String
    Public Property category() As String
        Get
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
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


    Private _terms As Guid
    Public Property terms() As Guid
        Get
            Return _terms
        End Get
        Set(ByVal Value As Guid)
            _terms = Value
        End Set
    End Property


    Private _account_number As String
    Public Property account_number() As String
        Get
            Return _account_number
        End Get
        Set(ByVal Value As String)
            _account_number = Value
        End Set
    End Property


    Private _job_title As String
    Public Property job_title() As String
        Get
            Return _job_title
        End Get
        Set(ByVal Value As String)
            _job_title = Value
        End Set
    End Property


    ''' <summary>
    ''' A separate field from clc_primary_communication: this one maps to column 9, the other to
    ''' column 35, and each is written to its own column.
    ''' </summary>
    Private _clc_primarycommunication As String
    Public Property clc_primarycommunication() As String
        Get
            Return _clc_primarycommunication
        End Get
        Set(ByVal Value As String)
            _clc_primarycommunication = Value
        End Set
    End Property


    Private _first_name As String
    Public Property first_name() As String
        Get
            Return _first_name
        End Get
        Set(ByVal Value As String)
            _first_name = Value
        End Set
    End Property


    Private _last_name As String
    Public Property last_name() As String
        Get
            Return _last_name
        End Get
        Set(ByVal Value As String)
            _last_name = Value
        End Set
    End Property


    Private _salutation As String
    Public Property salutation() As String
        Get
            Return _salutation
        End Get
        Set(ByVal Value As String)
            _salutation = Value
        End Set
    End Property


    Private _name_suffix As String
    Public Property name_suffix() As String
        Get
            Return _name_suffix
        End Get
        Set(ByVal Value As String)
            _name_suffix = Value
        End Set
    End Property


    Private _middle_initial As String
    Public Property middle_initial() As String
        Get
            Return _middle_initial
        End Get
        Set(ByVal Value As String)
            _middle_initial = Value
        End Set
    End Property


    ''' <summary>
    ''' Held as Double, but LoadFromReader fills it with GetInt32 from column 15, and Create and
    ''' Update send it as SqlDbType.Float. clc_flag_sync and flag_lock work the same way with
    ''' columns 16 and 17.
    ''' </summary>
    Private _clc_flag_active As Double
    Public Property clc_flag_active() As Double
        Get
            Return _clc_flag_active
        End Get
        Set(ByVal Value As Double)
            _clc_flag_active = Value
        End Set
    End Property


    Private _clc_flag_sync As Double
    Public Property clc_flag_sync() As Double
        Get
            Return _clc_flag_sync
        End Get
        Set(ByVal Value As Double)
            _clc_flag_sync = Value
        End Set
    End Property


    Private _flag_lock As Double
    Public Property flag_lock() As Double
        Get
            Return _flag_lock
        End Get
        Set(ByVal Value As Double)
            _flag_lock = Value
        End Set
    End Property


    Private _clc_contact_name_display As String
    Public Property clc_contact_name_display() As String
        Get
            Return _clc_contact_name_display
        End Get
        Set(ByVal Value As String)
            _clc_contact_name_display = Value
        End Set
    End Property


    Private _clc_sync_method As String
    Public Property clc_sync_method() As String
        Get
            Return _clc_sync_method
        End Get
        Set(ByVal Value As String)
            _clc_sync_method = Value
        End Set
    End Property


    Private _misc_comments As String
    Public Property misc_comments() As String 'ntext
        Get
            Return _misc_comments
        End Get
        Set(ByVal Value As String)
            _misc_comments = Value
        End Set
    End Property


    ''' <summary>
    ''' The full value is kept in the field, but only the getter is used for output.
    ''' </summary>
    Private _misc_keywords As String
    Public Property misc_keywords() As String 'ntext
        Get
            ' Returns at most the first 1000 characters. Create and Update read through this
            ' getter, so a 1500-character keyword string is saved as its first 1000 characters.
            Return Left(_misc_keywords, 1000)
        End Get
        Set(ByVal Value As String)
            _misc_keywords = Value
        End Set
    End Property


    Private _misc_referred As String
    Public Property misc_referred() As String
        Get
            Return _misc_referred
        End Get
        Set(ByVal Value As String)
            _misc_referred = Value
        End Set
    End Property


    Private _misc_assignedto As Guid
    Public Property misc_assignedto() As Guid
        Get
            Return _misc_assignedto
        End Get
        Set(ByVal Value As Guid)
            _misc_assignedto = Value
        End Set
    End Property


    Private _misc_image As String
    Public Property misc_image() As String
        Get
            Return _misc_image
        End Get
        Set(ByVal Value As String)
            _misc_image = Value
        End Set
    End Property


    Private _create_date As Date
    Public Property create_date() As Date
        Get
            Return _create_date
        End Get
        Set(ByVal Value As Date)
            _create_date = Value
        End Set
    End Property


    Private _modify_date As Date
    Public Property modify_date() As Date
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As Date)
            _modify_date = Value
        End Set
    End Property


    Private _created_by_id As Guid
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property


    Private _modified_by_id As Guid
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As Guid)
            _modified_by_id = Value
        End Set
    End Property


    Private _clc_flag_billing As String
    Public Property clc_flag_billing() As String
        Get
            Return _clc_flag_billing
        End Get
        Set(ByVal Value As String)
            _clc_flag_billing = Value
        End Set
    End Property


    Private _qb_id As String
    Public Property qb_id() As String
        Get
            Return _qb_id
        End Get
        Set(ByVal Value As String)
            _qb_id = Value
        End Set
    End Property


    ''' <summary>
    ''' Read with GetDouble from column 31, so that column must hold a float. gf_BillingColor
    ''' recomputes this value directly in the database, not on this object.
    ''' </summary>
    Private _clc_account_balance As Double
    Public Property clc_account_balance() As Double
        Get
            Return _clc_account_balance
        End Get
        Set(ByVal Value As Double)
            _clc_account_balance = Value
        End Set
    End Property


    Private _contact_type As String
    Public Property contact_type() As String
        Get
            Return _contact_type
        End Get
        Set(ByVal Value As String)
            _contact_type = Value
        End Set
    End Property


    Private _old_fmp_id As Guid
    Public Property old_fmp_id() As Guid
        Get
            Return _old_fmp_id
        End Get
        Set(ByVal Value As Guid)
            _old_fmp_id = Value
        End Set
    End Property


    Private _qblinkid As String
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property


    ''' <summary>
    ''' Maps to column 35; see clc_primarycommunication for the other communication column.
    ''' </summary>
    Private _clc_primary_communication As String
    Public Property clc_primary_communication() As String
        Get
            Return _clc_primary_communication
        End Get
        Set(ByVal Value As String)
            _clc_primary_communication = Value
        End Set
    End Property


    ''' <summary>
    ''' Read with GetDouble from column 36, the last column LoadFromReader maps.
    ''' </summary>
    Private _clc_retainer_balance As Double
    Public Property clc_retainer_balance() As Double
        Get
            Return _clc_retainer_balance
        End Get
        Set(ByVal Value As Double)
            _clc_retainer_balance = Value
        End Set
    End Property
    ''' <summary>
    ''' This field and the ones after it are not read by LoadFromReader or written by Create or
    ''' Update. The caller must set them before calling InsertCheckBoxDtails or
    ''' UpdateCheckBoxDtails.
    ''' </summary>
    Private _sort_order As Integer
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property
    Private _contact_check_box_id As Guid
    Public Property contact_check_box_id() As Guid
        Get
            Return _contact_check_box_id
        End Get
        Set(ByVal Value As Guid)
            _contact_check_box_id = Value
        End Set
    End Property

    Private _is_selected As Integer
    Public Property is_selected() As Integer
        Get
            Return _is_selected
        End Get
        Set(ByVal Value As Integer)
            _is_selected = Value
        End Set
    End Property

    Private _is_visible As Integer
    Public Property is_visible() As Integer
        Get
            Return _is_visible
        End Get
        Set(ByVal Value As Integer)
            _is_visible = Value
        End Set
    End Property
    Private _vl_values_id As Guid
    Public Property vl_values_id() As Guid
        Get
            Return _vl_values_id
        End Get
        Set(ByVal Value As Guid)
            _vl_values_id = Value
        End Set
    End Property

    Private _event_id As Guid
    Public Property event_id() As Guid
        Get
            Return _event_id
        End Get
        Set(ByVal Value As Guid)
            _event_id = Value
        End Set
    End Property


#End Region


#Region " public members "

    ''' <summary>
    ''' Returns an in-memory contact with only its id set and all other fields at their defaults.
    ''' Nothing reaches the database until Create is called.
    ''' </summary>
    Public Shared Function Newcontact(ByVal id As Guid) As Contact

        Dim cont = New Contact
        cont.contact_id = id
        Return cont

    End Function

    ''' <summary>
    ''' Same as New(id): it throws ApplicationException when no row has this id.
    ''' </summary>
    Public Shared Function Getcontact(ByVal id As Guid) As Contact

        Return New Contact(id)

    End Function

    ''' <summary>
    ''' Recomputes a contact's account balance and billing colour and writes both to the contact
    ''' row. It has no declared return type, so it returns an Object holding True when it finishes
    ''' and False when any exception is raised inside the Try.
    ''' </summary>
    Public Shared Function gf_BillingColor(ByVal pContactID As String)

        Try
            Dim lcStatus As String = String.Empty

            ' Guid.Parse turns the text into canonical GUID form for the SQL below. Text that is
            ' not a GUID throws FormatException here, and the Catch turns that into False.
            pContactID = Guid.Parse(pContactID).ToString()
            Dim oNative As New SQLNative
            Dim lsSQL As String
            ' The invoice total is the sum of invoice_amount over invoices whose remit_date is
            ' strictly before today. Today's date goes through AOCulture.gf_ConvertToSystemDate
            ' before it is placed in the SQL string.
            Dim lcAmount As Decimal = Val(mdlData.gf_ExecuteQueryScalar("SELECT SUM(ISNULL(invoice_amount, 0))   FROM Invoice WHERE contact_id = '" & pContactID & "' AND remit_date < '" & AOCulture.gf_ConvertToSystemDate(Date.Today) & "'", HttpContext.Current.Session("cnGlobal")))
            ' Payments count only rows not flagged as payments to a retainer, with NULL treated as
            ' not flagged, dated on or before today.
            lsSQL = "SELECT SUM(ISNULL(amount, 0))   FROM transaction_table WHERE contact_id = '" & pContactID & "' AND (flag_payment_to_retainer <> 1  or flag_payment_to_retainer is Null) AND "
            lsSQL = lsSQL & "transaction_date <= '" & AOCulture.gf_ConvertToSystemDate(Date.Today) & "'"
            Dim lcPayments As Decimal = Val(mdlData.gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal")))
            ' The balance is invoices minus payments, kept as a string. Examples: invoices 500 and
            ' payments 200 give "300" (red); 500 and 500 give "0" (green); 0 and 100 give "-100",
            ' which is yellow because the invoice total is zero.
            Dim lsBalance As String = lcAmount - lcPayments

            If IsNumeric(lsBalance) Then

                ' The colour and balance go in as parameters, while the contact filter uses the
                ' normalized id text from above.
                lsSQL = "Update contact Set clc_flag_billing = @clc_flag_billing, clc_account_balance = @clc_account_balance WHERE contact_id = '" & pContactID & "'"

                ' The balance string is converted to a number for this comparison. A balance of
                ' zero or below is settled: green when invoices exist, yellow when there were no
                ' invoices at all.
                If lsBalance <= 0 Then
                    If lcAmount = 0 Then
                        oNative.AddParameter("@clc_flag_billing", SqlDbType.Text, "yellow")
                    Else
                        oNative.AddParameter("@clc_flag_billing", SqlDbType.Text, "green")
                    End If

                Else

                    oNative.AddParameter("@clc_flag_billing", SqlDbType.Text, "red")
                End If

                ' The balance is written as SqlDbType.Money.
                oNative.AddParameter("@clc_account_balance", SqlDbType.Money, lsBalance)
                oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, Guid.Parse(pContactID))
                oNative.ExecuteSql(lsSQL, True)

            End If
            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Updates only modify_date for one contact on its own connection, which the Using block
    ''' disposes. It returns the row count from ExecuteNonQuery, which is 0 when no contact has that
    ''' id. SQL and other exceptions go back to the caller.
    ''' </summary>
    Public Shared Function fg_UpdateModifyDate(ByVal contact_id As Guid, ByVal modify_date As DateTime) As Integer
        Try
            Using oCon As New SqlConnection(New SQLNative().ConnectionString)

                If Not oCon.State = ConnectionState.Open Then
                    oCon.Open()
                End If

                ' The command has no transaction, so the update commits on its own, apart from any
                ' other SQLNative work.
                Dim oCmd As SqlCommand = oCon.CreateCommand()
                oCmd.CommandText = "update contact set modify_date=@modify_date where contact_id=@contact_id"
                oCmd.CommandType = CommandType.Text
                oCmd.Transaction = Nothing
                oCmd.Parameters.Clear()
                oCmd.Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id
                oCmd.Parameters.Add(New SqlClient.SqlParameter("@modify_date", SqlDbType.DateTime)).Value = modify_date
                Return oCmd.ExecuteNonQuery()
            End Using
        Catch ox As SqlClient.SqlException
            Throw ox

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Returns the contact-sync client name for the current request. Only user agents containing
    ''' "MACINTOSH", compared case-insensitively through ToUpper, read the user's
    ''' mac_contacts_client setting. Every other browser, and a Mac user with an empty setting, gets
    ''' "Outlook".
    ''' </summary>
    Public Shared Function gf_GetMACSetting() As String
        Try
            If HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT").ToUpper.Contains("MACINTOSH") Then
                ' The query uses the session's gs_user_id and cnGlobal values, so it needs an
                ' active session.
                Dim lsSetting As String = mdlData.gf_ExecuteQueryScalar("SELECT mac_contacts_client FROM user_sync_options WHERE user_id='" & HttpContext.Current.Session("gs_user_id") & "'", HttpContext.Current.Session("cnGlobal"))
                If lsSetting <> "" Then
                    Return lsSetting
                Else
                    Return "Outlook"
                End If
            Else
                Return "Outlook"
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Copies the reader's current row into the fields by column position, not by name. Position 0
    ''' is contact_name and position 36 is clc_retainer_balance. Adding, removing or reordering
    ''' table columns shifts this mapping for every SELECT * caller. NULL columns are skipped, so
    ''' those fields keep their prior value.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)

        ' A reader that is Nothing or closed is ignored silently, not treated as an error.
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then

            If Not reader.IsDBNull(0) Then
                _contact_name = reader.GetString(0)
            End If

            If Not reader.IsDBNull(1) Then
                _ol_client_id = reader.GetInt32(1)
            End If

            If Not reader.IsDBNull(2) Then
                _company_name = reader.GetString(2)
            End If

            If Not reader.IsDBNull(3) Then
                _contact_id = reader.GetGuid(3)
            End If

            If Not reader.IsDBNull(4) Then
                _category = reader.GetString(4)
            End If

            If Not reader.IsDBNull(5) Then
                _user_id = reader.GetGuid(5)
            End If

            If Not reader.IsDBNull(6) Then
                _terms = reader.GetGuid(6)
            End If

            If Not reader.IsDBNull(7) Then
                _account_number = reader.GetString(7)
            End If

            If Not reader.IsDBNull(8) Then
                _job_title = reader.GetString(8)
            End If

            If Not reader.IsDBNull(9) Then
                _clc_primarycommunication = reader.GetString(9)
            End If

            If Not reader.IsDBNull(10) Then
                _first_name = reader.GetString(10)
            End If

            If Not reader.IsDBNull(11) Then
                _last_name = reader.GetString(11)
            End If

            If Not reader.IsDBNull(12) Then
                _salutation = reader.GetString(12)
            End If

            If Not reader.IsDBNull(13) Then
                _name_suffix = reader.GetString(13)
            End If

            If Not reader.IsDBNull(14) Then
                _middle_initial = reader.GetString(14)
            End If

            If Not reader.IsDBNull(15) Then
                ' The column must be an integer type; GetInt32 throws InvalidCastException for any
                ' other type, and the value is then widened to Double.
                _clc_flag_active = reader.GetInt32(15)
            End If

            If Not reader.IsDBNull(16) Then
                _clc_flag_sync = reader.GetInt32(16)
            End If

            If Not reader.IsDBNull(17) Then
                _flag_lock = reader.GetInt32(17)
            End If

            If Not reader.IsDBNull(18) Then
                _clc_contact_name_display = reader.GetString(18)
            End If

            If Not reader.IsDBNull(19) Then
                _clc_sync_method = reader.GetString(19)
            End If

            If Not reader.IsDBNull(20) Then
                _misc_comments = reader.GetString(20)
            End If

            If Not reader.IsDBNull(21) Then
                _misc_keywords = reader.GetString(21)
            End If

            If Not reader.IsDBNull(22) Then
                _misc_referred = reader.GetString(22)
            End If

            If Not reader.IsDBNull(23) Then
                _misc_assignedto = reader.GetGuid(23)
            End If

            If Not reader.IsDBNull(24) Then
                _misc_image = reader.GetString(24)
            End If

            If Not reader.IsDBNull(25) Then
                ' Dates that are NULL stay at Date.MinValue in a new object; this method does not
                ' replace them with the current time.
                _create_date = reader.GetDateTime(25)
            End If

            If Not reader.IsDBNull(26) Then
                _modify_date = reader.GetDateTime(26)
            End If

            If Not reader.IsDBNull(27) Then
                _created_by_id = reader.GetGuid(27)
            End If

            If Not reader.IsDBNull(28) Then
                _modified_by_id = reader.GetGuid(28)
            End If

            If Not reader.IsDBNull(29) Then
                _clc_flag_billing = reader.GetString(29)
            End If

            If Not reader.IsDBNull(30) Then
                _qb_id = reader.GetString(30)
            End If

            If Not reader.IsDBNull(31) Then
                ' GetDouble needs a float column here; a money or decimal column would throw
                ' InvalidCastException.
                _clc_account_balance = reader.GetDouble(31)
            End If

            If Not reader.IsDBNull(32) Then
                _contact_type = reader.GetString(32)
            End If

            If Not reader.IsDBNull(33) Then
                _old_fmp_id = reader.GetGuid(33)
            End If

            If Not reader.IsDBNull(34) Then
                _qblinkid = reader.GetString(34)
            End If

            If Not reader.IsDBNull(35) Then
                _clc_primary_communication = reader.GetString(35)
            End If

            If Not reader.IsDBNull(36) Then
                _clc_retainer_balance = reader.GetDouble(36)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Inserts every mapped property as a new contact row. contact_id must already be set, for
    ''' example through Newcontact. Any value not set explicitly is inserted as its default: an
    ''' empty string, Guid.Empty, 0 or Date.MinValue.
    ''' </summary>
    Public Sub Create()


        Dim oNative As New SQLNative
        Dim sSQLColumns As New StringBuilder

        oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sSQLColumns.Append("@contact_id")
        oNative.AddParameter("@contact_name", SqlDbType.NVarChar, contact_name)
        sSQLColumns.Append(", @contact_name")
        oNative.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sSQLColumns.Append(", @ol_client_id")
        oNative.AddParameter("@company_name", SqlDbType.NVarChar, company_name)
        sSQLColumns.Append(", @company_name")
        oNative.AddParameter("@category", SqlDbType.NVarChar, category)
        sSQLColumns.Append(", @category")
        oNative.AddParameter("@user_id", SqlDbType.UniqueIdentifier, user_id)
        sSQLColumns.Append(", @user_id")
        oNative.AddParameter("@terms", SqlDbType.UniqueIdentifier, terms)
        sSQLColumns.Append(", @terms")
        oNative.AddParameter("@account_number", SqlDbType.NVarChar, account_number)
        sSQLColumns.Append(", @account_number")
        oNative.AddParameter("@job_title", SqlDbType.NVarChar, job_title)
        sSQLColumns.Append(", @job_title")
        oNative.AddParameter("@clc_primarycommunication", SqlDbType.NVarChar, clc_primarycommunication)
        sSQLColumns.Append(", @clc_primarycommunication")
        oNative.AddParameter("@first_name", SqlDbType.NVarChar, first_name)
        sSQLColumns.Append(", @first_name")
        oNative.AddParameter("@last_name", SqlDbType.NVarChar, last_name)
        sSQLColumns.Append(", @last_name")
        oNative.AddParameter("@salutation", SqlDbType.NVarChar, salutation)
        sSQLColumns.Append(", @salutation")
        oNative.AddParameter("@name_suffix", SqlDbType.NVarChar, name_suffix)
        sSQLColumns.Append(", @name_suffix")
        oNative.AddParameter("@middle_initial", SqlDbType.NVarChar, middle_initial)
        sSQLColumns.Append(", @middle_initial")
        oNative.AddParameter("@clc_flag_active", SqlDbType.Float, clc_flag_active)
        sSQLColumns.Append(", @clc_flag_active")
        oNative.AddParameter("@clc_flag_sync", SqlDbType.Float, clc_flag_sync)
        sSQLColumns.Append(", @clc_flag_sync")
        oNative.AddParameter("@flag_lock", SqlDbType.Float, flag_lock)
        sSQLColumns.Append(", @flag_lock")
        oNative.AddParameter("@clc_contact_name_display", SqlDbType.NVarChar, clc_contact_name_display)
        sSQLColumns.Append(", @clc_contact_name_display")
        oNative.AddParameter("@clc_sync_method", SqlDbType.NVarChar, clc_sync_method)
        sSQLColumns.Append(", @clc_sync_method")
        oNative.AddParameter("@misc_comments", SqlDbType.NVarChar, misc_comments)
        sSQLColumns.Append(", @misc_comments")
        oNative.AddParameter("@misc_keywords", SqlDbType.NVarChar, misc_keywords)
        sSQLColumns.Append(", @misc_keywords")
        oNative.AddParameter("@misc_referred", SqlDbType.NVarChar, misc_referred)
        sSQLColumns.Append(", @misc_referred")
        oNative.AddParameter("@misc_assignedto", SqlDbType.UniqueIdentifier, misc_assignedto)
        sSQLColumns.Append(", @misc_assignedto")
        ' misc_image is sent as NText, while the other strings here are NVarChar.
        oNative.AddParameter("@misc_image", SqlDbType.NText, misc_image)
        sSQLColumns.Append(", @misc_image")
        oNative.AddParameter("@create_date", SqlDbType.DateTime, create_date)
        sSQLColumns.Append(", @create_date")
        oNative.AddParameter("@modify_date", SqlDbType.DateTime, modify_date)
        sSQLColumns.Append(", @modify_date")
        oNative.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, created_by_id)
        sSQLColumns.Append(", @created_by_id")
        oNative.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, modified_by_id)
        sSQLColumns.Append(", @modified_by_id")
        oNative.AddParameter("@clc_flag_billing", SqlDbType.NVarChar, clc_flag_billing)
        sSQLColumns.Append(", @clc_flag_billing")
        oNative.AddParameter("@qb_id", SqlDbType.NVarChar, qb_id)
        sSQLColumns.Append(", @qb_id")
        oNative.AddParameter("@clc_account_balance", SqlDbType.Float, clc_account_balance)
        sSQLColumns.Append(", @clc_account_balance")
        oNative.AddParameter("@contact_type", SqlDbType.NVarChar, contact_type)
        sSQLColumns.Append(", @contact_type")
        oNative.AddParameter("@old_fmp_id", SqlDbType.UniqueIdentifier, old_fmp_id)
        sSQLColumns.Append(", @old_fmp_id")
        oNative.AddParameter("@qblinkid", SqlDbType.NVarChar, qblinkid)
        sSQLColumns.Append(", @qblinkid")
        oNative.AddParameter("@clc_primary_communication", SqlDbType.NVarChar, clc_primary_communication)
        sSQLColumns.Append(", @clc_primary_communication")
        oNative.AddParameter("@clc_retainer_balance", SqlDbType.Float, clc_retainer_balance)
        sSQLColumns.Append(", @clc_retainer_balance")

        Dim sSQL As String
        ' Removing the "@" turns the parameter list into the column list. For example,
        ' "@contact_id, @contact_name" becomes "contact_id, contact_name", so the two lists stay
        ' aligned by position.
        sSQL = String.Format("Insert Into contact ({0}) Values ({1})", sSQLColumns.ToString().Replace("@", ""), sSQLColumns.ToString())

        oNative.ExecuteSql(sSQL, True)

    End Sub

    ''' <summary>
    ''' Overwrites every mapped column of the row whose contact_id matches, using the current
    ''' property values. Call it on an object loaded from the database, because any field never
    ''' loaded or set writes its default value over the stored data.
    ''' </summary>
    Public Sub Update()


        Dim oNative As New SQLNative
        Dim sSQLColumns As New StringBuilder

        ' AutoCloseConnection is set on this SQLNative instance, which is discarded after
        ' ExecuteSql; Create does not set it.
        oNative.AutoCloseConnection = True
        oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        ' The SET list also assigns contact_id its own value, since the same parameter is used in
        ' the WHERE clause.
        sSQLColumns.Append("contact_id = @contact_id")
        ' String values are sent as NText here, while Create sends most of them as NVarChar.
        oNative.AddParameter("@contact_name", SqlDbType.NText, contact_name)
        sSQLColumns.Append(", contact_name = @contact_name")
        oNative.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sSQLColumns.Append(", ol_client_id = @ol_client_id")
        oNative.AddParameter("@company_name", SqlDbType.NText, company_name)
        sSQLColumns.Append(", company_name = @company_name")
        oNative.AddParameter("@category", SqlDbType.NText, category)
        sSQLColumns.Append(", category = @category")
        oNative.AddParameter("@user_id", SqlDbType.UniqueIdentifier, user_id)
        sSQLColumns.Append(", user_id = @user_id")
        oNative.AddParameter("@terms", SqlDbType.UniqueIdentifier, terms)
        sSQLColumns.Append(", terms = @terms")
        oNative.AddParameter("@account_number", SqlDbType.NText, account_number)
        sSQLColumns.Append(", account_number = @account_number")
        oNative.AddParameter("@job_title", SqlDbType.NText, job_title)
        sSQLColumns.Append(", job_title = @job_title")
        oNative.AddParameter("@clc_primarycommunication", SqlDbType.NText, clc_primarycommunication)
        sSQLColumns.Append(", clc_primarycommunication = @clc_primarycommunication")
        oNative.AddParameter("@first_name", SqlDbType.NText, first_name)
        sSQLColumns.Append(", first_name = @first_name")
        oNative.AddParameter("@last_name", SqlDbType.NText, last_name)
        sSQLColumns.Append(", last_name = @last_name")
        oNative.AddParameter("@salutation", SqlDbType.NText, salutation)
        sSQLColumns.Append(", salutation = @salutation")
        oNative.AddParameter("@name_suffix", SqlDbType.NText, name_suffix)
        sSQLColumns.Append(", name_suffix = @name_suffix")
        oNative.AddParameter("@middle_initial", SqlDbType.NText, middle_initial)
        sSQLColumns.Append(", middle_initial = @middle_initial")
        oNative.AddParameter("@clc_flag_active", SqlDbType.Float, clc_flag_active)
        sSQLColumns.Append(", clc_flag_active = @clc_flag_active")
        oNative.AddParameter("@clc_flag_sync", SqlDbType.Float, clc_flag_sync)
        sSQLColumns.Append(", clc_flag_sync = @clc_flag_sync")
        oNative.AddParameter("@flag_lock", SqlDbType.Float, flag_lock)
        sSQLColumns.Append(", flag_lock = @flag_lock")
        oNative.AddParameter("@clc_contact_name_display", SqlDbType.NText, clc_contact_name_display)
        sSQLColumns.Append(", clc_contact_name_display = @clc_contact_name_display")
        oNative.AddParameter("@clc_sync_method", SqlDbType.NText, clc_sync_method)
        sSQLColumns.Append(", clc_sync_method = @clc_sync_method")
        oNative.AddParameter("@misc_comments", SqlDbType.NText, misc_comments)
        sSQLColumns.Append(", misc_comments = @misc_comments")
        ' This goes through the misc_keywords getter, so an update also saves at most 1000
        ' characters of keywords.
        oNative.AddParameter("@misc_keywords", SqlDbType.NText, misc_keywords)
        sSQLColumns.Append(", misc_keywords = @misc_keywords")
        oNative.AddParameter("@misc_referred", SqlDbType.NText, misc_referred)
        sSQLColumns.Append(", misc_referred = @misc_referred")
        oNative.AddParameter("@misc_assignedto", SqlDbType.UniqueIdentifier, misc_assignedto)
        sSQLColumns.Append(", misc_assignedto = @misc_assignedto")
        oNative.AddParameter("@misc_image", SqlDbType.NText, misc_image)
        sSQLColumns.Append(", misc_image = @misc_image")
        oNative.AddParameter("@create_date", SqlDbType.DateTime, create_date)
        sSQLColumns.Append(", create_date = @create_date")
        oNative.AddParameter("@modify_date", SqlDbType.DateTime, modify_date)
        sSQLColumns.Append(", modify_date = @modify_date")
        oNative.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, created_by_id)
        sSQLColumns.Append(", created_by_id = @created_by_id")
        oNative.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, modified_by_id)
        sSQLColumns.Append(", modified_by_id = @modified_by_id")
        oNative.AddParameter("@clc_flag_billing", SqlDbType.NText, clc_flag_billing)
        sSQLColumns.Append(", clc_flag_billing = @clc_flag_billing")
        oNative.AddParameter("@qb_id", SqlDbType.NText, qb_id)
        sSQLColumns.Append(", qb_id = @qb_id")
        oNative.AddParameter("@clc_account_balance", SqlDbType.Float, clc_account_balance)
        sSQLColumns.Append(", clc_account_balance = @clc_account_balance")
        oNative.AddParameter("@contact_type", SqlDbType.NText, contact_type)
        sSQLColumns.Append(", contact_type = @contact_type")
        oNative.AddParameter("@old_fmp_id", SqlDbType.UniqueIdentifier, old_fmp_id)
        sSQLColumns.Append(", old_fmp_id = @old_fmp_id")
        oNative.AddParameter("@qblinkid", SqlDbType.NText, qblinkid)
        sSQLColumns.Append(", qblinkid = @qblinkid")
        oNative.AddParameter("@clc_primary_communication", SqlDbType.NText, clc_primary_communication)
        sSQLColumns.Append(", clc_primary_communication = @clc_primary_communication")
        oNative.AddParameter("@clc_retainer_balance", SqlDbType.Float, clc_retainer_balance)
        sSQLColumns.Append(", clc_retainer_balance = @clc_retainer_balance")

        Dim sSQL As String
        ' The row is found by @contact_id, the parameter added first.
        sSQL = String.Format("Update contact Set {0} Where contact_id = @contact_id", sSQLColumns.ToString())

        oNative.ExecuteSql(sSQL, True)

    End Sub

    ''' <summary>
    ''' Deletes this contact through the shared Delete(id). The message that Delete returns when
    ''' related records block the delete is not passed on, so callers that need the reason should
    ''' call Delete(id) directly.
    ''' </summary>
    Public Sub Delete()

        Delete(_contact_id)

    End Sub


    ''' <summary>
    ''' Saves this contact's checkbox row through a stored procedure. It uses only
    ''' contact_check_box_id, contact_id, is_selected, is_visible, ol_client_id, sort_order and
    ''' vl_values_id, which the caller must set beforehand.
    ''' </summary>
    Public Sub InsertCheckBoxDtails()

        Dim oNative As New SQLNative
        Dim sSQLColumns As New StringBuilder

        oNative.AddParameter("@contact_check_box_id", SqlDbType.UniqueIdentifier, contact_check_box_id)
        oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        oNative.AddParameter("@is_selected", SqlDbType.Int, is_selected)
        oNative.AddParameter("@is_visible", SqlDbType.Int, is_visible)
        oNative.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        oNative.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        oNative.AddParameter("@vl_values_id ", SqlDbType.UniqueIdentifier, vl_values_id)
        oNative.ExecuteSP("sp_ContactCheckBox_INS_byPK")

    End Sub


    ''' <summary>
    ''' The update counterpart of InsertCheckBoxDtails. It sends the same seven values to
    ''' sp_ContactCheckBox_UPDATE_byPK, which presumably matches the row on contact_check_box_id.
    ''' </summary>
    Public Sub UpdateCheckBoxDtails()

        Dim oNative As New SQLNative
        Dim sSQLColumns As New StringBuilder

        oNative.AddParameter("@contact_check_box_id", SqlDbType.UniqueIdentifier, contact_check_box_id)
        oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        oNative.AddParameter("@is_selected", SqlDbType.Int, is_selected)
        oNative.AddParameter("@is_visible", SqlDbType.Int, is_visible)
        oNative.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        oNative.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        oNative.AddParameter("@vl_values_id ", SqlDbType.UniqueIdentifier, vl_values_id)
        oNative.ExecuteSP("sp_ContactCheckBox_UPDATE_byPK")

    End Sub

    Public Shared Function Delete(ByVal id As Guid) As String

        ' Any non-empty message from the related-record checks stops the delete.
        Dim msg As String = CheckRecordsForContact(id)

        If msg = "" Then

            Dim oNative As New SQLNative
            oNative.ExecuteScalar("Delete contact Where contact_id = '" & id.ToString & "'")
            Dim sSQL As String = "SELECT * FROM user_sync_Contact where contact_id='" & id.ToString & "'"
            ' Each row here is one sync link for the contact, holding the per-client sync ids and
            ' the owning user.
            Dim dt As DataTable = TypeHelper.gf_GetDataTable(sSQL)
            For Each dr As Object In dt.Rows

                ' Every logged row gets a new GUID, ol_client_id 1, item_type 'Contact' and the
                ' server time from getdate(). Single quotes in the copied values are doubled so
                ' they stay valid inside the SQL string literals.
                sSQL = "INSERT INTO sync_deleted_items(sync_deleted_item_id,ol_client_id,item_type,sync_id_outlook,sync_id_entourage,sync_id_apple,contact_id,delete_date,user_id) values('" & Guid.NewGuid.ToString & "'," _
                                    & "1,'Contact','" & dr("sync_id_outlook").ToString.Replace("'", "''") & "','" & dr("sync_id_entourage").ToString.Replace("'", "''") & "','" & dr("sync_id_apple").ToString.Replace("'", "''") & "','" & dr("contact_id").ToString.Replace("'", "''") & "',getdate(),'" & dr("user_id").ToString.Replace("'", "''") & "')"
                oNative.ExecuteSql(sSQL, False)
            Next
            oNative.ExecuteScalar("Delete user_sync_contact Where contact_id = '" & id.ToString & "'")
        Else
            Return msg
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Returns the total paid for a contact within one ol_client_id, summed over transaction items
    ''' joined to their parent transactions. A first query decides whether refunds are subtracted;
    ''' the second sums the payment-type amounts. It returns 0 when no items match.
    ''' </summary>
    Public Shared Function gf_ContactTotalPaid(ByVal contact_id As Guid, ByVal olclientID As Int16) As Decimal
        Using oCon As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If Not oCon.State = ConnectionState.Open Then
                oCon.Open()
            End If

            Dim oCmd As SqlClient.SqlCommand = oCon.CreateCommand


            Dim value As String
            With oCmd
                ' Overpayments minus refunds. Each SUM over a CASE with no ELSE yields NULL when
                ' there are no matching rows, and NULL minus anything is NULL. In that case
                ' ExecuteScalar returns DBNull, whose text is empty.
                .CommandText = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM FROM [transaction_items] T LEFT JOIN [transaction_table] t1 " &
                                    vbTab & "ON t.trans_id = t1.trans_id     WHERE  t1.contact_id =@contact_id AND T.ol_client_id = @ol_client_id"

                .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id
                .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
                .Transaction = Nothing

                value = oCmd.ExecuteScalar().ToString()
                ' Empty or non-numeric text becomes 0, and an exact 0 becomes 1. Examples:
                ' overpayments 100 and refunds 30 give 70; overpayments 50 and refunds 50 give 0,
                ' then 1; no refunds at all gives NULL, then 0; overpayments 20 and refunds 50
                ' give -30.
                If Not IsNumeric(value) Then
                    value = 0
                ElseIf value = 0 Then
                    value = 1
                End If

                ' Each item amount is rounded to 2 places before summing. Refunds are subtracted
                ' only when the first result is above 0, so in the examples above the 70 and 1
                ' cases subtract refunds and the 0 and -30 cases leave them out. Retainer items
                ' count only when the parent transaction has flag_payment_from_retainer = 1 and
                ' the item is not flagged as a retainer refund.
                .CommandText = "SELECT    SUM   ( ROUND( CASE  WHEN T.trans_type = 'Payment' THEN T.amount  WHEN T.trans_type = 'Overpayment' THEN T.amount  WHEN T.trans_type = 'Credit' THEN T.amount " _
                    & (If(value > 0, "   WHEN T.trans_type = 'Refund' THEN T.amount * -1 ", "")) & " WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount  " &
                    "ELSE NULL  END  ,2)) AS 'Payment'        FROM  [transaction_items] T " &
                        vbTab & "LEFT JOIN [transaction_table] t1 " & vbTab & "ON t.trans_id = t1.trans_id        WHERE  t1.contact_id =@contact_id AND T.ol_client_id = @ol_client_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing

                ' The same command object is reused; it keeps the two parameters added above.
                Dim outval = oCmd.ExecuteScalar()
                ' Appending "" turns DBNull or Nothing into an empty string, so a NULL sum returns
                ' 0 and does not fail in Decimal.Parse.
                If (outval & "") <> "" Then
                    Return Decimal.Parse(outval.ToString())
                Else
                    Return 0
                End If
            End With
        End Using
    End Function

    ''' <summary>
    ''' Checks related tables one at a time through the ElseIf chain and returns the message for the
    ''' first table that still references the contact. It returns "" when none do. Later checks run
    ''' only when every earlier count is zero. Integer.Parse throws if a scalar does not come back
    ''' as integer text.
    ''' </summary>
    Public Shared Function CheckRecordsForContact(ByVal contact_id As Guid) As String

        ' Documents, drawings, notes, RFIs and submittals are counted only within the session's
        ' gs_ol_client.
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(DC.document_id) FROM document_contact DC WHERE DC.contact_id = '" & contact_id.ToString & "' AND DC.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Documents to the system." & vbCrLf &
                "Try deleting the Documents first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(DC.drawing_id) FROM drawing_contact DC WHERE DC.contact_id = '" & contact_id.ToString & "' AND DC.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Drawings to the system." & vbCrLf &
                "Try deleting the Drawings first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(EA.event_id) FROM event_attendee EA WHERE EA.contact_id = '" & contact_id.ToString & "'" &
                                                   " OR EA.user_id = (SELECT C.user_id from contact C where C.contact_id='" & contact_id.ToString & "')", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Events to the system." & vbCrLf &
                "Try deleting the Events first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(N.note_id) FROM note_contact N WHERE N.contact_id = '" & contact_id.ToString & "' AND N.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Notes to the system." & vbCrLf &
                "Try deleting the Notes first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(R.rfi_id) FROM rfi_contact R WHERE R.contact_id = '" & contact_id.ToString & "' AND R.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed RFI\'s to the system." & vbCrLf &
                "Try deleting the RFI\'s first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT (TE.time_expense_id) FROM time_expense TE INNER JOIN [user_table] U ON TE.user_id = U.user_id WHERE U.contact_id = '" & contact_id.ToString & "' AND TE.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Time & Expenses to the system." & vbCrLf &
                "Try deleting the Time & Expenses first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT (S.submittal_id) FROM submittal_contact S WHERE S.contact_id = '" & contact_id.ToString & "' AND S.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Submittals to the system." & vbCrLf &
                "Try deleting the Submittals first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(PT.project_task_id) FROM project_task PT WHERE PT.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'" _
                                                   & " AND PT.project_task_id IN (SELECT PTU.task_id FROM project_task_user PTU WHERE PTU.user_id IN (SELECT U.user_id FROM [user_table] U WHERE U.contact_id = '" & contact_id.ToString & "'))", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Tasks to the system." & vbCrLf &
                "Try deleting the Tasks first before attempting to delete this Contact."
        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(I.invoice_id) FROM invoice I WHERE I.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "' AND I.contact_id = '" & contact_id.ToString & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Invoices to the system." & vbCrLf &
                "Try deleting the Invoices first before attempting to delete this Contact."
        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(T.trans_id) FROM [transaction_table] T WHERE T.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "' AND T.contact_id = '" & contact_id.ToString & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Transactions to the system." & vbCrLf &
                "Try deleting the Transactions first before attempting to delete this Contact."

        ElseIf Integer.Parse(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(P.contact_id) FROM [project] P WHERE P.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "' AND P.contact_id = '" & contact_id.ToString & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then

            Return "This Contact can not be deleted." & vbCrLf &
                "This Contact has contributed Projects to the system." & vbCrLf &
                "Try deleting the Projects first before attempting to delete this Contact."

        End If

        Return ""

    End Function


    ''' <summary>
    ''' Deletes one document row by its id through a parameterized statement; it does not use any
    ''' field of this contact.
    ''' </summary>
    Sub DeletedocumentDetail(ByVal doc_id As Guid)

        Dim oNative As New SQLNative
        oNative.AddParameter("@doc_id", SqlDbType.UniqueIdentifier, doc_id)
        oNative.ExecuteSql("Delete document where document_id= @doc_id ", True)

    End Sub

    ''' <summary>
    ''' Deletes one project row by its id through a parameterized statement; it does not use any
    ''' field of this contact.
    ''' </summary>
    Sub DeleteprojectDetail(ByVal id As Guid)

        Dim oNative As New SQLNative
        oNative.AddParameter("@proj_id", SqlDbType.UniqueIdentifier, id)

        oNative.ExecuteSql("Delete  project where project_id=@proj_id", True)

    End Sub


    ''' <summary>
    ''' Shows a single centred, bold, dark-blue message row in an empty GridView. It adds a blank
    ''' row to the caller's DataTable so DataBind produces a row, then replaces that row's cells
    ''' with one cell spanning all columns. The blank row stays in source afterwards, and every
    ''' column must allow DBNull or Rows.Add throws.
    ''' </summary>
    Public Sub ShowNoResultFound(source As DataTable, gv As GridView, text As String)
        If source IsNot Nothing Then
            source.Rows.Add(source.NewRow())
            gv.DataSource = source
            gv.DataBind()
            Dim TotalColumns As Integer = gv.Columns.Count
            gv.Rows(0).Cells.Clear()
            gv.Rows(0).Cells.Add(New TableCell)
            gv.Rows(0).Cells(0).ColumnSpan = TotalColumns
            gv.Rows(0).Cells(0).HorizontalAlign = HorizontalAlign.Center
            gv.Rows(0).Cells(0).ForeColor = System.Drawing.Color.DarkBlue
            gv.Rows(0).Cells(0).Font.Bold = True
            ' The message text is written only when the footer is hidden; with a footer shown the
            ' row stays empty.
            If gv.ShowFooter = False Then
                gv.Rows(0).Cells(0).Text = text.Trim
            End If
        End If
    End Sub

    ''' <summary>
    ''' The DataGrid version of ShowNoResultFound. It has no Nothing check, so source must not be
    ''' Nothing, and it also leaves the added blank row in the caller's table.
    ''' </summary>
    Public Sub ShowNoResultFoundDatagrid(source As DataTable, dg As DataGrid, text As String)
        source.Rows.Add(source.NewRow())
        dg.DataSource = source
        dg.DataBind()

        ' DataGrid.Columns also holds only explicitly declared columns, which sets the span of the
        ' single message cell.
        Dim TotalColumns As Integer = dg.Columns.Count
        dg.Items(0).Cells.Clear()
        dg.Items(0).Cells.Add(New TableCell)

        dg.Items(0).Cells(0).ColumnSpan = TotalColumns
        dg.Items(0).Cells(0).HorizontalAlign = HorizontalAlign.Center
        dg.Items(0).Cells(0).ForeColor = System.Drawing.Color.DarkBlue
        dg.Items(0).Cells(0).Font.Bold = True
        If dg.ShowFooter = False Then
            dg.Items(0).Cells(0).Text = text.Trim
        End If
    End Sub


#End Region

End Class

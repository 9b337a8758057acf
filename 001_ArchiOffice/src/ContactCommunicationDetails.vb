' Maps one row of the communications table onto an object and writes it back. The row is filled
' either by looking up its id or from a reader the caller has already positioned. In both cases
' LoadFromReader copies the columns into fields by position. Insert and update pass every property
' to stored procedures through SQLNative. The two delete helpers act only on the id passed to
' them, never on the object's own fields.
Imports System.Data.SqlClient

Public Class ContactCommunicationDetails


    ''' <summary>
    ''' Each field mirrors one column. A NULL column leaves its field at the default: Guid.Empty for
    ''' Guids, 0 for integers, and String.Empty for the three initialised strings.
    ''' </summary>
    Private _communication_id As Guid
    Private _ol_client_id As Integer
    Private _description As String = String.Empty
    Private _extension As String = String.Empty
    Private _communication_type_id As Guid
    Private _sort_order As Integer
    Private _shuffle As Integer
    Private _address_id As Guid
    Private _contact_id As Guid
    Private _system_type_id As Integer
    Private _qblinkid As String = String.Empty
   
    Public Property communication_id() As Guid
        Get
            Return _communication_id
        End Get
        Set(ByVal value As Guid)
            _communication_id = value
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
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property extension() As String
        Get
            Return _extension
        End Get
        Set(ByVal value As String)
            _extension = value
        End Set
    End Property
    Public Property communication_type_id() As Guid
        Get
            Return _communication_type_id
        End Get
        Set(ByVal value As Guid)
            _communication_type_id = value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Integer)
            _shuffle = value
        End Set
    End Property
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
    Public Property system_type_id() As Integer
        Get
            Return _system_type_id
        End Get
        Set(ByVal value As Integer)
            _system_type_id = value
        End Set
    End Property
    Public Property qblinkid As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property
    ''' <summary>
    ''' Leaves every field at its default, so communication_id stays Guid.Empty until the caller
    ''' sets it before inserting.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal id As Guid)
        ' Looks up a single row by primary key. If no row matches, the reader is closed before the
        ' ApplicationException is thrown, so a failed lookup does not leave a reader open.
        Dim sql As New SQLNative
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, id)
        Dim reader As SqlDataReader = sql.ExecuteSqlReader("SELECT * FROM communications WHERE communication_id = @communication_id")
        If reader.Read Then
            LoadFromReader(reader)
            reader.Close()
        Else
            If Not reader.IsClosed Then
                reader.Close()
            End If
            Throw New ApplicationException("contact does not exist.")
        End If
    End Sub
    ''' <summary>
    ''' The caller must already have called Read on this reader so it sits on a row. The caller
    ''' still owns the reader and must close it, because this constructor does not.
    ''' </summary>
    Public Sub New(ByVal reader As SqlDataReader)
        LoadFromReader(reader)
    End Sub
    ''' <summary>
    ''' Columns are read by ordinal, 0 to 10, so the row must list its columns in this exact order,
    ''' as the SELECT * above does with the table's column order. For example, if description were
    ''' not at position 2, GetString(2) would read the wrong column or throw. A reader that is
    ''' Nothing or closed is silently ignored, and the object keeps its defaults.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            If Not reader.IsDBNull(0) Then _communication_id = reader.GetGuid(0)
            If Not reader.IsDBNull(1) Then _ol_client_id = reader.GetInt32(1)
            If Not reader.IsDBNull(2) Then _description = reader.GetString(2)
            If Not reader.IsDBNull(3) Then _extension = reader.GetString(3)
            If Not reader.IsDBNull(4) Then _communication_type_id = reader.GetGuid(4)
            If Not reader.IsDBNull(5) Then _sort_order = reader.GetInt32(5)
            If Not reader.IsDBNull(6) Then _shuffle = reader.GetInt32(6)
            If Not reader.IsDBNull(7) Then _address_id = reader.GetGuid(7)
            If Not reader.IsDBNull(8) Then _contact_id = reader.GetGuid(8)
            If Not reader.IsDBNull(9) Then _system_type_id = reader.GetInt32(9)
            If Not reader.IsDBNull(10) Then _qblinkid = reader.GetString(10)
        End If
    End Sub

    ''' <summary>
    ''' Sends all eleven properties as parameters. No id is generated here, so communication_id must
    ''' be set beforehand, or the row is written with Guid.Empty.
    ''' </summary>
    Public Sub InsertCommunicatDetails()
        Dim sql As New SQLNative
        Dim sql2 As New Text.StringBuilder
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, communication_id)
        sql.AddParameter("@communication_type_id", SqlDbType.UniqueIdentifier, communication_type_id)
        sql.AddParameter("@description", SqlDbType.NVarChar, description)
        sql.AddParameter("@extension", SqlDbType.NVarChar, extension)
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, address_id)
        sql.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        sql.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        sql.AddParameter("@system_type_id", SqlDbType.Int, system_type_id)
        sql.AddParameter("@qblinkid", SqlDbType.NVarChar, qblinkid)
        sql.ExecuteSP("sp_ContactCommunicationDetailsRevised_INS_byPK")

    End Sub

    ''' <summary>
    ''' Sends the same eleven parameters as the insert. The procedure name suggests it matches the
    ''' row by communication_id, but the procedure's body is not part of this class, so every field
    ''' it updates comes from the object's current state.
    ''' </summary>
    Public Sub UpdateCommunicationDetails()
        Dim sql As New SQLNative
        Dim sql2 As New Text.StringBuilder
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, communication_id)
        sql.AddParameter("@communication_type_id", SqlDbType.UniqueIdentifier, communication_type_id)
        sql.AddParameter("@description", SqlDbType.NVarChar, description)
        sql.AddParameter("@extension", SqlDbType.NVarChar, extension)
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, address_id)
        sql.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        sql.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        sql.AddParameter("@system_type_id", SqlDbType.Int, system_type_id)
        sql.AddParameter("@qblinkid", SqlDbType.NVarChar, qblinkid)


        sql.ExecuteSP("sp_ContactCommunicationDetailsRevised_UPDATE_byPK")
    End Sub


    ''' <summary>
    ''' Ignores the object's own communication_id and deletes only the row whose id is passed in.
    ''' </summary>
    Public Sub DeleteCommunicationDetail(ByVal id As Guid)
        Dim sql As New SQLNative
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, id)
        sql.ExecuteSql("Delete FROM communications WHERE communication_id = @communication_id", True)
    End Sub

    ''' <summary>
    ''' Deletes every communication row linked to the given address, which may be zero rows or many.
    ''' </summary>
    Public Sub DeleteCommmunicationDetailsOfAddressTab(ByVal id As Guid)
        Dim sql As New SQLNative
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, id)
        sql.ExecuteSql("Delete FROM communications WHERE address_id = @address_id", True)
    End Sub

End Class

' Holds one row of the submittal_contact table, linking a contact_id to a submittal_id, and writes
' it the same way as the submittal class. Inserts and updates build a SqlDataAdapter on the
' session's "cnGlobal" connection, let a SqlCommandBuilder supply the write command, and copy only
' the set properties into the row. Deletes send a DELETE through SQLNative, either for one link by
' its own id or for every link of a submittal.
Imports System.Web.HttpContext

Public Class submittal_contact
   Private _submittal_contact_id As Guid
   Property submittal_contact_id() As Guid
      Get
         Return _submittal_contact_id
      End Get
      Set(ByVal value As Guid)
         _submittal_contact_id = value
      End Set
   End Property
   Private _submittal_id As Guid
   Property submittal_id() As Guid
      Get
         Return _submittal_id
      End Get
      Set(ByVal value As Guid)
         _submittal_id = value
      End Set
   End Property
   Private _ol_client_id As Nullable(Of Short)
   Property ol_client_id() As Nullable(Of Short)
      Get
         Return _ol_client_id
      End Get
      Set(ByVal value As Nullable(Of Short))
         _ol_client_id = value
      End Set
   End Property

   Private _contact_id As Guid
   Property contact_id() As Guid
      Get
         Return _contact_id
      End Get
      Set(ByVal value As Guid)
         _contact_id = value
      End Set
   End Property

   Private _ds_submittal_contact As DataSet
   Private _da_submittal_contact As SqlClient.SqlDataAdapter
   Private _cmdBuilder As SqlClient.SqlCommandBuilder

   ''' <summary>
   ''' Inserts a new link row; the empty-result SELECT (WHERE 1=2) supplies only the column layout.
   ''' Guid properties equal to Guid.Empty and an ol_client_id without a value stay DBNull, and True
   ''' is returned once Update completes.
   ''' </summary>
   Function Insert_submittal_contact() As Boolean
      _da_submittal_contact = New SqlClient.SqlDataAdapter("SELECT * FROM submittal_contact WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
      _ds_submittal_contact = New DataSet
      _da_submittal_contact.Fill(_ds_submittal_contact)
      _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_submittal_contact)
      Dim nr As DataRow
      nr = _ds_submittal_contact.Tables(0).NewRow
      nr.BeginEdit()
      If submittal_contact_id <> Nothing Then nr("submittal_contact_id") = submittal_contact_id
      If submittal_id <> Nothing Then nr("submittal_id") = submittal_id
      If contact_id <> Nothing Then nr("contact_id") = contact_id
      If ol_client_id.HasValue Then nr("ol_client_id") = ol_client_id
      nr.EndEdit()
      _ds_submittal_contact.Tables(0).Rows.Add(nr)
      _da_submittal_contact.Update(_ds_submittal_contact)
      Return True
   End Function
   ''' <summary>
   ''' Returns False when no row has submittal_contact_id equal to p_id. Otherwise it overlays the
   ''' set properties on that row and saves it, so an unset property leaves its column unchanged.
   ''' </summary>
   Function Update_submittal_contact(ByVal p_id As Guid) As Boolean
      _da_submittal_contact = New SqlClient.SqlDataAdapter("SELECT * FROM submittal_contact WHERE submittal_contact_id = '" & p_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
      _ds_submittal_contact = New DataSet
      _da_submittal_contact.Fill(_ds_submittal_contact)
      _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_submittal_contact)
      Dim nr As DataRow
      If _ds_submittal_contact.Tables(0).Rows.Count = 0 Then
         Return False
      End If
      nr = _ds_submittal_contact.Tables(0).Rows(0)
      nr.BeginEdit()
      If submittal_contact_id <> Nothing Then nr("submittal_contact_id") = submittal_contact_id
      If submittal_id <> Nothing Then nr("submittal_id") = submittal_id
      If contact_id <> Nothing Then nr("contact_id") = contact_id
      If ol_client_id.HasValue Then nr("ol_client_id") = ol_client_id
      nr.EndEdit()
      ' The builder's UPDATE matches on the values loaded by Fill, so a row changed in the
      ' database in between raises DBConcurrencyException rather than being overwritten.
      _da_submittal_contact.Update(_ds_submittal_contact)
      Return True
   End Function
   ''' <summary>
   ''' Removes one link by its own id and returns True only when the count reported by ExecuteSql is
   ''' nonzero.
   ''' </summary>
   Function Delete_submittal_contact(ByVal p_id As Guid) As Boolean
      Dim str_sql As String = "DELETE FROM submittal_contact WHERE submittal_contact_id = '" & p_id.ToString & "';"
      Dim sq As New SQLNative
      Dim rows As Integer = sq.ExecuteSql(str_sql, False)
      Return rows <> 0
   End Function
   ''' <summary>
   ''' Deletes all link rows of one submittal in a single statement. True means at least one row was
   ''' reported removed, so a submittal with no contacts gives False.
   ''' </summary>
   Function Delete_submittal_contact_By_SubmittalID(ByVal p_id As Guid) As Boolean
      Dim str_sql As String = "DELETE FROM submittal_contact WHERE submittal_id = '" & p_id.ToString & "';"
      Dim sq As New SQLNative
      Dim rows As Integer = sq.ExecuteSql(str_sql, False)
      Return rows <> 0
   End Function

End Class

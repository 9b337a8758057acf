' Holds one row of the submittal table as typed properties and writes it through ADO.NET.
' Insert_submittal and Update_submittal each build a SqlDataAdapter on the SqlConnection kept in
' the web session under "cnGlobal", and let a SqlCommandBuilder derive the write command from the
' adapter's SELECT. Both copy into the row only the properties that carry a value. A caller sets
' the properties first and then calls one of these methods; unset properties leave their columns
' untouched, except planned_submittal_date on update. The two Delete_submittal overloads instead
' send a DELETE statement through SQLNative and report whether any rows were removed.
Imports System.Web.HttpContext
Public Class submittal

   ''' <summary>
   ''' Guid properties like this one use Guid.Empty to mean "not set". The write methods compare
   ''' them with Nothing, which for a Guid is Guid.Empty, and skip the column.
   ''' </summary>
   Private _submittal_id As Guid
   Property submittal_id() As Guid
      Get
         Return _submittal_id
      End Get
      Set(ByVal value As Guid)
         _submittal_id = value
      End Set
   End Property
   ''' <summary>
   ''' Value-typed columns are Nullable so that an unassigned property (HasValue False) can be told
   ''' apart from a real zero or date and left out of the row.
   ''' </summary>
   Private _ol_client_id As Nullable(Of Short)
   Property ol_client_id() As Nullable(Of Short)
      Get
         Return _ol_client_id
      End Get
      Set(ByVal value As Nullable(Of Short))
         _ol_client_id = value
      End Set
   End Property
   Private _event_id As Nullable(Of Long)
   Property event_id() As Nullable(Of Long)
      Get
         Return _event_id
      End Get
      Set(ByVal value As Nullable(Of Long))
         _event_id = value
      End Set
   End Property
   Private _create_date As Nullable(Of DateTime)
   Property create_date() As Nullable(Of DateTime)
      Get
         Return _create_date
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _create_date = value
      End Set
   End Property
   ''' <summary>
   ''' A string property counts as unset only when it is Nothing; an empty string is still written
   ''' to its column.
   ''' </summary>
   Private _csi_nr As String
   Property csi_nr() As String
      Get
         Return _csi_nr
      End Get
      Set(ByVal value As String)
         _csi_nr = value
      End Set
   End Property
   Private _color_selected As String
   Property color_selected() As String
      Get
         Return _color_selected
      End Get
      Set(ByVal value As String)
         _color_selected = value
      End Set
   End Property
   Private _material_selected As String
   Property material_selected() As String
      Get
         Return _material_selected
      End Get
      Set(ByVal value As String)
         _material_selected = value
      End Set
   End Property
   Private _date_returned As Nullable(Of DateTime)
   Property date_returned() As Nullable(Of DateTime)
      Get
         Return _date_returned
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _date_returned = value
      End Set
   End Property
   Private _date_referred As Nullable(Of DateTime)
   Property date_referred() As Nullable(Of DateTime)
      Get
         Return _date_referred
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _date_referred = value
      End Set
   End Property
   Private _date_returned_to_gc As Nullable(Of DateTime)
   Property date_returned_to_gc() As Nullable(Of DateTime)
      Get
         Return _date_returned_to_gc
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _date_returned_to_gc = value
      End Set
   End Property
   Private _nr_copies_rcvd As Nullable(Of Short)
   Property nr_copies_rcvd() As Nullable(Of Short)
      Get
         Return _nr_copies_rcvd
      End Get
      Set(ByVal value As Nullable(Of Short))
         _nr_copies_rcvd = value
      End Set
   End Property
   Private _nr_copies_returned As Nullable(Of Short)
   Property nr_copies_returned() As Nullable(Of Short)
      Get
         Return _nr_copies_returned
      End Get
      Set(ByVal value As Nullable(Of Short))
         _nr_copies_returned = value
      End Set
   End Property
   Private _nr_copies_referred As Nullable(Of Short)
   Property nr_copies_referred() As Nullable(Of Short)
      Get
         Return _nr_copies_referred
      End Get
      Set(ByVal value As Nullable(Of Short))
         _nr_copies_referred = value
      End Set
   End Property
   Private _nr_copies_returned_to_gc As Nullable(Of Short)
   Property nr_copies_returned_to_gc() As Nullable(Of Short)
      Get
         Return _nr_copies_returned_to_gc
      End Get
      Set(ByVal value As Nullable(Of Short))
         _nr_copies_returned_to_gc = value
      End Set
   End Property
   Private _planned_submittal_date As Nullable(Of DateTime)
   Property planned_submittal_date() As Nullable(Of DateTime)
      Get
         Return _planned_submittal_date
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _planned_submittal_date = value
      End Set
   End Property
   Private _user_id As Guid
   Property user_id() As Guid
      Get
         Return _user_id
      End Get
      Set(ByVal value As Guid)
         _user_id = value
      End Set
   End Property
   Private _referred_to As String
   Property referred_to() As String
      Get
         Return _referred_to
      End Get
      Set(ByVal value As String)
         _referred_to = value
      End Set
   End Property
   Private _comments As String
   Property comments() As String
      Get
         Return _comments
      End Get
      Set(ByVal value As String)
         _comments = value
      End Set
   End Property
   Private _submittal_nr As String
   Property submittal_nr() As String
      Get
         Return _submittal_nr
      End Get
      Set(ByVal value As String)
         _submittal_nr = value
      End Set
   End Property
   Private _modify_date As Nullable(Of DateTime)
   Property modify_date() As Nullable(Of DateTime)
      Get
         Return _modify_date
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _modify_date = value
      End Set
   End Property
   Private _status_date As Nullable(Of DateTime)
   Property status_date() As Nullable(Of DateTime)
      Get
         Return _status_date
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _status_date = value
      End Set
   End Property
   Private _submittal_type_id As Guid
   Property submittal_type_id() As Guid
      Get
         Return _submittal_type_id
      End Get
      Set(ByVal value As Guid)
         _submittal_type_id = value
      End Set
   End Property

   Private _created_by_id As Guid
   Property created_by_id() As Guid
      Get
         Return _created_by_id
      End Get
      Set(ByVal value As Guid)
         _created_by_id = value
      End Set
   End Property
   Private _modified_by_id As Guid
   Property modified_by_id() As Guid
      Get
         Return _modified_by_id
      End Get
      Set(ByVal value As Guid)
         _modified_by_id = value
      End Set
   End Property
   Private _clc_event_date As Nullable(Of DateTime)
   Property clc_event_date() As Nullable(Of DateTime)
      Get
         Return _clc_event_date
      End Get
      Set(value As Nullable(Of DateTime))
         _clc_event_date = value
      End Set
   End Property
   Private _clc_project_name As String
   Property clc_project_name() As String
      Get
         Return _clc_project_name
      End Get
      Set(value As String)
         _clc_project_name = value
      End Set
   End Property
   Private _status_id As Guid
   Property status_id() As Guid
      Get
         Return _status_id
      End Get
      Set(value As Guid)
         _status_id = value
      End Set
   End Property
   Private _clc_project_number As String
   Property clc_project_number() As String
      Get
         Return _clc_project_number
      End Get
      Set(value As String)
         _clc_project_number = value
      End Set
   End Property
   Private _clc_contact_name As String
   Property clc_contact_name() As String
      Get
         Return _clc_contact_name
      End Get
      Set(value As String)
         _clc_contact_name = value
      End Set
   End Property
   Private _clc_project_name_full As String
   Property clc_project_name_full() As String
      Get
         Return _clc_project_name_full
      End Get
      Set(value As String)
         _clc_project_name_full = value
      End Set
   End Property
   Private _clc_event_description As String
   Property clc_event_description() As String
      Get
         Return _clc_event_description
      End Get
      Set(value As String)
         _clc_event_description = value
      End Set
   End Property
   Private _responsible_user_id As Guid
   Property responsible_user_id() As Guid
      Get
         Return _responsible_user_id
      End Get
      Set(value As Guid)
         _responsible_user_id = value
      End Set
   End Property
   Private _submitted_by As String
   Property submitted_by() As String
      Get
         Return _submitted_by
      End Get
      Set(value As String)
         _submitted_by = value
      End Set
   End Property
   Private _received_date As Nullable(Of DateTime)
   Property received_date() As Nullable(Of DateTime)
      Get
         Return _received_date
      End Get
      Set(ByVal value As Nullable(Of DateTime))
         _received_date = value
      End Set
   End Property
   ''' <summary>
   ''' The adapter, dataset and command builder are replaced on every Insert or Update call. They
   ''' only carry state between the steps of one call, and each later call discards the previous
   ''' ones.
   ''' </summary>
   Private _ds_submittal As DataSet
   Private _da_submittal As SqlClient.SqlDataAdapter
   Private _cmdBuilder As SqlClient.SqlCommandBuilder

   ''' <summary>
   ''' Adds this object's values as a new submittal row and returns True once the adapter's Update
   ''' finishes. Database errors surface as exceptions, not as a False result.
   ''' </summary>
   Function Insert_submittal() As Boolean
      ' The WHERE 1=2 condition matches no row, so Fill brings back the table's column layout with
      ' zero rows. This gives NewRow the right columns without reading any data.
      _da_submittal = New SqlClient.SqlDataAdapter("SELECT * FROM submittal WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
      _ds_submittal = New DataSet
      ' Fill opens the session connection if it is closed and returns it to its previous state
      ' afterwards; Update behaves the same way.
      _da_submittal.Fill(_ds_submittal)
      ' The builder attaches to the adapter and derives INSERT, UPDATE and DELETE commands from
      ' its SELECT. It must exist before Update is called, or the adapter has no command to send
      ' the new row.
      _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_submittal)
      Dim nr As DataRow
      nr = _ds_submittal.Tables(0).NewRow
      nr.BeginEdit()
      ' Each column is set only when its property has a value; any column skipped here stays
      ' DBNull in the new row.
      If submittal_id <> Nothing Then nr("submittal_id") = submittal_id
      ' ol_client_id is assigned as its string form, so a value of 7 is passed as "7", and the
      ' DataRow converts it to the column's type when assigning.
      If ol_client_id.HasValue Then nr("ol_client_id") = ol_client_id.ToString
      If event_id.HasValue Then nr("event_id") = event_id
      If create_date.HasValue Then nr("create_date") = create_date
      If csi_nr IsNot Nothing Then nr("csi_nr") = csi_nr
      If color_selected IsNot Nothing Then nr("color_selected") = color_selected
      If material_selected IsNot Nothing Then nr("material_selected") = material_selected
      If date_returned.HasValue Then nr("date_returned") = date_returned
      If date_referred.HasValue Then nr("date_referred") = date_referred
      If date_returned_to_gc.HasValue Then nr("date_returned_to_gc") = date_returned_to_gc
      If nr_copies_rcvd.HasValue Then nr("nr_copies_rcvd") = nr_copies_rcvd
      If nr_copies_returned.HasValue Then nr("nr_copies_returned") = nr_copies_returned
      If nr_copies_referred.HasValue Then nr("nr_copies_referred") = nr_copies_referred
      If nr_copies_returned_to_gc.HasValue Then nr("nr_copies_returned_to_gc") = nr_copies_returned_to_gc
      If planned_submittal_date.HasValue Then nr("planned_submittal_date") = planned_submittal_date
      If user_id <> Nothing Then nr("user_id") = user_id
      If referred_to IsNot Nothing Then nr("referred_to") = referred_to
      If comments IsNot Nothing Then nr("comments") = comments
      If submittal_nr IsNot Nothing Then nr("submittal_nr") = submittal_nr
      If modify_date.HasValue Then nr("modify_date") = modify_date
      If status_date.HasValue Then nr("status_date") = status_date
      If submittal_type_id <> Nothing Then nr("submittal_type_id") = submittal_type_id
      If created_by_id <> Nothing Then nr("created_by_id") = created_by_id
      If modified_by_id <> Nothing Then nr("modified_by_id") = modified_by_id
      If clc_event_date.HasValue Then nr("clc_event_date") = clc_event_date
      If clc_project_name IsNot Nothing Then nr("clc_project_name") = clc_project_name
      If status_id <> Nothing Then nr("status_id") = status_id
      If clc_project_number IsNot Nothing Then nr("clc_project_number") = clc_project_number
      If clc_contact_name IsNot Nothing Then nr("clc_contact_name") = clc_contact_name
      If clc_project_name_full IsNot Nothing Then nr("clc_project_name_full") = clc_project_name_full
      If clc_event_description IsNot Nothing Then nr("clc_event_description") = clc_event_description
      If responsible_user_id <> Nothing Then nr("responsible_user_id") = responsible_user_id
      If submitted_by IsNot Nothing Then nr("submitted_by") = submitted_by
      If received_date.HasValue Then nr("received_date") = received_date
      nr.EndEdit()
      ' The row is added to the table after EndEdit, so the adapter sees it in the Added state and
      ' runs the generated INSERT for it.
      _ds_submittal.Tables(0).Rows.Add(nr)
      ' Update sends each row by its state; here the table holds just the one Added row, so one
      ' INSERT is issued.
      _da_submittal.Update(_ds_submittal)
      Return True
   End Function
   ''' <summary>
   ''' Loads the submittal row whose submittal_id equals p_id, overlays the properties that carry a
   ''' value, and saves it. Returns False only when no such row exists, and True otherwise.
   ''' </summary>
   Function Update_submittal(ByVal p_id As Guid) As Boolean
      ' p_id is placed in the query as the Guid's hyphenated string form inside quotes and
      ' compared with the submittal_id column.
      _da_submittal = New SqlClient.SqlDataAdapter("SELECT * FROM submittal WHERE submittal_id = '" & p_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
      _ds_submittal = New DataSet
      _da_submittal.Fill(_ds_submittal)
      _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_submittal)
      Dim nr As DataRow
      ' An unknown id ends the call before anything is written; this is the only path that returns
      ' False.
      If _ds_submittal.Tables(0).Rows.Count = 0 Then
         Return False
      End If
      ' Only the first returned row is edited, and the adapter's Update later saves it as a
      ' Modified row through the builder's UPDATE command.
      nr = _ds_submittal.Tables(0).Rows(0)
      nr.BeginEdit()
      ' If submittal_id is non-empty, it is written back into the loaded row. The same value
      ' leaves the key unchanged, while a different value would change the stored key of the row
      ' loaded for p_id.
      If submittal_id <> Nothing Then nr("submittal_id") = submittal_id
      If ol_client_id.HasValue Then nr("ol_client_id") = ol_client_id
      If event_id.HasValue Then nr("event_id") = event_id
      If create_date.HasValue Then nr("create_date") = create_date
      If csi_nr IsNot Nothing Then nr("csi_nr") = csi_nr
      If color_selected IsNot Nothing Then nr("color_selected") = color_selected
      If material_selected IsNot Nothing Then nr("material_selected") = material_selected
      If date_returned.HasValue Then nr("date_returned") = date_returned
      If date_referred.HasValue Then nr("date_referred") = date_referred
      If date_returned_to_gc.HasValue Then nr("date_returned_to_gc") = date_returned_to_gc
      If nr_copies_rcvd.HasValue Then nr("nr_copies_rcvd") = nr_copies_rcvd
      If nr_copies_returned.HasValue Then nr("nr_copies_returned") = nr_copies_returned
      If nr_copies_referred.HasValue Then nr("nr_copies_referred") = nr_copies_referred
      If nr_copies_returned_to_gc.HasValue Then nr("nr_copies_returned_to_gc") = nr_copies_returned_to_gc
      ' planned_submittal_date is the one column an update can clear. When the property has no
      ' value the column is set to DBNull, so a stored planned date becomes NULL unless the caller
      ' sets this property before updating.
      If planned_submittal_date.HasValue Then
         nr("planned_submittal_date") = planned_submittal_date
      Else
         nr("planned_submittal_date") = DBNull.Value
      End If
      If user_id <> Nothing Then nr("user_id") = user_id
      If referred_to IsNot Nothing Then nr("referred_to") = referred_to
      If comments IsNot Nothing Then nr("comments") = comments
      If submittal_nr IsNot Nothing Then nr("submittal_nr") = submittal_nr
      ' Apart from planned_submittal_date, an unset property leaves its column at the value loaded
      ' by Fill, so this method cannot clear those columns to NULL.
      If modify_date.HasValue Then nr("modify_date") = modify_date
      If status_date.HasValue Then nr("status_date") = status_date
      If submittal_type_id <> Nothing Then nr("submittal_type_id") = submittal_type_id
      If created_by_id <> Nothing Then nr("created_by_id") = created_by_id
      If modified_by_id <> Nothing Then nr("modified_by_id") = modified_by_id
      If clc_event_date.HasValue Then nr("clc_event_date") = clc_event_date
      If clc_project_name IsNot Nothing Then nr("clc_project_name") = clc_project_name
      If status_id <> Nothing Then nr("status_id") = status_id
      If clc_project_number IsNot Nothing Then nr("clc_project_number") = clc_project_number
      If clc_contact_name IsNot Nothing Then nr("clc_contact_name") = clc_contact_name
      If clc_project_name_full IsNot Nothing Then nr("clc_project_name_full") = clc_project_name_full
      If clc_event_description IsNot Nothing Then nr("clc_event_description") = clc_event_description
      If responsible_user_id <> Nothing Then nr("responsible_user_id") = responsible_user_id
      If submitted_by IsNot Nothing Then nr("submitted_by") = submitted_by
      If received_date.HasValue Then nr("received_date") = received_date
      nr.EndEdit()
      ' The builder's generated UPDATE matches the row by its originally loaded values. If the
      ' record changed in the database after Fill, the adapter raises DBConcurrencyException
      ' instead of overwriting it.
      _da_submittal.Update(_ds_submittal)
      Return True
   End Function
   ''' <summary>
   ''' Removes the submittal whose submittal_id equals p_id through SQLNative.ExecuteSql. Returns
   ''' True when the count it reports is nonzero, so an id that matches no row gives False.
   ''' </summary>
   Function Delete_submittal(ByVal p_id As Guid) As Boolean
      Dim str_sql As String = "DELETE FROM submittal WHERE submittal_id = '" & p_id.ToString & "';"
      Dim sq As New SQLNative
      Dim rows As Integer = sq.ExecuteSql(str_sql, False)
      Return rows <> 0
   End Function
   ''' <summary>
   ''' This overload deletes by note_id and project_id together, matching rows only when both
   ''' columns equal the given Guids. It likewise returns whether the reported count is nonzero.
   ''' </summary>
   Function Delete_submittal(ByVal note_id As Guid, ByVal project_id As Guid) As Boolean
      Dim str_sql As String = "DELETE FROM submittal WHERE note_id = '" & note_id.ToString & "' AND project_id='" & project_id.ToString & "';"
      Dim sq As New SQLNative
      Dim rows As Integer = sq.ExecuteSql(str_sql, False)
      Return rows <> 0
   End Function

End Class

' Maps one row of the pref_communication_types table to typed fields and writes it to the database
' through ADO.NET. Callers set only the properties they want stored, then call the insert, update
' or delete function. Insert and update build a SqlDataAdapter over the SqlConnection kept in the
' ASP.NET session under "cnGlobal", fill a DataSet, and let a SqlCommandBuilder generate the write
' command. They copy only the fields that have been set, so unset columns are left empty on insert
' and unchanged on update. Delete runs a plain SQL statement through SQLNative instead of the
' adapter.
Imports Microsoft.VisualBasic

Public Class pref_communication_types

#Region " Declaration "

    ''' <summary>
    ''' These three are rebuilt on every insert or update call, so each call works on its own fresh
    ''' DataSet and its own generated commands.
    ''' </summary>
    Private _ds_pref_communication_types As DataSet
    Private _da_pref_communication_types As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

	Private _communication_type_id As Guid
	''' <summary>
	''' Nothing in these Nullable fields means "not set". The Integer getters below read .Value, so
	''' reading a property that was never set throws InvalidOperationException.
	''' </summary>
	Private _ol_client_id As Nullable(Of Integer)
	Private _addflag As Nullable(Of Integer)
	Private _description As String
	Private _item_image As Nullable(Of Integer)
	Private _sort_order As Nullable(Of Integer)
	Private _shuffle As Nullable(Of Integer)
	Private _system_type_id As Nullable(Of Integer)
	Private _is_system_type As Nullable(Of Integer)

#End Region

    ''' <summary>
    ''' Starts with every field unset, so a new object writes no columns until properties are
    ''' assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

#Region " Property "

    Public Property communication_type_id() As Guid
        Get
            Return _communication_type_id
        End Get
        Set(ByVal Value As Guid)
            _communication_type_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.Value
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Public Property addflag() As Integer
        Get
            Return _addflag.Value
        End Get
        Set(ByVal Value As Integer)
            _addflag = Value
        End Set
    End Property

    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Enum Image_Type_Vale

         blank_image__png = 0
         comm_email__png = 2
         comm_fax__png = 4
         comm_Home__png = 5
         comm_mobile__gif = 6
         comm_mobile__png = 7
         comm_other__gif = 8
         comm_Pager__png = 9
         comm_Phone__png = 10
         comm_skype__png = 11
         comm_web__png = 12
         comm_Work__png = 13
    End Enum


    Public Property item_image() As Integer
        Get
          Return _item_image.Value
        End Get
        Set(ByVal Value As Integer)
            _item_image = Value
        End Set
    End Property

    Public Property sort_order() As Integer
        Get
            Return _sort_order.Value
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property

  

    Public Property shuffle() As Integer
        Get
            Return _shuffle.Value
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property

    Public Property system_type_id() As Integer
        Get
            Return _system_type_id.Value
        End Get
        Set(ByVal Value As Integer)
            _system_type_id = Value
        End Set
    End Property

    Public Property is_system_type() As Integer
        Get
            Return _is_system_type.Value
        End Get
        Set(ByVal Value As Integer)
            _is_system_type = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Resets every field to Nothing. For the Guid this is its default value, which Insert and
    ''' Update treat as unset and do not write.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
    _communication_type_id = Nothing
    _ol_client_id = Nothing
    _addflag = Nothing
    _description = Nothing
    _item_image = Nothing
    _sort_order = Nothing
    _shuffle = Nothing
    _system_type_id = Nothing
    _is_system_type = Nothing
    End Sub

    Public Function Insert_pref_communication_types() As Boolean

        ' The condition 1=2 matches no row, so Fill loads only the column schema. That gives an
        ' empty table to create the new row in and a SELECT for the command builder to derive the
        ' INSERT from.
        _da_pref_communication_types = New SqlClient.SqlDataAdapter("SELECT * FROM pref_communication_types WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_pref_communication_types = New DataSet
        _da_pref_communication_types.Fill(_ds_pref_communication_types)
        ' The builder attaches itself to the adapter and supplies the INSERT, UPDATE and DELETE
        ' commands when Update runs, so it must exist before Update is called.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_communication_types)

        Dim row As DataRow
        row = _ds_pref_communication_types.Tables(0).NewRow

        row.BeginEdit()
        ' A Guid compared to Nothing is compared to its default value, so an id left at the
        ' default is not written to the row.
        If Not Me._communication_type_id = Nothing Then
            row("communication_type_id") = Me._communication_type_id
        End If
        If Not Me._ol_client_id Is Nothing Then
            row("ol_client_id") = Me._ol_client_id
        End If
        If Not Me._addflag Is Nothing Then
            row("addflag") = Me._addflag
        End If
        If Not Me._description Is Nothing Then
            row("description") = Me._description
        End If
        If Not Me._item_image Is Nothing Then
            row("item_image") = Me._item_image
        End If
        If Not Me._sort_order Is Nothing Then
            row("sort_order") = Me._sort_order
        End If
        If Not Me._shuffle Is Nothing Then
            row("shuffle") = Me._shuffle
        End If
        If Not Me._system_type_id Is Nothing Then
            row("system_type_id") = Me._system_type_id
        End If
        If Not Me._is_system_type Is Nothing Then
            row("is_system_type") = Me._is_system_type
        End If

        row.EndEdit()
        ' Adding the row puts it in the Added state, so Update sends exactly one INSERT for it.
        ' The function returns True whenever no exception is thrown; database errors surface as
        ' exceptions rather than as False.
        _ds_pref_communication_types.Tables(0).Rows.Add(row)
        _da_pref_communication_types.Update(_ds_pref_communication_types)
               
        Return True

    End Function

    Public Function Update_pref_communication_types(ByVal p_id As Guid) As Boolean

        ' Loads the existing row by id; its current values stay in place for every field this
        ' object has not set.
        _da_pref_communication_types = New SqlClient.SqlDataAdapter("SELECT * FROM pref_communication_types WHERE communication_type_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_pref_communication_types = New DataSet
        _da_pref_communication_types.Fill(_ds_pref_communication_types)
        ' To generate an UPDATE, SqlCommandBuilder needs the SELECT to return a primary key or
        ' unique column from the table.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_communication_types)



        ' If there are no corresponding records in the database; return false and end method.
        If _ds_pref_communication_types.Tables(0).Rows.Count = 0 Then
            Return False
        End If
              

        Dim row As DataRow
        row = _ds_pref_communication_types.Tables(0).Rows(0) 'only 1 row in the DS referring to the 1 row in the database; so (0)

        row.BeginEdit()
        If Not Me._communication_type_id = Nothing Then
            row("communication_type_id") = Me._communication_type_id
        End If
        If Not Me._ol_client_id Is Nothing Then
            row("ol_client_id") = Me._ol_client_id
        End If
        If Not Me._addflag Is Nothing Then
            row("addflag") = Me._addflag
        End If
        If Not Me._description Is Nothing Then
            row("description") = Me._description
        End If
        If Not Me._item_image Is Nothing Then
            row("item_image") = Me._item_image
        End If
        If Not Me._sort_order Is Nothing Then
            row("sort_order") = Me._sort_order
        End If
        If Not Me._shuffle Is Nothing Then
            row("shuffle") = Me._shuffle
        End If
        If Not Me._system_type_id Is Nothing Then
            row("system_type_id") = Me._system_type_id
        End If
        If Not Me._is_system_type Is Nothing Then
            row("is_system_type") = Me._is_system_type
        End If
        ' Any assignment above marks the row Modified, so Update issues one UPDATE. If no field
        ' was set, the row stays Unchanged, Update sends nothing, and True is still returned.
        row.EndEdit()

        _da_pref_communication_types.Update(_ds_pref_communication_types)

        Return True

    End Function

	Public Function Delete_pref_communication_types(ByVal p_id As Guid) As Boolean

		Dim sql As String

		' Builds a single DELETE that targets the row by id.
		sql = "DELETE FROM pref_communication_types" _
		& " WHERE communication_type_id = '" & p_id.ToString & "';"

		Dim oSQLNative As New SQLNative
		Dim iNoOfRecords As Integer
		' A result of 0 is reported as False, and any other result as True.
		iNoOfRecords = oSQLNative.ExecuteSql(sql, False)
		If iNoOfRecords = 0 Then
		Return False
		End If

		Return True

	End Function

End Class

' Maps one security_group row to typed properties and saves it with a set-then-save pattern.
' Fields the caller sets are copied into a DataRow and unset ones are skipped. A SqlCommandBuilder
' over a SELECT on the session connection "cnGlobal" produces the INSERT or UPDATE. Delete and the
' default reset instead send SQL text through SQLNative.ExecuteSql. The reset reads the same
' is_default and ol_client_id state that the writes use.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
' ***********************************************************************
' Class			: security_group
' Description	: Handles all Inserts, Updates and Deletes for the 
'                               security_group Database Table. 
' ***********************************************************************

Public Class security_group

#Region "Private DB related structures"
	''' <summary>
	''' Replaced on every insert or update call. The builder must outlive the Fill because it
	''' provides the adapter's write command when Update runs.
	''' </summary>
	Private _ds_security_group As DataSet
	Private _da_security_group As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
#End Region

	Sub New()
		' Leaves each nullable without a value and each Guid at its default, which the write
		' methods read as "not set".
		fpSetVariableToNothing()
	End Sub

#Region "Database Fields"
	' tblsecurity_group fields
	Private _security_group_id As Guid
	Public Property security_group_id() As Guid
		Get
			Return _security_group_id
		End Get
		Set(ByVal Value As Guid)
			_security_group_id = Value
		End Set
	End Property
	Private _ol_client_id As Int32?
	''' <summary>
	''' Nullable so that an unset client differs from 0. The reset uses whether it has a value to
	''' choose between a per-client and a table-wide UPDATE. Reading the property before a set
	''' throws InvalidOperationException.
	''' </summary>
	Public Property ol_client_id() As Int32
		Get
			Return _ol_client_id.Value
		End Get
		Set(ByVal Value As Int32)
			_ol_client_id = Value
		End Set
	End Property
	Private _name As String
	Public Property name() As String
		Get
			Return _name
		End Get
		Set(ByVal Value As String)
			_name = Value
		End Set
	End Property
	Private _sort_order As Int32?
	Public Property sort_order() As Int32
		Get
			Return _sort_order.Value
		End Get
		Set(ByVal Value As Int32)
			_sort_order = Value
		End Set
	End Property
	Private _shuffle As Int32?
	Public Property shuffle() As Int32
		Get
			Return _shuffle.Value
		End Get
		Set(ByVal Value As Int32)
			_shuffle = Value
		End Set
	End Property
	Private _is_default As Int32?
	''' <summary>
	''' The reset reads this property, not the field, so calling the reset before is_default is set
	''' throws InvalidOperationException.
	''' </summary>
	Public Property is_default() As Int32
		Get
			Return _is_default.Value
		End Get
		Set(ByVal Value As Int32)
			_is_default = Value
		End Set
	End Property
	Private _description As String
	Public Property description() As String
		Get
			Return _description
		End Get
		Set(ByVal Value As String)
			_description = Value
		End Set
	End Property

#End Region

#Region "General Private Functions"
	Private Sub fpSetVariableToNothing()
		_security_group_id = Nothing
		_ol_client_id = Nothing
		_name = Nothing
		_sort_order = Nothing
		_shuffle = Nothing
		_is_default = Nothing
		_description = Nothing

	End Sub
#End Region

#Region "Public Insert/Update/Delete procedures"
	Public Function Insert_security_group() As Boolean
		'*******************************************************************
		'Creates a record in the security_group table. If successfull,
		'returns TRUE.
		'*******************************************************************
		_da_security_group = New SqlDataAdapter("SELECT * FROM security_group WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_security_group = New DataSet
		' WHERE 1=2 yields no rows, only the column schema that NewRow and the builder's INSERT
		' depend on.
		_da_security_group.Fill(_ds_security_group)

		_cmdBuilder = New SqlCommandBuilder(_da_security_group)

		'**** Add columns ****
		Dim dr As DataRow = _ds_security_group.Tables(0).NewRow

		dr.BeginEdit()

		' A Guid still at its default is skipped, leaving DBNull in that column of the new row.
		If _security_group_id <> Nothing Then
			dr("security_group_id") = (_security_group_id)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If
		If _name IsNot Nothing Then
			dr("name") = (_name)
		End If
		If _sort_order IsNot Nothing Then
			dr("sort_order") = (_sort_order)
		End If
		If _shuffle IsNot Nothing Then
			dr("shuffle") = (_shuffle)
		End If
		' The check tests presence, not value, so is_default = 0 is written like any other set
		' value.
		If _is_default IsNot Nothing Then
			dr("is_default") = (_is_default)
		End If
		If _description IsNot Nothing Then
			dr("description") = (_description)
		End If


		dr.EndEdit()

		_ds_security_group.Tables(0).Rows.Add(dr)
		' Writes the single Added row. Failures come back as exceptions, so the method returns
		' True or throws.
		_da_security_group.Update(_ds_security_group)
		Return True
	End Function

	Public Function Update_security_group(ByVal p_id As Guid) As Boolean
		'*******************************************************************
		'Update a security_group record. Will return TRUE if successfull
		'or FALSE if the record couldn't be updated.
		'*******************************************************************
		_da_security_group = New SqlDataAdapter("SELECT * FROM security_group WHERE security_group_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_security_group = New DataSet
		_da_security_group.Fill(_ds_security_group)
		_cmdBuilder = New SqlCommandBuilder(_da_security_group)

		' No matching row means nothing is written and False is returned.
		If _ds_security_group.Tables(0).Rows.Count = 0 Then
			Return False
		End If

		Dim dr As DataRow = _ds_security_group.Tables(0).Rows(0)

		dr.BeginEdit()

		' A set security_group_id replaces the key of the row loaded by p_id.
		If _security_group_id <> Nothing Then
			dr("security_group_id") = (_security_group_id)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If
		If _name IsNot Nothing Then
			dr("name") = (_name)
		End If
		If _sort_order IsNot Nothing Then
			dr("sort_order") = (_sort_order)
		End If
		If _shuffle IsNot Nothing Then
			dr("shuffle") = (_shuffle)
		End If
		If _is_default IsNot Nothing Then
			dr("is_default") = (_is_default)
		End If
		If _description IsNot Nothing Then
			dr("description") = (_description)
		End If


		dr.EndEdit()

		' The generated UPDATE needs a primary key or unique column in the SELECT result. By
		' default it throws DBConcurrencyException if the row changed after Fill. Unset fields
		' keep their stored values.
		_da_security_group.Update(_ds_security_group)

		Return True
	End Function


	Public Function Delete_security_group(ByVal p_id As Guid) As Boolean
		' The Guid is formatted with ToString and quoted into the SQL text.
		Dim strSql As String = "DELETE FROM security_group WHERE security_group_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function
	''' <summary>
	''' Clears the is_default flag for this instance's client when this instance has is_default set to a
	''' nonzero value. When is_default is zero, it returns False without touching the table.
	''' </summary>
	Public Function Reset_Default_Field_security_group() As Boolean
		Dim ReturnValue As Boolean
		' Any nonzero value, such as 1 or -1, triggers the reset.
		If is_default <> 0 Then
			' When ol_client_id is set, only that client's rows are reset, otherwise every row,
			' including this group if it is already saved. Call this before the insert or
			' update that sets the new default, or that flag is cleared too.
			Dim strSql As String = "UPDATE security_group SET is_default= 0"
			If _ol_client_id.HasValue Then
				' Int32.ToString gives plain digits, so ol_client_id 7 produces "UPDATE
				' security_group SET is_default= 0 WHERE ol_client_id = 7;".
				strSql &= " WHERE ol_client_id = " & _ol_client_id.Value.ToString
			End If
			strSql &= ";"
			Dim _utils As New SQLNative
			' The result of ExecuteSql is only compared with 0.
			ReturnValue = _utils.ExecuteSql(strSql, False) <> 0
		Else
			' Here False means no statement was sent, which a caller cannot tell apart from a sent
			' statement whose ExecuteSql result was 0.
			ReturnValue = False
		End If
		Return ReturnValue
	End Function

#End Region

End Class

' Maps one security_group_privilege row, which pairs a security group id with a security privilege
' id and carries an is_allowed flag and a client id. Insert and update copy the set fields into a
' DataRow loaded from a SELECT on the session connection "cnGlobal", and a SqlCommandBuilder
' writes it. Unset fields are skipped. Deletion goes through SQLNative.ExecuteSql, either for one
' row by its own id or for every row of one security group.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
' ***********************************************************************
' Class			: security_group_privilege
' Description	: Handles all Inserts, Updates and Deletes for the 
'                               security_group_privilege Database Table. 
' ***********************************************************************

Public Class security_group_privilege

#Region "Private DB related structures"
	''' <summary>
	''' Rebuilt on each insert or update. The builder stays bound to the adapter so that Update can
	''' use the INSERT or UPDATE it generates.
	''' </summary>
	Private _ds_security_group_privilege As DataSet
	Private _da_security_group_privilege As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
#End Region

	Sub New()
		' Puts every field in the unset state the write methods check: nullables without a value
		' and Guids at their default.
		fpSetVariableToNothing()
	End Sub

#Region "Database Fields"
	' tblsecurity_group_privilege fields
	Private _security_group_privilege_id As Guid
	Public Property security_group_privilege_id() As Guid
		Get
			Return _security_group_privilege_id
		End Get
		Set(ByVal Value As Guid)
			_security_group_privilege_id = Value
		End Set
	End Property
	Private _security_group_id As Guid
	Public Property security_group_id() As Guid
		Get
			Return _security_group_id
		End Get
		Set(ByVal Value As Guid)
			_security_group_id = Value
		End Set
	End Property
	Private _security_privilege_id As Guid
	Public Property security_privilege_id() As Guid
		Get
			Return _security_privilege_id
		End Get
		Set(ByVal Value As Guid)
			_security_privilege_id = Value
		End Set
	End Property
	Private _is_allowed As Int32?
	''' <summary>
	''' Nullable so that an unset flag differs from 0. Reading the property before a set throws
	''' InvalidOperationException.
	''' </summary>
	Public Property is_allowed() As Int32
		Get
			Return _is_allowed.Value
		End Get
		Set(ByVal Value As Int32)
			_is_allowed = Value
		End Set
	End Property
	Private _ol_client_id As Int32?
	Public Property ol_client_id() As Int32
		Get
			Return _ol_client_id.Value
		End Get
		Set(ByVal Value As Int32)
			_ol_client_id = Value
		End Set
	End Property

#End Region

#Region "General Private Functions"
	Private Sub fpSetVariableToNothing()
		_security_group_privilege_id = Nothing
		_security_group_id = Nothing
		_security_privilege_id = Nothing
		_is_allowed = Nothing
		_ol_client_id = Nothing

	End Sub
#End Region

#Region "Public Insert/Update/Delete procedures"
	Public Function Insert_security_group_privilege() As Boolean
		'*******************************************************************
		'Creates a record in the security_group_privilege table. If successfull,
		'returns TRUE.
		'*******************************************************************
		_da_security_group_privilege = New SqlDataAdapter("SELECT * FROM security_group_privilege WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_security_group_privilege = New DataSet
		' The WHERE 1=2 query returns only the schema, which supplies NewRow's columns and the
		' builder's INSERT.
		_da_security_group_privilege.Fill(_ds_security_group_privilege)

		_cmdBuilder = New SqlCommandBuilder(_da_security_group_privilege)

		'**** Add columns ****
		Dim dr As DataRow = _ds_security_group_privilege.Tables(0).NewRow

		dr.BeginEdit()

		' Each of the three Guid fields is skipped while at its default. A row saved without a
		' security_group_id or security_privilege_id keeps DBNull in that column.
		If _security_group_privilege_id <> Nothing Then
			dr("security_group_privilege_id") = (_security_group_privilege_id)
		End If
		If _security_group_id <> Nothing Then
			dr("security_group_id") = (_security_group_id)
		End If
		If _security_privilege_id <> Nothing Then
			dr("security_privilege_id") = (_security_privilege_id)
		End If
		' HasValue is the test here, so is_allowed = 0 is written and only an unset flag is left
		' out.
		If _is_allowed IsNot Nothing Then
			dr("is_allowed") = (_is_allowed)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If

		dr.EndEdit()

		_ds_security_group_privilege.Tables(0).Rows.Add(dr)
		' Inserts the one Added row. Errors arrive as exceptions, so a call returns True or
		' throws.
		_da_security_group_privilege.Update(_ds_security_group_privilege)
		Return True
	End Function

	Public Function Update_security_group_privilege(ByVal p_id As Guid) As Boolean
		'*******************************************************************
		'Update a security_group_privilege record. Will return TRUE if successfull
		'or FALSE if the record couldn't be updated.
		'*******************************************************************
		_da_security_group_privilege = New SqlDataAdapter("SELECT * FROM security_group_privilege WHERE security_group_privilege_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_security_group_privilege = New DataSet
		_da_security_group_privilege.Fill(_ds_security_group_privilege)
		_cmdBuilder = New SqlCommandBuilder(_da_security_group_privilege)

		' No row with p_id: nothing changes and False is returned.
		If _ds_security_group_privilege.Tables(0).Rows.Count = 0 Then
			Return False
		End If

		Dim dr As DataRow = _ds_security_group_privilege.Tables(0).Rows(0)

		dr.BeginEdit()

		' Setting the row's own id before an update moves the loaded row to that new key.
		If _security_group_privilege_id <> Nothing Then
			dr("security_group_privilege_id") = (_security_group_privilege_id)
		End If
		If _security_group_id <> Nothing Then
			dr("security_group_id") = (_security_group_id)
		End If
		If _security_privilege_id <> Nothing Then
			dr("security_privilege_id") = (_security_privilege_id)
		End If
		If _is_allowed IsNot Nothing Then
			dr("is_allowed") = (_is_allowed)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If

		dr.EndEdit()

		' The UPDATE derived from the SELECT needs a primary key or unique column in the result.
		' By default it throws DBConcurrencyException when the row changed after Fill. Unset
		' fields keep their stored values.
		_da_security_group_privilege.Update(_ds_security_group_privilege)

		Return True
	End Function



	Public Function Delete_security_group_privilege(ByVal p_id As Guid) As Boolean
		' Removes at most the row whose own id is p_id and reports True when ExecuteSql returns
		' nonzero.
		Dim strSql As String = "DELETE FROM security_group_privilege WHERE security_group_privilege_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function


	Public Function Delete_security_group_privilege_by_group_id(ByVal p_id As Guid) As Boolean
		' Matches on security_group_id, so one statement removes every privilege row of that
		' group, whether there are none or many.
		Dim strSql As String = "DELETE FROM security_group_privilege WHERE security_group_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function


#End Region

End Class

' Maps one value_lists_values row to typed properties and writes it through ADO.NET. The caller
' sets any of its fifteen fields, then calls Insert_value_lists_values or
' Update_value_lists_values. Each builds a fresh SqlDataAdapter on the session connection
' "cnGlobal", copies only the set fields into a DataRow, and lets a SqlCommandBuilder produce the
' INSERT or UPDATE. The row key is the Guid vl_values_id, while vl_id and the other numeric fields
' are nullable Int32 values that can be left out. Deletion by key goes through
' SQLNative.ExecuteSql.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
' ***********************************************************************
' Class			: value_lists_values
' Description	: Handles all Inserts, Updates and Deletes for the 
'                               value_lists_values Database Table. 
' ***********************************************************************

Public Class value_lists_values

#Region "Private DB related structures"
	''' <summary>
	''' Replaced on every insert or update. The builder must remain tied to the adapter until
	''' Update, because it provides the write command.
	''' </summary>
	Private _ds_value_lists_values As DataSet
	Private _da_value_lists_values As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
#End Region

	Sub New()
		' Clears all fifteen fields to the unset state the write methods check: no value for
		' nullables, default for the Guid, Nothing for strings.
		fpSetVariableToNothing()
	End Sub

#Region "Database Fields"
	' tblvalue_lists_values fields
	Private _vl_values_id As Guid
	Public Property vl_values_id() As Guid
		Get
			Return _vl_values_id
		End Get
		Set(ByVal Value As Guid)
			_vl_values_id = Value
		End Set
	End Property
	Private _vl_id As Int32?
	''' <summary>
	''' vl_id is a nullable Int32, separate from the Guid key vl_values_id. Reading it before a set
	''' throws InvalidOperationException.
	''' </summary>
	Public Property vl_id() As Int32
		Get
			Return _vl_id.Value
		End Get
		Set(ByVal Value As Int32)
			_vl_id = Value
		End Set
	End Property
	Private _tmp_id As Int32?
	Public Property tmp_id() As Int32
		Get
			Return _tmp_id.Value
		End Get
		Set(ByVal Value As Int32)
			_tmp_id = Value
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
	Private _qb_type As String
	Public Property qb_type() As String
		Get
			Return _qb_type
		End Get
		Set(ByVal Value As String)
			_qb_type = Value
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
	Private _name As String
	Public Property name() As String
		Get
			Return _name
		End Get
		Set(ByVal Value As String)
			_name = Value
		End Set
	End Property
	Private _is_system As Int32?
	''' <summary>
	''' Stored as Int32 rather than Boolean, so any integer can be set. Like the other flag
	''' properties, its getter throws if the flag was never set.
	''' </summary>
	Public Property is_system() As Int32
		Get
			Return _is_system.Value
		End Get
		Set(ByVal Value As Int32)
			_is_system = Value
		End Set
	End Property
	Private _is_default As Int32?
	Public Property is_default() As Int32
		Get
			Return _is_default.Value
		End Get
		Set(ByVal Value As Int32)
			_is_default = Value
		End Set
	End Property
	Private _is_active As Int32?
	Public Property is_active() As Int32
		Get
			Return _is_active.Value
		End Get
		Set(ByVal Value As Int32)
			_is_active = Value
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
	Private _code As String
	''' <summary>
	''' Strings are skipped by the write methods only when Nothing, so assigning any string value,
	''' empty or not, causes it to be written.
	''' </summary>
	Public Property code() As String
		Get
			Return _code
		End Get
		Set(ByVal Value As String)
			_code = Value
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
	Private _addflag As Int32?
	Public Property addflag() As Int32
		Get
			Return _addflag.Value
		End Get
		Set(ByVal Value As Int32)
			_addflag = Value
		End Set
	End Property

#End Region

#Region "General Private Functions"
	Private Sub fpSetVariableToNothing()
		_vl_values_id = Nothing
		_vl_id = Nothing
		_tmp_id = Nothing
		_sort_order = Nothing
		_shuffle = Nothing
		_qb_type = Nothing
		_ol_client_id = Nothing
		_name = Nothing
		_is_system = Nothing
		_is_default = Nothing
		_is_active = Nothing
		_description = Nothing
		_code = Nothing
		_category = Nothing
		_addflag = Nothing

	End Sub
#End Region

#Region "Public Insert/Update/Delete procedures"
	Public Function Insert_value_lists_values() As Boolean
		'*******************************************************************
		'Creates a record in the value_lists_values table. If successfull,
		'returns TRUE.
		'*******************************************************************
		_da_value_lists_values = New SqlDataAdapter("SELECT * FROM value_lists_values WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_value_lists_values = New DataSet
		' The WHERE 1=2 query brings back no rows, only the column schema that NewRow and the
		' builder's INSERT rely on. Fill opens and closes the connection if it is closed.
		_da_value_lists_values.Fill(_ds_value_lists_values)

		_cmdBuilder = New SqlCommandBuilder(_da_value_lists_values)

		'**** Add columns ****
		Dim dr As DataRow = _ds_value_lists_values.Tables(0).NewRow

		dr.BeginEdit()

		' vl_values_id at its default is skipped, leaving the key column DBNull in the new row.
		If _vl_values_id <> Nothing Then
			dr("vl_values_id") = (_vl_values_id)
		End If
		' Each nullable is copied when HasValue is true, so 0 is written while an unset value is
		' not.
		If _vl_id IsNot Nothing Then
			dr("vl_id") = (_vl_id)
		End If
		If _tmp_id IsNot Nothing Then
			dr("tmp_id") = (_tmp_id)
		End If
		If _sort_order IsNot Nothing Then
			dr("sort_order") = (_sort_order)
		End If
		If _shuffle IsNot Nothing Then
			dr("shuffle") = (_shuffle)
		End If
		If _qb_type IsNot Nothing Then
			dr("qb_type") = (_qb_type)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If
		If _name IsNot Nothing Then
			dr("name") = (_name)
		End If
		' Setting is_system, is_default or is_active to 0 writes that 0. Leaving them unset keeps
		' DBNull in the new row.
		If _is_system IsNot Nothing Then
			dr("is_system") = (_is_system)
		End If
		If _is_default IsNot Nothing Then
			dr("is_default") = (_is_default)
		End If
		If _is_active IsNot Nothing Then
			dr("is_active") = (_is_active)
		End If
		If _description IsNot Nothing Then
			dr("description") = (_description)
		End If
		If _code IsNot Nothing Then
			dr("code") = (_code)
		End If
		If _category IsNot Nothing Then
			dr("category") = (_category)
		End If
		If _addflag IsNot Nothing Then
			dr("addflag") = (_addflag)
		End If


		dr.EndEdit()

		_ds_value_lists_values.Tables(0).Rows.Add(dr)
		' Sends the one Added row. Any database error is thrown, so the return is True or an
		' exception.
		_da_value_lists_values.Update(_ds_value_lists_values)
		Return True
	End Function

	Public Function Update_value_lists_values(ByVal p_id As Guid) As Boolean
		'*******************************************************************
		'Update a value_lists_values record. Will return TRUE if successfull
		'or FALSE if the record couldn't be updated.
		'*******************************************************************
		_da_value_lists_values = New SqlDataAdapter("SELECT * FROM value_lists_values WHERE vl_values_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_value_lists_values = New DataSet
		_da_value_lists_values.Fill(_ds_value_lists_values)
		_cmdBuilder = New SqlCommandBuilder(_da_value_lists_values)

		' No row with p_id: nothing is written and False is returned.
		If _ds_value_lists_values.Tables(0).Rows.Count = 0 Then
			Return False
		End If

		Dim dr As DataRow = _ds_value_lists_values.Tables(0).Rows(0)

		dr.BeginEdit()

		' A set vl_values_id overwrites the key of the loaded row, moving it to the new id.
		If _vl_values_id <> Nothing Then
			dr("vl_values_id") = (_vl_values_id)
		End If
		If _vl_id IsNot Nothing Then
			dr("vl_id") = (_vl_id)
		End If
		If _tmp_id IsNot Nothing Then
			dr("tmp_id") = (_tmp_id)
		End If
		If _sort_order IsNot Nothing Then
			dr("sort_order") = (_sort_order)
		End If
		If _shuffle IsNot Nothing Then
			dr("shuffle") = (_shuffle)
		End If
		If _qb_type IsNot Nothing Then
			dr("qb_type") = (_qb_type)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If
		If _name IsNot Nothing Then
			dr("name") = (_name)
		End If
		If _is_system IsNot Nothing Then
			dr("is_system") = (_is_system)
		End If
		' On update, a field left unset keeps its stored value. Example: if only is_active was set
		' to 0, the UPDATE changes that column and name, code and the rest stay as stored.
		If _is_default IsNot Nothing Then
			dr("is_default") = (_is_default)
		End If
		If _is_active IsNot Nothing Then
			dr("is_active") = (_is_active)
		End If
		If _description IsNot Nothing Then
			dr("description") = (_description)
		End If
		If _code IsNot Nothing Then
			dr("code") = (_code)
		End If
		If _category IsNot Nothing Then
			dr("category") = (_category)
		End If
		If _addflag IsNot Nothing Then
			dr("addflag") = (_addflag)
		End If


		dr.EndEdit()

		' The generated UPDATE needs a primary key or unique column in the SELECT result. By
		' default it throws DBConcurrencyException when the row changed after Fill.
		_da_value_lists_values.Update(_ds_value_lists_values)

		Return True
	End Function


	Public Function Delete_value_lists_values(ByVal p_id As Guid) As Boolean
		' Formats the Guid with ToString, quotes it into the WHERE clause, and deletes at most the
		' row with that vl_values_id.
		Dim strSql As String = "DELETE FROM value_lists_values WHERE vl_values_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		' True when ExecuteSql returns a nonzero value.
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function


#End Region

End Class

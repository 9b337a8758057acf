' Maps one security_group_report row, which links a report id to a security group id with an
' is_allowed flag and a client id. Insert and update fill a DataRow from the fields the caller
' set, skip the unset ones, and let a SqlCommandBuilder over a SELECT on the session connection
' "cnGlobal" write it. Deletion sends SQL text through SQLNative.ExecuteSql, either for one row or
' for all rows of one security group.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
' ***********************************************************************
' Class			: security_group_report
' Description	: Handles all Inserts, Updates and Deletes for the 
'                               security_group_report Database Table. 
' ***********************************************************************

Public Class security_group_report

#Region "Private DB related structures"
	''' <summary>
	''' Recreated by each insert or update. The builder must stay attached to the adapter until
	''' Update, since it supplies the write command.
	''' </summary>
	Private _ds_security_group_report As DataSet
	Private _da_security_group_report As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
#End Region

	Sub New()
		' Starts from the unset state the write methods test: Guids at their default and nullables
		' without a value.
		fpSetVariableToNothing()
	End Sub

#Region "Database Fields"
	' tblsecurity_group_report fields
	Private _security_group_report_id As Guid
	Public Property security_group_report_id() As Guid
		Get
			Return _security_group_report_id
		End Get
		Set(ByVal Value As Guid)
			_security_group_report_id = Value
		End Set
	End Property
	Private _report_id As Guid
	Public Property report_id() As Guid
		Get
			Return _report_id
		End Get
		Set(ByVal Value As Guid)
			_report_id = Value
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
	Private _is_allowed As Int32?
	''' <summary>
	''' Nullable so that 0 and "not set" differ. Reading the property before a set throws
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
		_security_group_report_id = Nothing
		_report_id = Nothing
		_security_group_id = Nothing
		_is_allowed = Nothing
		_ol_client_id = Nothing

	End Sub
#End Region

#Region "Public Insert/Update/Delete procedures"
	Public Function Insert_security_group_report() As Boolean
		'*******************************************************************
		'Creates a record in the security_group_report table. If successfull,
		'returns TRUE.
		'*******************************************************************
		_da_security_group_report = New SqlDataAdapter("SELECT * FROM security_group_report WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_security_group_report = New DataSet
		' The WHERE 1=2 query loads no rows, only the columns, giving NewRow its shape and the
		' builder its INSERT.
		_da_security_group_report.Fill(_ds_security_group_report)

		_cmdBuilder = New SqlCommandBuilder(_da_security_group_report)

		'**** Add columns ****
		Dim dr As DataRow = _ds_security_group_report.Tables(0).NewRow

		dr.BeginEdit()

		' A Guid still at its default, such as a report_id the caller never set, is skipped and
		' stays DBNull in the new row.
		If _security_group_report_id <> Nothing Then
			dr("security_group_report_id") = (_security_group_report_id)
		End If
		If _report_id <> Nothing Then
			dr("report_id") = (_report_id)
		End If
		If _security_group_id <> Nothing Then
			dr("security_group_id") = (_security_group_id)
		End If
		' IsNot Nothing tests HasValue, so is_allowed = 0 is stored while an unset flag is not.
		If _is_allowed IsNot Nothing Then
			dr("is_allowed") = (_is_allowed)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If


		dr.EndEdit()

		_ds_security_group_report.Tables(0).Rows.Add(dr)
		' Writes the single Added row. The method returns True or throws, never False.
		_da_security_group_report.Update(_ds_security_group_report)
		Return True
	End Function

	Public Function Update_security_group_report(ByVal p_id As Guid) As Boolean
		'*******************************************************************
		'Update a security_group_report record. Will return TRUE if successfull
		'or FALSE if the record couldn't be updated.
		'*******************************************************************
		_da_security_group_report = New SqlDataAdapter("SELECT * FROM security_group_report WHERE security_group_report_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_security_group_report = New DataSet
		_da_security_group_report.Fill(_ds_security_group_report)
		_cmdBuilder = New SqlCommandBuilder(_da_security_group_report)

		' False is returned only when no row has this id.
		If _ds_security_group_report.Tables(0).Rows.Count = 0 Then
			Return False
		End If

		Dim dr As DataRow = _ds_security_group_report.Tables(0).Rows(0)

		dr.BeginEdit()

		' A set security_group_report_id replaces the key of the row loaded by p_id.
		If _security_group_report_id <> Nothing Then
			dr("security_group_report_id") = (_security_group_report_id)
		End If
		If _report_id <> Nothing Then
			dr("report_id") = (_report_id)
		End If
		If _security_group_id <> Nothing Then
			dr("security_group_id") = (_security_group_id)
		End If
		If _is_allowed IsNot Nothing Then
			dr("is_allowed") = (_is_allowed)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If


		dr.EndEdit()

		' Needs a primary key or unique column in the SELECT result for the generated UPDATE. By
		' default it throws DBConcurrencyException if the row changed after Fill. Example: with
		' only is_allowed set to 1, only that column changes.
		_da_security_group_report.Update(_ds_security_group_report)

		Return True
	End Function


	Public Function Delete_security_group_report(ByVal p_id As Guid) As Boolean
		' Deletes by the row's own id and returns whether ExecuteSql's result is nonzero.
		Dim strSql As String = "DELETE FROM security_group_report WHERE security_group_report_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function


	Public Function Delete_security_group_report_by_group_id(ByVal p_id As Guid) As Boolean
		' Filters on security_group_id instead, so all of that group's report rows go in one
		' statement.
		Dim strSql As String = "DELETE FROM security_group_report WHERE security_group_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function


#End Region

End Class

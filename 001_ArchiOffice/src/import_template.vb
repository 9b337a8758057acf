' Maps one import_template row to typed properties and writes it back through ADO.NET. A caller
' sets only the fields it wants stored, then calls Insert_import_template or
' Update_import_template. Both build a fresh SqlDataAdapter on the SqlConnection kept in the
' ASP.NET session under "cnGlobal" and let a SqlCommandBuilder derive the write command. They copy
' each set field into a DataRow and call Update. Unset fields are skipped, so an update keeps
' their stored values. Deletion bypasses the adapter and sends SQL text through
' SQLNative.ExecuteSql.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
' ***********************************************************************
' Class			: import_template
' Description	: Handles all Inserts, Updates and Deletes for the 
'                               import_template Database Table. 
' ***********************************************************************

Public Class import_template

#Region "Private DB related structures"
	''' <summary>
	''' Each insert or update call replaces the adapter, data set and builder. The builder must stay
	''' attached to the adapter until Update runs, because it supplies the adapter's INSERT or
	''' UPDATE command.
	''' </summary>
	Private _ds_import_template As DataSet
	Private _da_import_template As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder
#End Region

	Sub New()
		' Starts every field unset: each nullable Int32 has no value and each Guid is at its
		' default. This is exactly the state the write methods test before copying a field.
		fpSetVariableToNothing()
	End Sub

#Region "Database Fields"
	' tblimport_template fields
	Private _import_template_id As Guid
	Public Property import_template_id() As Guid
		Get
			Return _import_template_id
		End Get
		Set(ByVal Value As Guid)
			_import_template_id = Value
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
	Private _sort_order As Int32?
	''' <summary>
	''' Backed by a nullable so that "never set" differs from 0. Reading before any set throws
	''' InvalidOperationException from Value.
	''' </summary>
	Public Property sort_order() As Int32
		Get
			Return _sort_order.Value
		End Get
		Set(ByVal Value As Int32)
			_sort_order = Value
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
	Private _title As String
	Public Property title() As String
		Get
			Return _title
		End Get
		Set(ByVal Value As String)
			_title = Value
		End Set
	End Property
	Private _import_type_id As Guid
	Public Property import_type_id() As Guid
		Get
			Return _import_type_id
		End Get
		Set(ByVal Value As Guid)
			_import_type_id = Value
		End Set
	End Property

#End Region

#Region "General Private Functions"
	Private Sub fpSetVariableToNothing()
		_import_template_id = Nothing
		_description = Nothing
		_sort_order = Nothing
		_ol_client_id = Nothing
		_title = Nothing
		_import_type_id = Nothing

	End Sub
#End Region

#Region "Public Insert/Update/Delete procedures"
	Public Function Insert_import_template() As Boolean
		'*******************************************************************
		'Creates a record in the import_template table. If successfull,
		'returns TRUE.
		'*******************************************************************
		_da_import_template = New SqlDataAdapter("SELECT * FROM import_template WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_import_template = New DataSet
		' The WHERE 1=2 query returns no rows, so Fill loads only the table's columns. That schema
		' gives NewRow its columns and lets the builder form the INSERT. Fill opens and closes the
		' connection itself if it is closed.
		_da_import_template.Fill(_ds_import_template)

		_cmdBuilder = New SqlCommandBuilder(_da_import_template)

		'**** Add columns ****
		Dim dr As DataRow = _ds_import_template.Tables(0).NewRow

		dr.BeginEdit()

		' A Guid still at its default is not copied, so that column stays DBNull in the new row.
		If _import_template_id <> Nothing Then
			dr("import_template_id") = (_import_template_id)
		End If
		If _description IsNot Nothing Then
			dr("description") = (_description)
		End If
		' IsNot Nothing on a nullable tests HasValue, so a sort_order of 0 is written while an
		' unset one is skipped.
		If _sort_order IsNot Nothing Then
			dr("sort_order") = (_sort_order)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If
		If _title IsNot Nothing Then
			dr("title") = (_title)
		End If
		If _import_type_id <> Nothing Then
			dr("import_type_id") = (_import_type_id)
		End If


		dr.EndEdit()

		_ds_import_template.Tables(0).Rows.Add(dr)
		' Sends the one Added row through the builder's INSERT. A database error surfaces as an
		' exception, so this method either returns True or throws.
		_da_import_template.Update(_ds_import_template)
		Return True
	End Function

	Public Function Update_import_template(ByVal p_id As Guid) As Boolean
		'*******************************************************************
		'Update a import_template record. Will return TRUE if successfull
		'or FALSE if the record couldn't be updated.
		'*******************************************************************
		_da_import_template = New SqlDataAdapter("SELECT * FROM import_template WHERE import_template_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
		_ds_import_template = New DataSet
		_da_import_template.Fill(_ds_import_template)
		_cmdBuilder = New SqlCommandBuilder(_da_import_template)

		' An id that matches no row writes nothing. This is the only way the method returns False
		' rather than throwing.
		If _ds_import_template.Tables(0).Rows.Count = 0 Then
			Return False
		End If

		Dim dr As DataRow = _ds_import_template.Tables(0).Rows(0)

		dr.BeginEdit()

		' Setting import_template_id before an update rewrites the key column, so the row found by
		' p_id ends up under the new id.
		If _import_template_id <> Nothing Then
			dr("import_template_id") = (_import_template_id)
		End If
		If _description IsNot Nothing Then
			dr("description") = (_description)
		End If
		If _sort_order IsNot Nothing Then
			dr("sort_order") = (_sort_order)
		End If
		If _ol_client_id IsNot Nothing Then
			dr("ol_client_id") = (_ol_client_id)
		End If
		If _title IsNot Nothing Then
			dr("title") = (_title)
		End If
		If _import_type_id <> Nothing Then
			dr("import_type_id") = (_import_type_id)
		End If


		dr.EndEdit()

		' The builder derives the UPDATE from the SELECT and needs a primary key or unique column
		' among the returned columns. Under its default conflict option, a row changed elsewhere
		' since Fill makes Update throw DBConcurrencyException. Example: if only sort_order was
		' set to 3, only that column changes and title keeps its stored text.
		_da_import_template.Update(_ds_import_template)

		Return True
	End Function


	Public Function Delete_import_template(ByVal p_id As Guid) As Boolean
		' p_id.ToString gives the hyphenated 36-character form, quoted into the WHERE clause.
		Dim strSql As String = "DELETE FROM import_template WHERE import_template_id = '" & p_id.ToString & "';"
		Dim _utils As New SQLNative
		' True only when ExecuteSql returns a nonzero value; its result is not inspected beyond
		' that.
		Return _utils.ExecuteSql(strSql, False) <> 0
	End Function


#End Region

End Class

' Maps a row of user_home_master_items, which links a user and ol_client_id to a home master item.
' Insert and Update go through a DataSet adapter on the session connection and write only the
' fields that were set. The two deletes go through SQLNative: one removes a single link by its
' key, the other every link to one master item.
Imports ArchiOffice
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class user_home_master_item

    Private _ds_user_home_master_item As DataSet
    Private _da_user_home_master_item As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

	''' <summary>
	''' Guid fields count as unset at their default value and are then skipped on save.
	''' </summary>
	Private _user_home_master_item_id As System.Guid
	Private _home_master_item_id As System.Guid
	Private _user_id As System.Guid
	''' <summary>
	''' Nullable so that 0 can be saved. The Integer getter throws when read while unset.
	''' </summary>
	Private _ol_client_id As Nullable(Of Integer)

	Public Sub New()
		fpSetVariableToNothing()
	End Sub

	Public Property user_home_master_item_id() As System.Guid
		Get
			Return _user_home_master_item_id
		End Get
		Set(ByVal Value As System.Guid)
			_user_home_master_item_id = Value
		End Set
	End Property
	
	Public Property home_master_item_id() As System.Guid
		Get
			Return _home_master_item_id
		End Get
		Set(ByVal Value As System.Guid)
			_home_master_item_id = Value
		End Set
	End Property
	
	Public Property user_id() As System.Guid
		Get
			Return _user_id
		End Get
		Set(ByVal Value As System.Guid)
			_user_id = Value
		End Set
	End Property
	
	Public Property ol_client_id() As Integer
		Get
			Return _ol_client_id
		End Get
		Set(ByVal Value As Integer)
			_ol_client_id = Value
		End Set
	End Property
	
	
    ''' <summary>
    ''' Puts every field into the unset state that the save methods check for.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
		
		_user_home_master_item_id = Nothing
		_home_master_item_id = Nothing
		_user_id = Nothing
		_ol_client_id = Nothing
    End Sub

    Public Function Insert_user_home_master_items() As Boolean

        ' The always-false filter brings back the column layout without any rows, ready for
        ' NewRow.
        Dim sql As String = "SELECT * FROM user_home_master_items WHERE 1=2;"

        ' Requires a SqlConnection in session under cnGlobal.
        _da_user_home_master_item = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_home_master_item = New DataSet()
        _da_user_home_master_item.Fill(_ds_user_home_master_item)

        ' Must follow Fill so that the builder sees the SELECT. Update then derives the INSERT
        ' from it.
        _cmdBuilder = New SqlCommandBuilder(_da_user_home_master_item)
        Dim dRow As DataRow

        dRow = _ds_user_home_master_item.Tables(0).NewRow
        dRow.BeginEdit()

		' A link saved without home_master_item_id or user_id leaves those columns to the
		' database.
		If _user_home_master_item_id <> Nothing Then dRow("user_home_master_item_id") = _user_home_master_item_id
		If _home_master_item_id <> Nothing Then dRow("home_master_item_id") = _home_master_item_id
		If _user_id <> Nothing Then dRow("user_id") = _user_id
		If _ol_client_id.HasValue Then dRow("ol_client_id") = _ol_client_id
        dRow.EndEdit()

        _ds_user_home_master_item.Tables(0).Rows.Add(dRow)
        ' Errors throw, so True is the only value returned.
        _da_user_home_master_item.Update(_ds_user_home_master_item)

        Return True
    End Function

    Public Function Update_user_home_master_items(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "SELECT * FROM user_home_master_items WHERE user_home_master_item_id = '" & p_id.ToString & "';"
        _da_user_home_master_item = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_home_master_item = New DataSet()
        _da_user_home_master_item.Fill(_ds_user_home_master_item)

        _cmdBuilder = New SqlCommandBuilder(_da_user_home_master_item)
        Dim dRow As DataRow


        ' Returns False when no link has this key.
        If _ds_user_home_master_item.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        dRow = _ds_user_home_master_item.Tables(0).Rows(0)
        dRow.BeginEdit()

		' For example, with user_id and ol_client_id = 12 set, just those two columns are
		' rewritten.
		If _user_home_master_item_id <> Nothing Then dRow("user_home_master_item_id") = _user_home_master_item_id
		If _home_master_item_id <> Nothing Then dRow("home_master_item_id") = _home_master_item_id
		If _user_id <> Nothing Then dRow("user_id") = _user_id
		If _ol_client_id.HasValue Then dRow("ol_client_id") = _ol_client_id
        dRow.EndEdit()

        _da_user_home_master_item.Update(_ds_user_home_master_item)
        Return True
    End Function

    Public Function Delete_user_home_master_items(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM user_home_master_items WHERE user_home_master_item_id = '" & p_id.ToString & "';"
        ' Returns True when ExecuteSql returns a nonzero value.
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function

    ''' <summary>
    ''' Removes every user's link to one master item, not a single link.
    ''' </summary>
    Public Function Delete_user_home_master_items_by_home_master_item_id(ByVal p_id As System.Guid) As Boolean
        Dim sql As String = "DELETE FROM user_home_master_items WHERE home_master_item_id = '" & p_id.ToString & "';"
        Return (New SQLNative).ExecuteSql(sql, False) <> 0
    End Function

End Class

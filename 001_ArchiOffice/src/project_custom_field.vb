' Reads and writes rows of project_custom_field, each holding one field value for a project and a
' preference field. The caller fills the five properties before calling insert or update. Each of
' those calls rebuilds the adapter, dataset and command builder in the class fields from the
' session connection "cnGlobal" and writes back through SqlDataAdapter.Update. A row is found by
' the pair of project id and preference field id, while delete works on a whole project at once.
Imports System.Web
Imports System.Data.SqlClient

Public Class project_custom_field


    Private _project_id As Guid
    Private _pref_project_custom_field_id As Guid
    Private _ol_client_id As Int16?
    Private _field_value As String
    Private _sort_order As Int16?

    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property

    Public Property pref_project_custom_field_id() As Guid
        Get
            Return _pref_project_custom_field_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_custom_field_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Int16?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int16?)
            _ol_client_id = Value
        End Set
    End Property

    Public Property field_value() As String
        Get
            Return _field_value
        End Get
        Set(ByVal Value As String)
            _field_value = Value
        End Set
    End Property

    Public Property sort_order() As Int16?
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Int16?)
            _sort_order = Value
        End Set
    End Property


#Region " Constructors "

    ''' <summary>
    ''' These hold only the objects of the latest insert or update call; each call replaces them.
    ''' </summary>
    Private _ds_project_custom_field As DataSet
    Private _da_project_custom_field As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder


    Public Sub New()
        'do nothing
    End Sub

#End Region

    Public Function Insert_project_custom_field() As Boolean

        ' No rows match 1=2, yet Fill still brings in the column layout that NewRow needs.
        _da_project_custom_field = New SqlDataAdapter("SELECT * FROM project_custom_field WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_custom_field = New DataSet
        _da_project_custom_field.Fill(_ds_project_custom_field)
        _cmdBuilder = New SqlCommandBuilder(_da_project_custom_field)

        Dim p_NewRow As DataRow = _ds_project_custom_field.Tables(0).NewRow()

        p_NewRow.BeginEdit()

        If Not project_id = Nothing Then
            p_NewRow("project_id") = project_id
        End If
        If Not pref_project_custom_field_id = Nothing Then
            p_NewRow("pref_project_custom_field_id") = pref_project_custom_field_id
        End If
        If ol_client_id.HasValue Then
            p_NewRow("ol_client_id") = ol_client_id
        End If
        ' In Visual Basic a string equals Nothing when it is Nothing or empty, so an empty
        ' field_value is not written on insert, unlike the update path.
        If Not field_value = Nothing Then
            p_NewRow("field_value") = field_value
        End If
        If sort_order.HasValue Then
            p_NewRow("sort_order") = sort_order
        End If


        p_NewRow.EndEdit()
        _ds_project_custom_field.Tables(0).Rows.Add(p_NewRow)
        _da_project_custom_field.Update(_ds_project_custom_field)
        Return True
    End Function

    Public Function Update_project_custom_field(projectid As Guid, p_id As Guid) As Boolean
        ' Both the project id and the preference field id must match, and only the first matching
        ' row is changed.
        _da_project_custom_field = New SqlDataAdapter("SELECT * FROM project_custom_field WHERE project_id='" & projectid.ToString() & "' AND pref_project_custom_field_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_custom_field = New DataSet
        _da_project_custom_field.Fill(_ds_project_custom_field)
        _cmdBuilder = New SqlCommandBuilder(_da_project_custom_field)

        If _ds_project_custom_field.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        Dim p_Row As DataRow = _ds_project_custom_field.Tables(0).Rows(0)
        p_Row.BeginEdit()

        ' The Guid keys are written only when they are not Guid.Empty, so leaving them unset keeps
        ' the stored values.
        If Not project_id = Nothing Then
            p_Row("project_id") = project_id
        End If
        If Not pref_project_custom_field_id = Nothing Then
            p_Row("pref_project_custom_field_id") = pref_project_custom_field_id
        End If
        If ol_client_id.HasValue Then
            p_Row("ol_client_id") = ol_client_id
        End If
        ' Is Nothing, unlike = Nothing, lets an empty string through. A missing value is stored as
        ' empty text, so this column never becomes NULL through update.
        If Not field_value Is Nothing Then
            p_Row("field_value") = field_value
        Else
            p_Row("field_value") = ""
        End If
        If sort_order.HasValue Then
            p_Row("sort_order") = sort_order
        End If


        p_Row.EndEdit()

        _da_project_custom_field.Update(_ds_project_custom_field)
        Return True
    End Function

    ''' <summary>
    ''' p_id is matched against project_id, so every custom field value of that project is deleted
    ''' at once.
    ''' </summary>
    Public Function Delete_project_custom_field(ByVal p_id As Guid) As Boolean

        Dim p_sql As String = "DELETE FROM project_custom_field WHERE project_id = '" & p_id.ToString() & "';"

        Dim pSQLNative As New SQLNative
        Return pSQLNative.ExecuteSql(p_sql, False)

    End Function
End Class

' Maps one pref_document_type row onto fields and writes it back to the database. Callers set the
' properties, then call Insert or Update. Both copy only the fields that hold a value into a
' DataRow, and SqlCommandBuilder generates the SQL. Delete and the shared extension lookup send
' SQL text instead. Insert, Update and gf_GetDocType take the SqlConnection from
' HttpContext.Current.Session("cnGlobal"), so they only work inside a web request whose session
' holds that connection.
Imports ArchiOffice.mdlData
Imports System
Imports System.Linq
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI



Public Class pref_document_type
    Private _ds_pref_document_type As DataSet
    Private _da_pref_document_type As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _pref_document_type_id As Guid
    Private _ext_type As String
    Private _ext_pc As String
    Private _ext_mac As String
    Private _image As String
    Private _ol_client_id As System.Nullable(Of Integer)
    Private _clc_image_scaled As String


    Public Property pref_document_type_id() As Guid
        Get
            Return _pref_document_type_id
        End Get
        Set(value As Guid)
            _pref_document_type_id = value
        End Set
    End Property
    Public Property ext_type() As String
        Get
            Return _ext_type
        End Get
        Set(value As String)
            _ext_type = value
        End Set
    End Property
    Public Property ext_pc() As String
        Get
            Return _ext_pc
        End Get
        Set(value As String)
            _ext_pc = value
        End Set
    End Property
    Public Property ext_mac() As String
        Get
            Return _ext_mac
        End Get
        Set(value As String)
            _ext_mac = value
        End Set
    End Property
    Public Property image() As String
        Get
            Return _image
        End Get
        Set(value As String)
            _image = value
        End Set
    End Property
    ''' <summary>
    ''' The setter always gives the nullable field a value, so after any assignment, even 0, Insert
    ''' and Update write ol_client_id.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
    Public Property clc_image_scaled() As String
        Get
            Return _clc_image_scaled
        End Get
        Set(value As String)
            _clc_image_scaled = value
        End Set
    End Property

    Sub New()
        fpSetVariableToNothing()
    End Sub
    ''' <summary>
    ''' Puts Guid.Empty in the id, Nothing in the strings and no value in the nullable, which Insert
    ''' and Update treat as not set.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_document_type_id = Nothing
        _ext_type = Nothing
        _ext_pc = Nothing
        _ext_mac = Nothing
        _image = Nothing
        _ol_client_id = Nothing
        _clc_image_scaled = Nothing

    End Sub

    ''' <summary>
    ''' Returns a document type id as text. With isFolder True, pExt is ignored and the query
    ''' matches ext_type exactly, without aggregation. Otherwise pExt must not be Nothing, since
    ''' ToLower is called on it.
    ''' </summary>
    Public Shared Function gf_GetDocType(pExt As String, Optional ByVal isFolder As Boolean = False) As String
        Dim sqlText As String
        If isFolder Then
            sqlText = "SELECT CAST(pref_document_type_id AS VARCHAR(100)) FROM pref_document_type WHERE ext_type = '" & "Folder" & "'"
        Else
            ' Lower-casing lines up with the LOWER() applied to both columns, and doubled single
            ' quotes keep the value inside the SQL string literal.
            Dim safeExt As String = pExt.ToLower.Replace("'", "''")
            ' The % on both sides makes a substring test against either column, so pExt "doc" also
            ' matches a row whose ext_pc holds "docx". When several rows match, MAX over the
            ' varchar cast returns a single id, the greatest in string order.
            sqlText = "SELECT Max(CAST(pref_document_type_id AS VARCHAR(100))) FROM pref_document_type WHERE LOWER(ext_pc) LIKE '%" & safeExt & "%' OR LOWER(ext_mac) LIKE '%" & safeExt & "%'"
        End If
        Return gf_ExecuteQueryScalar(sqlText, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
    End Function

    Public Function Insert_pref_document_type() As Boolean
        ' WHERE 1=2 returns no rows but gives the DataTable every column, so NewRow below has the
        ' full schema and the builder can derive an INSERT.
        _da_pref_document_type = New SqlDataAdapter("SELECT * FROM pref_document_type WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_document_type = New DataSet() : _da_pref_document_type.Fill(_ds_pref_document_type)
        ' The builder attaches to the adapter and supplies its insert and update commands; without
        ' it, the Update call would have no command to run.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_document_type)

        Dim dataRow1 As DataRow = _ds_pref_document_type.Tables(0).NewRow()
        dataRow1.BeginEdit()
        ' Nothing for a Guid is Guid.Empty, so an empty id leaves the column at the DataRow
        ' default. Each other field is copied only when set.
        If (_pref_document_type_id <> Nothing) Then dataRow1("pref_document_type_id") = _pref_document_type_id
        If Not _ext_type Is Nothing Then dataRow1("ext_type") = _ext_type
        If Not _ext_pc Is Nothing Then dataRow1("ext_pc") = _ext_pc
        If Not _ext_mac Is Nothing Then dataRow1("ext_mac") = _ext_mac
        If Not _image Is Nothing Then dataRow1("image") = _image
        If _ol_client_id.HasValue Then dataRow1("ol_client_id") = _ol_client_id
        If Not _clc_image_scaled Is Nothing Then dataRow1("clc_image_scaled") = _clc_image_scaled

        dataRow1.EndEdit()
        _ds_pref_document_type.Tables(0).Rows.Add(dataRow1)
        _da_pref_document_type.Update(_ds_pref_document_type)

        Return True
    End Function
    Public Function Update_pref_document_type(ByVal p_id As Guid) As Boolean
        _da_pref_document_type = New SqlDataAdapter("SELECT * FROM pref_document_type WHERE pref_document_type_id = '" + p_id.ToString() + "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_document_type = New DataSet() : _da_pref_document_type.Fill(_ds_pref_document_type)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_document_type)
        If _ds_pref_document_type.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim dataRow1 As DataRow = _ds_pref_document_type.Tables(0).Rows(0)
            dataRow1.BeginEdit()
            ' Only set fields overwrite columns, so this is a partial update and cannot clear a
            ' column to NULL. A non-empty id that differs from p_id rewrites the row's id column.
            If _pref_document_type_id <> Nothing Then dataRow1("pref_document_type_id") = _pref_document_type_id
            If Not _ext_type Is Nothing Then dataRow1("ext_type") = _ext_type
            If Not _ext_pc Is Nothing Then dataRow1("ext_pc") = _ext_pc
            If Not _ext_mac Is Nothing Then dataRow1("ext_mac") = _ext_mac
            If Not _image Is Nothing Then dataRow1("image") = _image
            If _ol_client_id.HasValue Then dataRow1("ol_client_id") = _ol_client_id
            If Not _clc_image_scaled Is Nothing Then dataRow1("clc_image_scaled") = _clc_image_scaled

            dataRow1.EndEdit()
            _da_pref_document_type.Update(_ds_pref_document_type)
            Return True
        End If
    End Function
    Public Function Delete_pref_document_type(ByVal p_id As Guid) As Boolean
        Dim sql_text As String
        ' Guid.ToString yields only hex digits and hyphens, so the id fits inside the quoted
        ' literal. The result is whatever SQLNative.ExecuteSql reports.
        sql_text = "DELETE FROM pref_document_type WHERE pref_document_type_id = '" + p_id.ToString() + "';"
        Dim sqlN As New SQLNative
        Return sqlN.ExecuteSql(sql_text, False)
    End Function
End Class

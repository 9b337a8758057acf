' Saves a link row in project_function_codes that ties a project id to a function code id, along
' with a short client id. The caller sets properties first; insert then adds a row, update
' rewrites the set columns of the row matching a given id, and delete removes that row with direct
' SQL. Insert and update load the table schema or the target row through a SqlDataAdapter on the
' session connection "cnGlobal", and a SqlCommandBuilder generates the write statement. Unlike
' update, insert catches every exception and reports it as False.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class project_function_codes
#Region "Variable Declarations"
    
    Dim _project_function_code_id As Guid
    Dim _project_id As Guid
    Dim _ol_client_id As Nullable(Of Short)
    Dim _function_code_id As Guid

    ''' <summary>
    ''' These are recreated on each insert or update call and keep the command builder bound to the
    ''' adapter until Update runs.
    ''' </summary>
    Dim _ds_project_function_codes As DataSet
    Dim _da_project_function_codes As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Declarations"
    Public Property project_function_code_id() As Guid
        Get
            Return _project_function_code_id
        End Get
        Set(ByVal value As Guid)
            _project_function_code_id = value
        End Set
    End Property
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property
    Public Property ol_client_id() As Nullable(Of Short)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Nullable(Of Short))
            _ol_client_id = value
        End Set
    End Property
    Public Property function_code_id() As Guid
        Get
            Return _function_code_id
        End Get
        Set(ByVal value As Guid)
            _function_code_id = value
        End Set
    End Property
#End Region

#Region "Method Declarations"

    Public Function Insert_project_function_codes() As Boolean
        ' Any failure, from a missing session connection to a constraint violation in Update,
        ' lands in the Catch and yields False; the exception itself is discarded.
        Try
            _da_project_function_codes = New SqlDataAdapter("SELECT * FROM project_function_codes WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_function_codes = New DataSet
            _da_project_function_codes.Fill(_ds_project_function_codes)
            _cmdBuilder = New SqlCommandBuilder(_da_project_function_codes)

            Dim _dr As DataRow = _ds_project_function_codes.Tables(0).NewRow
            _dr.BeginEdit()
            ' Unset Guids stay DBNull in the new row, so a link inserted with only project_id set
            ' carries no function_code_id.
            If Not project_function_code_id = Guid.Empty Then
                _dr("project_function_code_id") = project_function_code_id
            End If
            If Not project_id = Guid.Empty Then
                _dr("project_id") = project_id
            End If
            If Not ol_client_id Is Nothing Then
                _dr("ol_client_id") = ol_client_id
            End If
            If Not function_code_id = Guid.Empty Then
                _dr("function_code_id") = function_code_id
            End If
            _dr.EndEdit()
            _ds_project_function_codes.Tables(0).Rows.Add(_dr)
            _da_project_function_codes.Update(_ds_project_function_codes)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function Update_project_function_codes(ByVal p_id As Guid) As Boolean
        _da_project_function_codes = New SqlDataAdapter("SELECT * FROM project_function_codes WHERE project_function_code_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_function_codes = New DataSet
        _da_project_function_codes.Fill(_ds_project_function_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_project_function_codes)

        ' With no matching row the method returns False. Any database error, by contrast,
        ' propagates out, since this method has no Try.
        If _ds_project_function_codes.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim _dr As DataRow = _ds_project_function_codes.Tables(0).Rows(0)
        _dr.BeginEdit()
        ' Setting project_function_code_id to a value other than p_id rewrites the key of the
        ' fetched row.
        If Not project_function_code_id = Guid.Empty Then
            _dr("project_function_code_id") = project_function_code_id
        End If
        If Not project_id = Guid.Empty Then
            _dr("project_id") = project_id
        End If
        If Not ol_client_id Is Nothing Then
            _dr("ol_client_id") = ol_client_id
        End If
        If Not function_code_id = Guid.Empty Then
            _dr("function_code_id") = function_code_id
        End If
        _dr.EndEdit()
        ' Sends the single modified row as an UPDATE built by the command builder; only columns
        ' with set properties differ from what Fill read.
        _da_project_function_codes.Update(_ds_project_function_codes)

        Return True
    End Function
    Public Function Delete_project_function_codes(ByVal p_id As Guid) As Boolean
        Dim _strSql As String = "DELETE FROM project_function_codes WHERE project_function_code_id = '" & p_id.ToString & "';"
        Dim _f As New SQLNative
        ' True when ExecuteSql returns a non-zero value.
        Return _f.ExecuteSql(_strSql, False) <> 0
    End Function

#End Region
End Class

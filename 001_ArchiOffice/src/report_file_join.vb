' Maps a report_file_join row, an id plus a description, onto fields and saves it. Insert and
' Update build a DataRow through a SqlDataAdapter on the session connection in cnGlobal and let
' SqlCommandBuilder write it, while Delete sends SQL text through SQLNative. Only fields holding a
' value are copied, so the constructor's reset values are skipped.
Imports ArchiOffice.mdlData
Imports System
Imports System.Linq
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI



Public Class report_file_join
    Private _ds_report_file_join As DataSet
    Private _da_report_file_join As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _report_file_join_id As Guid
    Private _description As String


    Public Property report_file_join_id() As Guid
        Get
            Return _report_file_join_id
        End Get
        Set(value As Guid)
            _report_file_join_id = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    Sub New()
        fpSetVariableToNothing()
    End Sub
    ''' <summary>
    ''' Guid.Empty and Nothing mark both fields as not set for Insert and Update.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _report_file_join_id = Nothing
        _description = Nothing

    End Sub

    Public Function Insert_report_file_join() As Boolean
        ' WHERE 1=2 fetches columns only, giving NewRow the schema and the builder enough to
        ' derive the INSERT.
        _da_report_file_join = New SqlDataAdapter("SELECT * FROM report_file_join WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file_join = New DataSet() : _da_report_file_join.Fill(_ds_report_file_join)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file_join)

        Dim dataRow1 As DataRow = _ds_report_file_join.Tables(0).NewRow()
        dataRow1.BeginEdit()
        ' With no id set, the column keeps its DataRow default; a description of Nothing is
        ' likewise left out.
        If (_report_file_join_id <> Nothing) Then dataRow1("report_file_join_id") = _report_file_join_id
        If Not _description Is Nothing Then dataRow1("description") = _description

        dataRow1.EndEdit()
        _ds_report_file_join.Tables(0).Rows.Add(dataRow1)
        _da_report_file_join.Update(_ds_report_file_join)

        Return True
    End Function
    Public Function Update_report_file_join(ByVal p_id As Guid) As Boolean
        ' SqlCommandBuilder needs this SELECT to return the primary key or a unique column before
        ' it can generate the UPDATE.
        _da_report_file_join = New SqlDataAdapter("SELECT * FROM report_file_join WHERE report_file_join_id = '" + p_id.ToString() + "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file_join = New DataSet() : _da_report_file_join.Fill(_ds_report_file_join)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file_join)
        If _ds_report_file_join.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim dataRow1 As DataRow = _ds_report_file_join.Tables(0).Rows(0)
            dataRow1.BeginEdit()
            ' Partial update: a description of Nothing keeps the stored text, while an empty
            ' string overwrites it.
            If _report_file_join_id <> Nothing Then dataRow1("report_file_join_id") = _report_file_join_id
            If Not _description Is Nothing Then dataRow1("description") = _description

            dataRow1.EndEdit()
            _da_report_file_join.Update(_ds_report_file_join)
            Return True
        End If
    End Function
    Public Function Delete_report_file_join(ByVal p_id As Guid) As Boolean
        Dim sql_text As String
        ' Returns whatever SQLNative.ExecuteSql reports for the DELETE.
        sql_text = "DELETE FROM report_file_join WHERE report_file_join_id = '" + p_id.ToString() + "';"
        Dim sqlN As New SQLNative
        Return sqlN.ExecuteSql(sql_text, False)
    End Function
End Class

' Keeps one link row between a drawing and a project in the drawing_project table. Insert and
' Update build an adapter on the session's "cnGlobal" connection, fill a DataSet, let a
' SqlCommandBuilder generate the write command, copy only the set properties onto the row, and
' call Update. Update and Delete can target a row either by its own id or by a drawing id.
Imports Microsoft.VisualBasic
Imports System.DATA
Imports System.DATA.SqlClient
Imports System.Web

Public Class drawing_project

#Region " Properties"
    Private _drawing_project_id As Guid
        Public Property drawing_project_id() As Guid
            Get
                Return _drawing_project_id
            End Get
            Set(ByVal Value As Guid)
                _drawing_project_id = Value
            End Set
        End Property


        Private _drawing_id As Guid
        Public Property drawing_id() As Guid
            Get
                Return _drawing_id
            End Get
            Set(ByVal Value As Guid)
                _drawing_id = Value
            End Set
        End Property


        Private _project_id As Guid
        Public Property project_id() As Guid
            Get
                Return _project_id
            End Get
            Set(ByVal Value As Guid)
                _project_id = Value
            End Set
        End Property

        Private _ol_client_id As Short?
        Public Property ol_client_id() As Short?
            Get
                Return _ol_client_id
            End Get
            Set(ByVal Value As Short?)
                _ol_client_id = Value
            End Set
        End Property



#End Region

    Private _ds_drawing_project As DataSet
    Private _da_drawing_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' The empty schema query (1=2) gives NewRow the table's columns. Ids left at Guid.Empty stay
    ''' DBNull in the inserted row.
    ''' </summary>
    Public Function Insert_drawing_project() As Boolean

        _da_drawing_project = New SqlDataAdapter("SELECT * FROM drawing_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_project = New DataSet()
        _da_drawing_project.Fill(_ds_drawing_project)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_project)

        Dim drNewRow As DataRow = _ds_drawing_project.Tables(0).NewRow()

        drNewRow.BeginEdit()

        If drawing_project_id <> Nothing Then
            drNewRow("drawing_project_id") = drawing_project_id
        End If

        If drawing_id <> Nothing Then
            drNewRow("drawing_id") = drawing_id
        End If

        If project_id <> Nothing Then
            drNewRow("project_id") = project_id
        End If

        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If

        drNewRow.EndEdit()

        _ds_drawing_project.Tables(0).Rows.Add(drNewRow)
        _da_drawing_project.Update(_ds_drawing_project)

        Return True

    End Function

    ''' <summary>
    ''' When drawingid is empty, the row is found by drawing_project_id = p_id. Otherwise p_id is
    ''' ignored and the search is by drawing_id. A drawing linked to several projects yields several
    ''' rows, but only the first one returned is changed, and with no ORDER BY which row that is is
    ''' not fixed.
    ''' </summary>
    Public Function Update_drawing_project(ByVal p_id As Guid, Optional drawingid As String = "") As Boolean

        Dim sSQL As String

        If drawingid = "" Then
            sSQL = "SELECT * FROM drawing_project WHERE drawing_project_id = '" & p_id.ToString & "';"
        Else
            ' Doubling single quotes keeps any quote inside drawingid as literal text within the
            ' SQL string.
            sSQL = "SELECT * FROM drawing_project WHERE drawing_id = '" & drawingid.Replace("'", "''") & "';"
        End If

        _da_drawing_project = New SqlDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_project = New DataSet()
        _da_drawing_project.Fill(_ds_drawing_project)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_project)

        If _ds_drawing_project.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        ' Only row 0 is edited. Any further matching rows are fetched and left unchanged.
        Dim drNewRow As DataRow = _ds_drawing_project.Tables(0).Rows(0)

        drNewRow.BeginEdit()

        ' A set drawing_project_id replaces the key of the row found. This matters when the row
        ' was located by drawing_id.
        If drawing_project_id <> Nothing Then
            drNewRow("drawing_project_id") = drawing_project_id
        End If

        If drawing_id <> Nothing Then
            drNewRow("drawing_id") = drawing_id
        End If

        If project_id <> Nothing Then
            drNewRow("project_id") = project_id
        End If

        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If

        drNewRow.EndEdit()

        _da_drawing_project.Update(_ds_drawing_project)

        Return True

    End Function

    ''' <summary>
    ''' With pDrawID given, every link row for that drawing is deleted and p_id is not used.
    ''' Otherwise only the row whose id is p_id is deleted. The result is ExecuteSql's return value.
    ''' </summary>
    Public Function Delete_drawing_project(ByVal p_id As Guid, Optional pDrawID As String = "") As Boolean

        Dim sSQL As String
        If pDrawID = "" Then
            sSQL = "DELETE FROM drawing_project WHERE drawing_project_id = '" + p_id.ToString + "';"
        Else
            sSQL = "DELETE FROM drawing_project WHERE drawing_id = '" + pDrawID.Replace("'", "''") + "';"
        End If
        Dim oSQL As New SQLNative

        Return oSQL.ExecuteSql(sSQL, False)

    End Function

End Class

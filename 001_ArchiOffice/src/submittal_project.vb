' Reads and writes rows of submittal_project, each pairing a submittal with a project. Each write
' builds a fresh SqlDataAdapter on the session's "cnGlobal" connection, fills a DataSet, lets a
' SqlCommandBuilder generate the write command, copies the set properties onto a DataRow and calls
' Update. The deletes send literal DELETE statements through SQLNative. Update can find its row by
' id or by submittal id, and there is a separate delete method for each.
Imports Microsoft.VisualBasic
Imports System.DATA
Imports System.DATA.SqlClient
Imports System.Web

Public Class submittal_project

#Region " Properties"
    Private _submittal_project_id As Guid
        Public Property submittal_project_id() As Guid
            Get
                Return _submittal_project_id
            End Get
            Set(ByVal Value As Guid)
                _submittal_project_id = Value
            End Set
        End Property


        Private _submittal_id As Guid
        Public Property submittal_id() As Guid
            Get
                Return _submittal_id
            End Get
            Set(ByVal Value As Guid)
                _submittal_id = Value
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

        ''' <summary>
        ''' Nullable, so a value of 0 is still written; only Nothing is skipped by Insert and
        ''' Update.
        ''' </summary>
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

    Private _ds_submittal_project As DataSet
    Private _da_submittal_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Returns True after the adapter inserts the row; errors come back as exceptions, not as
    ''' False. Guid properties left at Guid.Empty are not copied, so their columns go in as DBNull.
    ''' </summary>
    Public Function Insert_submittal_project() As Boolean

        _da_submittal_project = New SqlDataAdapter("SELECT * FROM submittal_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_project = New DataSet()
        _da_submittal_project.Fill(_ds_submittal_project)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_project)

        Dim drNewRow As DataRow = _ds_submittal_project.Tables(0).NewRow()

        drNewRow.BeginEdit()

        If submittal_project_id <> Nothing Then
            drNewRow("submittal_project_id") = submittal_project_id
        End If

        If submittal_id <> Nothing Then
            drNewRow("submittal_id") = submittal_id
        End If

        If project_id <> Nothing Then
            drNewRow("project_id") = project_id
        End If

        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If

        drNewRow.EndEdit()

        _ds_submittal_project.Tables(0).Rows.Add(drNewRow)
        _da_submittal_project.Update(_ds_submittal_project)

        Return True

    End Function

    ''' <summary>
    ''' An empty submittalid selects by submittal_project_id = p_id. A non-empty one ignores p_id,
    ''' selects by submittal_id, and escapes quotes by doubling them. If a submittal is linked to
    ''' more than one project, only the first returned row is updated.
    ''' </summary>
    Public Function Update_submittal_project(ByVal p_id As Guid, Optional submittalid As String = "") As Boolean

        Dim sSQL As String

        If submittalid = "" Then
            sSQL = "SELECT * FROM submittal_project WHERE submittal_project_id = '" & p_id.ToString & "';"
        Else
            sSQL = "SELECT * FROM submittal_project WHERE submittal_id = '" & submittalid.Replace("'", "''") & "';"
        End If

        _da_submittal_project = New SqlDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_submittal_project = New DataSet()
        _da_submittal_project.Fill(_ds_submittal_project)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_project)

        ' False means no row matched, so nothing was written.
        If _ds_submittal_project.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        Dim drNewRow As DataRow = _ds_submittal_project.Tables(0).Rows(0)
        drNewRow.BeginEdit()

        ' Properties still at their default are skipped. A caller that sets only project_id
        ' therefore moves the link to another project and keeps every other column.
        If submittal_project_id <> Nothing Then
            drNewRow("submittal_project_id") = submittal_project_id
        End If

        If submittal_id <> Nothing Then
            drNewRow("submittal_id") = submittal_id
        End If

        If project_id <> Nothing Then
            drNewRow("project_id") = project_id
        End If

            If ol_client_id IsNot Nothing Then
                drNewRow("ol_client_id") = ol_client_id
            End If


        drNewRow.EndEdit()

        _da_submittal_project.Update(_ds_submittal_project)

        Return True

    End Function

    ''' <summary>
    ''' Removes one link row by its own id and returns ExecuteSql's result.
    ''' </summary>
    Public Function Delete_submittal_project(ByVal p_id As Guid) As Boolean

        Dim sSQL As String = "DELETE FROM submittal_project WHERE submittal_project_id = '" + p_id.ToString + "';"
        Dim oSQL As New SQLNative

        Return oSQL.ExecuteSql(sSQL, False)

    End Function

    ''' <summary>
    ''' Removes every link row that points at the given submittal in one statement.
    ''' </summary>
    Public Function Delete_submittal_project_BySubmittalID(ByVal submittal_id As Guid) As Boolean

        Dim sSQL As String = "DELETE FROM submittal_project WHERE submittal_id = '" + submittal_id.ToString + "';"
        Dim oSQL As New SQLNative

        Return oSQL.ExecuteSql(sSQL, False)

    End Function

End Class

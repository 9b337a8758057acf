Imports Microsoft.VisualBasic
Imports System.DATA
Imports System.DATA.SqlClient
Imports System.Web

Public Class drawing

#Region " Properties"
    ''' <summary>
    ''' Guid.Empty counts as unset here. Insert and Update skip the drawing_id column while it holds
    ''' the default value, so the column is left as it is in the row.
    ''' </summary>
    Private _drawing_id As Guid
        Public Property drawing_id() As Guid
            Get
                Return _drawing_id
            End Get
            Set(ByVal Value As Guid)
                _drawing_id = Value
            End Set
        End Property


        ''' <summary>
        ''' Nullable, so "no value" (Nothing) is kept apart from 0. Insert and Update write this
        ''' column whenever it has a value, including 0.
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


        Private _create_date As DateTime?
        Public Property create_date() As DateTime?
            Get
                Return _create_date
            End Get
            Set(ByVal Value As DateTime?)
                _create_date = Value
            End Set
        End Property


        Private _modify_date As DateTime?
        Public Property modify_date() As DateTime?
            Get
                Return _modify_date
            End Get
            Set(ByVal Value As DateTime?)
                _modify_date = Value
            End Set
        End Property


        Private _date_issued As DateTime?
        Public Property date_issued() As DateTime?
            Get
                Return _date_issued
            End Get
            Set(ByVal Value As DateTime?)
                _date_issued = Value
            End Set
        End Property

        ''' <summary>
        ''' String properties are tested with &lt;&gt;, and VB treats Nothing and "" as equal in
        ''' that test. An empty string therefore counts as not set and is never written. The
        ''' exceptions are the three columns that Update_drawing tests with IsNot Nothing.
        ''' </summary>
        Private _drawing_nr As String
        Public Property drawing_nr() As String
            Get
                Return _drawing_nr
            End Get
            Set(ByVal Value As String)
                _drawing_nr = Value
            End Set
        End Property


        Private _latest_revision As String
        Public Property latest_revision() As String
            Get
                Return _latest_revision
            End Get
            Set(ByVal Value As String)
                _latest_revision = Value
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


        Private _comments As String
        Public Property comments() As String
            Get
                Return _comments
            End Get
            Set(ByVal Value As String)
                _comments = Value
            End Set
        End Property


        Private _created_by_id As Guid
        Public Property created_by_id() As Guid
            Get
                Return _created_by_id
            End Get
            Set(ByVal Value As Guid)
                _created_by_id = Value
            End Set
        End Property


        Private _modified_by_id As Guid
        Public Property modified_by_id() As Guid
            Get
                Return _modified_by_id
            End Get
            Set(ByVal Value As Guid)
                _modified_by_id = Value
            End Set
        End Property


        Private _clc_created_by_name As String
        Public Property clc_created_by_name() As String
            Get
                Return _clc_created_by_name
            End Get
            Set(ByVal Value As String)
                _clc_created_by_name = Value
            End Set
        End Property


        Private _clc_project_name As String
        Public Property clc_project_name() As String
            Get
                Return _clc_project_name
            End Get
            Set(ByVal Value As String)
                _clc_project_name = Value
            End Set
        End Property


        Private _clc_project_number As String
        Public Property clc_project_number() As String
            Get
                Return _clc_project_number
            End Get
            Set(ByVal Value As String)
                _clc_project_number = Value
            End Set
        End Property


        Private _clc_contact_name As String
        Public Property clc_contact_name() As String
            Get
                Return _clc_contact_name
            End Get
            Set(ByVal Value As String)
                _clc_contact_name = Value
            End Set
        End Property


        Private _clc_project_name_full As String
        Public Property clc_project_name_full() As String
            Get
                Return _clc_project_name_full
            End Get
            Set(ByVal Value As String)
                _clc_project_name_full = Value
            End Set
        End Property


        Private _status_id As Guid
        Public Property status_id() As Guid
            Get
                Return _status_id
            End Get
            Set(ByVal Value As Guid)
                _status_id = Value
            End Set
        End Property


        Private _notes As String
        Public Property notes() As String
            Get
                Return _notes
            End Get
            Set(ByVal Value As String)
                _notes = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Working objects for a single Insert or Update call. Each call replaces all three.
        ''' </summary>
        Private _ds_drawing As DataSet
        Private _da_drawing As SqlDataAdapter
        Private _cmdBuilder As SqlCommandBuilder

        ''' <summary>
        ''' Adds a new drawing row built from the current property values and returns True once the
        ''' adapter's Update completes. Failures come back as exceptions from Fill or Update, not as
        ''' False.
        ''' </summary>
        Public Function Insert_drawing() As Boolean

        ' The WHERE 1=2 condition matches no row, so Fill loads only the column layout of drawing.
        ' That gives NewRow the right columns without reading any existing data.
        _da_drawing = New SqlDataAdapter("SELECT * FROM drawing WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing = New DataSet()
        _da_drawing.Fill(_ds_drawing)
        ' The builder must exist before Update runs. It reads the adapter's SELECT and generates
        ' the INSERT and UPDATE commands that the adapter executes.
        _cmdBuilder = New SqlCommandBuilder(_da_drawing)

        ' Columns not assigned below stay DBNull in the new row.
        Dim drNewRow As DataRow = _ds_drawing.Tables(0).NewRow()

        drNewRow.BeginEdit()
        ' Each check skips properties still at their default: Guid.Empty for Guid, Nothing or ""
        ' for String, and no value for nullable types. Example: if only title and drawing_nr are
        ' set, just those two columns of the new row are filled.
        If drawing_id <> Nothing Then
            drNewRow("drawing_id") = drawing_id
        End If
        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If
        If create_date IsNot Nothing Then
            drNewRow("create_date") = create_date
        End If
        If modify_date IsNot Nothing Then
            drNewRow("modify_date") = modify_date
        End If
        If date_issued IsNot Nothing Then
            drNewRow("date_issued") = date_issued
        End If
        If drawing_nr <> Nothing Then
            drNewRow("drawing_nr") = drawing_nr
        End If
        If latest_revision <> Nothing Then
            drNewRow("latest_revision") = latest_revision
        End If
        If title <> Nothing Then
            drNewRow("title") = title
        End If
        If comments <> Nothing Then
            drNewRow("comments") = comments
        End If
        If created_by_id <> Nothing Then
            drNewRow("created_by_id") = created_by_id
        End If
        If modified_by_id <> Nothing Then
            drNewRow("modified_by_id") = modified_by_id
        End If
        If clc_created_by_name <> Nothing Then
            drNewRow("clc_created_by_name") = clc_created_by_name
        End If
        If clc_project_name <> Nothing Then
            drNewRow("clc_project_name") = clc_project_name
        End If
        If clc_project_number <> Nothing Then
            drNewRow("clc_project_number") = clc_project_number
        End If
        If clc_contact_name <> Nothing Then
            drNewRow("clc_contact_name") = clc_contact_name
        End If
        If clc_project_name_full <> Nothing Then
            drNewRow("clc_project_name_full") = clc_project_name_full
        End If
        If status_id <> Nothing Then
            drNewRow("status_id") = status_id
        End If

        If notes <> Nothing Then
            drNewRow("notes") = notes
        End If

        drNewRow.EndEdit()

        ' Adding the row marks it as Added, which is what makes Update send it as an INSERT.
        ' Without Rows.Add, Update would find no pending change.
        _ds_drawing.Tables(0).Rows.Add(drNewRow)
        _da_drawing.Update(_ds_drawing)

        Return True

    End Function

    ''' <summary>
    ''' Overwrites the columns of the drawing row whose drawing_id equals p_id, using the properties
    ''' that are set. Returns False if no such row exists and True after the update. Unset
    ''' properties leave the stored values unchanged, so a caller can change a few columns by
    ''' setting only those.
    ''' </summary>
    Public Function Update_drawing(ByVal p_id As Guid) As Boolean

        ' Guid.ToString gives 32 hex digits with hyphens. SQL Server converts that text back to a
        ' uniqueidentifier for the comparison.
        _da_drawing = New SqlDataAdapter("SELECT * FROM drawing WHERE drawing_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing = New DataSet()
        _da_drawing.Fill(_ds_drawing)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing)

        ' No match means there is nothing to update. This is the only case reported as False.
        If _ds_drawing.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        ' Editing the fetched row marks it Modified, so Update sends an UPDATE for it. The
        ' builder's command matches on the original values, so a row changed in the database after
        ' Fill makes Update throw a DBConcurrencyException.
        Dim drNewRow As DataRow = _ds_drawing.Tables(0).Rows(0)

        drNewRow.BeginEdit()
        ' A non-empty drawing_id that differs from p_id changes this row's key to that value.
        If drawing_id <> Nothing Then
            drNewRow("drawing_id") = drawing_id
        End If
        If ol_client_id IsNot Nothing Then
            drNewRow("ol_client_id") = ol_client_id
        End If
        If create_date IsNot Nothing Then
            drNewRow("create_date") = create_date
        End If
        If modify_date IsNot Nothing Then
            drNewRow("modify_date") = modify_date
        End If
        If date_issued IsNot Nothing Then
            drNewRow("date_issued") = date_issued
        End If
        If drawing_nr <> Nothing Then
            drNewRow("drawing_nr") = drawing_nr
        End If
        ' latest_revision, title and comments use IsNot Nothing here, unlike the other strings.
        ' Setting one of them to "" clears the stored text, while Nothing leaves it unchanged.
        ' Example: title = "" writes an empty title, but drawing_nr = "" is skipped.
        If latest_revision IsNot Nothing Then
            drNewRow("latest_revision") = latest_revision
        End If
        If title IsNot Nothing Then
            drNewRow("title") = title
        End If
        If comments IsNot Nothing Then
            drNewRow("comments") = comments
        End If
        If created_by_id <> Nothing Then
            drNewRow("created_by_id") = created_by_id
        End If
        If modified_by_id <> Nothing Then
            drNewRow("modified_by_id") = modified_by_id
        End If
        If clc_created_by_name <> Nothing Then
            drNewRow("clc_created_by_name") = clc_created_by_name
        End If
        If clc_project_name <> Nothing Then
            drNewRow("clc_project_name") = clc_project_name
        End If
        If clc_project_number <> Nothing Then
            drNewRow("clc_project_number") = clc_project_number
        End If
        If clc_contact_name <> Nothing Then
            drNewRow("clc_contact_name") = clc_contact_name
        End If
        If clc_project_name_full <> Nothing Then
            drNewRow("clc_project_name_full") = clc_project_name_full
        End If
        If status_id <> Nothing Then
            drNewRow("status_id") = status_id
        End If
        If notes <> Nothing Then
            drNewRow("notes") = notes
        End If
        drNewRow.EndEdit()

        ' The builder generates the UPDATE from the SELECT * result. This needs a primary key or
        ' unique column in drawing; without one, Update throws.
        _da_drawing.Update(_ds_drawing)

        Return True

    End Function

    ''' <summary>
    ''' Removes the drawing row with the given id by running a literal DELETE through SQLNative, and
    ''' returns whatever ExecuteSql reports.
    ''' </summary>
    Public Function Delete_drawing(ByVal p_id As Guid) As Boolean

        Dim sSQL As String = "DELETE FROM drawing WHERE drawing_id = '" + p_id.ToString + "';"
        Dim oSQL As New SQLNative

        Return oSQL.ExecuteSql(sSQL, False)

    End Function

End Class

' Holds one project_misc row: the extra descriptive data of a project, such as dates, costs,
' measurements, units and notes. The string constructor loads a row by id and copies its columns
' into the properties by matching column names to property names through reflection. The empty
' constructor leaves everything unset for a caller to fill. Insert and update rebuild an adapter,
' dataset and SqlCommandBuilder in the class fields from the session connection "cnGlobal" and
' write through SqlDataAdapter.Update, while delete sends a plain DELETE through SQLNative. Update
' clears columns whose property is unset, so load or fully set an object before updating it.
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection

Public Class project_misc

#Region " Public Attributes "
    ''' <summary>
    ''' For the Nullable and String fields, no value means unset. Update turns an unset value into
    ''' NULL, while insert simply does not assign that column.
    ''' </summary>
    Private _project_misc_id As Guid
    Private _project_id As Guid
    Private _ol_client_id As Int32?
    Private _completed_year As Int32?
    Private _completion_date As DateTime?
    Private _construction_cost As [Double]?
    Private _construction_measure As [Double]?
    Private _description_long As String
    Private _description_short As String
    Private _sitework_measurement As [Double]?
    Private _start_date As DateTime?
    Private _misc As String
    Private _sitework_unit As String
    Private _construction_unit As String
    Private _photo_folder_id As Guid?
    Private _notes_secure As String

#End Region

    ''' <summary>
    ''' These are replaced on each insert or update call and used only within it.
    ''' </summary>
    Private _ds_project_misc As DataSet
    Private _da_project_misc As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Property project_misc_id() As Guid
        Get
            Return _project_misc_id
        End Get
        Set(ByVal Value As Guid)
            _project_misc_id = Value
        End Set
    End Property
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property
    Public Property ol_client_id() As Int32?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int32?)
            _ol_client_id = Value
        End Set
    End Property
    Public Property completed_year() As Int32?
        Get
            Return _completed_year
        End Get
        Set(ByVal Value As Int32?)
            _completed_year = Value
        End Set
    End Property
    Public Property completion_date() As DateTime?
        Get
            Return _completion_date
        End Get
        Set(ByVal Value As DateTime?)
            _completion_date = Value
        End Set
    End Property
    Public Property construction_cost() As [Double]?
        Get
            Return _construction_cost
        End Get
        Set(ByVal Value As [Double]?)
            _construction_cost = Value
        End Set
    End Property
    Public Property construction_measure() As [Double]?
        Get
            Return _construction_measure
        End Get
        Set(ByVal Value As [Double]?)
            _construction_measure = Value
        End Set
    End Property
    Public Property description_long() As String
        Get
            Return _description_long
        End Get
        Set(ByVal Value As String)
            _description_long = Value
        End Set
    End Property
    Public Property description_short() As String
        Get
            Return _description_short
        End Get
        Set(ByVal Value As String)
            _description_short = Value
        End Set
    End Property
    Public Property sitework_measurement() As [Double]?
        Get
            Return _sitework_measurement
        End Get
        Set(ByVal Value As [Double]?)
            _sitework_measurement = Value
        End Set
    End Property
    Public Property start_date() As DateTime?
        Get
            Return _start_date
        End Get
        Set(ByVal Value As DateTime?)
            _start_date = Value
        End Set
    End Property
    Public Property misc() As String
        Get
            Return _misc
        End Get
        Set(ByVal Value As String)
            _misc = Value
        End Set
    End Property
    Public Property sitework_unit() As String
        Get
            Return _sitework_unit
        End Get
        Set(ByVal Value As String)
            _sitework_unit = Value
        End Set
    End Property
    Public Property construction_unit() As String
        Get
            Return _construction_unit
        End Get
        Set(ByVal Value As String)
            _construction_unit = Value
        End Set
    End Property


    Public Property photo_folder_id() As Guid?
        Get
            Return _photo_folder_id
        End Get
        Set(ByVal Value As Guid?)
            _photo_folder_id = Value
        End Set
    End Property
    Public Property notes_secure() As String
        Get
            Return _notes_secure
        End Get
        Set(ByVal Value As String)
            _notes_secure = Value
        End Set
    End Property
#Region " Constructors "


    ''' <summary>
    ''' p_id is the project_misc_id as text, with single quotes doubled before it goes into the
    ''' literal. When no row is found, every property keeps its default.
    ''' </summary>
    Public Sub New(ByVal p_id As String)
        Dim p_data As New DataTable

        Try

            p_data = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT * FROM project_misc WHERE project_misc_id = '" & Replace(p_id, "'", "''") & "';")
            If Not p_data Is Nothing Then
                If p_data.Rows.Count > 0 Then
                    ' Every public property is paired with every column, so a property is set only
                    ' when a column of exactly its name exists. Extra columns, and properties
                    ' without a column, are ignored. Only the first row is read.
                    For Each info As PropertyInfo In Me.GetType().GetProperties()
                        For Each col As DataColumn In p_data.Columns
                            If col.ColumnName = info.Name Then
                                ' NULL columns are skipped, which leaves the property at Nothing
                                ' or, for a Guid property, at Guid.Empty.
                                If Not p_data.Rows(0).Item(col.ColumnName) Is DBNull.Value Then
                                    ' The value is converted to the property type, e.g. the text
                                    ' of a measure column into Double?.
                                    info.SetValue(Me, Convert.ChangeType(p_data.Rows(0).Item(col.ColumnName), If(Nullable.GetUnderlyingType(info.PropertyType), info.PropertyType)), Nothing)
                                End If
                            End If

                        Next
                    Next

                End If
            End If
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its stack trace kept, so
            ' a failed load reaches the caller unchanged.
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Leaves every property unset, for building a new row before Insert_project_misc.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

    Public Function Insert_project_misc() As Boolean

        ' The 1=2 filter returns no rows but loads the schema, so NewRow below has every column.
        _da_project_misc = New SqlDataAdapter("SELECT * FROM project_misc WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_misc = New DataSet
        _da_project_misc.Fill(_ds_project_misc)
        _cmdBuilder = New SqlCommandBuilder(_da_project_misc)

        Dim p_NewRow As DataRow = _ds_project_misc.Tables(0).NewRow()

        p_NewRow.BeginEdit()

        ' Guid.Empty counts as unset here, because a Guid compared with Nothing means the empty
        ' Guid.
        If Not project_misc_id = Nothing Then
            p_NewRow("project_misc_id") = project_misc_id
        End If
        If Not project_id = Nothing Then
            p_NewRow("project_id") = project_id
        End If
        If ol_client_id.HasValue Then
            p_NewRow("ol_client_id") = ol_client_id
        End If
        If completed_year.HasValue Then
            p_NewRow("completed_year") = completed_year
        End If
        If completion_date.HasValue Then
            p_NewRow("completion_date") = completion_date
        End If
        If construction_cost.HasValue Then
            p_NewRow("construction_cost") = construction_cost
        End If
        If construction_measure.HasValue Then
            p_NewRow("construction_measure") = construction_measure
        End If
        ' = Nothing is also true for an empty string, so empty descriptions are skipped on insert.
        ' The Is Nothing tests below for misc, the units and notes do write empty text.
        If Not description_long = Nothing Then
            p_NewRow("description_long") = description_long
        End If
        If Not description_short = Nothing Then
            p_NewRow("description_short") = description_short
        End If
        If sitework_measurement.HasValue Then
            p_NewRow("sitework_measurement") = sitework_measurement
        End If
        If start_date.HasValue Then
            p_NewRow("start_date") = start_date
        End If
        If Not misc Is Nothing Then
            p_NewRow("misc") = misc
        End If
        If Not sitework_unit Is Nothing Then
            p_NewRow("sitework_unit") = sitework_unit
        End If
        If Not construction_unit Is Nothing Then
            p_NewRow("construction_unit") = construction_unit
        End If
        If photo_folder_id.HasValue Then
            p_NewRow("photo_folder_id") = photo_folder_id
        End If
        If Not notes_secure Is Nothing Then
            p_NewRow("notes_secure") = notes_secure
        End If
        p_NewRow.EndEdit()
        _ds_project_misc.Tables(0).Rows.Add(p_NewRow)
        _da_project_misc.Update(_ds_project_misc)
        ' Always returns True once Update returns; database errors come out as exceptions.
        Return True
    End Function

    Public Function Update_project_misc(ByVal p_id As Guid) As Boolean

        ' The select fetches by project_misc_id. With no match the method returns False and
        ' nothing is written.
        _da_project_misc = New SqlDataAdapter("SELECT * FROM project_misc WHERE project_misc_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_misc = New DataSet
        _da_project_misc.Fill(_ds_project_misc)
        _cmdBuilder = New SqlCommandBuilder(_da_project_misc)

        If _ds_project_misc.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        Dim p_Row As DataRow = _ds_project_misc.Tables(0).Rows(0)
        p_Row.BeginEdit()

        ' These assignments write only set values; the reflection pass further down clears the
        ' rest.
        If Not project_misc_id = Nothing Then
            p_Row("project_misc_id") = project_misc_id
        End If
        If Not project_id = Nothing Then
            p_Row("project_id") = project_id
        End If
        If ol_client_id.HasValue Then
            p_Row("ol_client_id") = ol_client_id
        End If
        If completed_year.HasValue Then
            p_Row("completed_year") = completed_year
        End If
        If completion_date.HasValue Then
            p_Row("completion_date") = completion_date
        End If
        If construction_cost.HasValue Then
            p_Row("construction_cost") = construction_cost
        End If
        If construction_measure.HasValue Then
            p_Row("construction_measure") = construction_measure
        End If

        ' Unlike insert, this uses Is Nothing, so an empty description is written as empty text.
        If Not description_long Is Nothing Then
            p_Row("description_long") = description_long
        End If

        If Not description_short Is Nothing Then
            p_Row("description_short") = description_short
        End If
        If sitework_measurement.HasValue Then
            p_Row("sitework_measurement") = sitework_measurement
        End If
        If start_date.HasValue Then
            p_Row("start_date") = start_date
        End If
        If Not misc Is Nothing Then
            p_Row("misc") = misc
        End If
        If Not sitework_unit Is Nothing Then
            p_Row("sitework_unit") = sitework_unit
        End If
        If Not construction_unit Is Nothing Then
            p_Row("construction_unit") = construction_unit
        End If


        If photo_folder_id.HasValue Then
            p_Row("photo_folder_id") = photo_folder_id
        End If


        If Not notes_secure Is Nothing Then
            p_Row("notes_secure") = notes_secure
        End If
        ' A Nullable property without a value boxes to Nothing, as does an unset String, so its
        ' matching column becomes NULL. Guid properties box to a Guid and are never cleared. For
        ' example, with construction_cost set to 500 and start_date never set, the row gets 500
        ' and a NULL start_date, even if it held a value before.
        For Each info As PropertyInfo In Me.GetType().GetProperties()
            For Each col As DataColumn In _ds_project_misc.Tables(0).Columns
                If col.ColumnName = info.Name Then
                    If info.GetValue(Me, Nothing) Is Nothing Then
                        p_Row(col.ColumnName) = DBNull.Value
                    End If
                End If
            Next
        Next

        p_Row.EndEdit()

        ' The SqlCommandBuilder supplies the UPDATE command from the select, and Update sends the
        ' one modified row.
        _da_project_misc.Update(_ds_project_misc)
        Return True
    End Function

    Public Function Delete_project_misc(ByVal p_id As Guid) As Boolean

        ' Removes the row with this project_misc_id. The result is whatever SQLNative.ExecuteSql
        ' reports.
        Dim p_sql As String = "DELETE FROM project_misc WHERE project_misc_id = '" & p_id.ToString() & "';"
        Dim pSQLNative As New SQLNative
        Return pSQLNative.ExecuteSql(p_sql, False)
    End Function


End Class

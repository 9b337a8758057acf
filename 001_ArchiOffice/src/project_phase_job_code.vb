' Reads and writes rows of the project_phase_job_code table through the SqlConnection held in the
' web session under "cnGlobal". Callers set the four properties and then call
' Insert_project_phase_job_code or Update_pref_phases_job_codes, which copy the set values into a
' DataSet row and save it. Each of those calls rebuilds the shared adapter, DataSet and command
' builder fields, so those fields only reflect the latest call. The delete methods bypass the
' DataSet and send a built SQL string through SQLNative.ExecuteSql.
Imports System.Data.SqlClient
Public Class project_phase_job_code

#Region "My Variables"
    Private _project_phase_job_code_id As Guid
    Private _project_phase_id As Guid
    Private _project_job_code_id As Guid
    ''' <summary>
    ''' Nullable so that 0 can be stored: Insert and Update test it with IsNot Nothing, so a value
    ''' of 0 is written and only an unset value is skipped.
    ''' </summary>
    Private _ol_client_id As Short?

    ' Data access variables
    Dim _ds_project_phase_job_code As System.Data.DataSet
    Dim _da_project_phase_job_code As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Property Section"
    Property project_phase_job_code_id() As Guid
        Get
            Return _project_phase_job_code_id
        End Get
        Set(ByVal value As Guid)
            _project_phase_job_code_id = value
        End Set
    End Property
    Property project_phase_id() As Guid
        Get
            Return _project_phase_id
        End Get
        Set(ByVal value As Guid)
            _project_phase_id = value
        End Set
    End Property
    Property project_job_code_id() As Guid
        Get
            Return _project_job_code_id
        End Get
        Set(ByVal value As Guid)
            _project_job_code_id = value
        End Set
    End Property
    Property ol_client_id() As Short?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Short?)
            _ol_client_id = value
        End Set
    End Property
#End Region


#Region "New!"
    Public Sub New()

    End Sub
#End Region

#Region "Insert"
    Public Function Insert_project_phase_job_code() As Boolean
        ' The WHERE 1=2 filter returns no rows, so Fill only loads the table's columns. That gives
        ' NewRow an empty row shape and gives the builder a SELECT from which it derives the
        ' INSERT.
        _da_project_phase_job_code = New SqlDataAdapter("SELECT * FROM project_phase_job_code WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_phase_job_code = New System.Data.DataSet
        _da_project_phase_job_code.Fill(_ds_project_phase_job_code)
        _cmdBuilder = New SqlCommandBuilder(_da_project_phase_job_code)
        Dim dr As System.Data.DataRow
        dr = _ds_project_phase_job_code.Tables(0).NewRow
        dr.BeginEdit()
        ' A Guid compared with Nothing is compared with Guid.Empty, so an id still at its default
        ' leaves its column unassigned in the new row.
        If project_phase_job_code_id <> Nothing Then
            dr("project_phase_job_code_id") = _project_phase_job_code_id
        End If
        If project_phase_id <> Nothing Then
            dr("project_phase_id") = _project_phase_id
        End If
        If project_job_code_id <> Nothing Then
            dr("project_job_code_id") = _project_job_code_id
        End If
        If ol_client_id IsNot Nothing Then
            dr("ol_client_id") = _ol_client_id
        End If
        dr.EndEdit()
        _ds_project_phase_job_code.Tables(0).Rows.Add(dr)
        ' Update sends the one added row as an INSERT. There is no Try, so a database error
        ' reaches the caller, and True is returned only after a successful save.
        _da_project_phase_job_code.Update(_ds_project_phase_job_code)
        Return True
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Loads the row whose project_phase_job_code_id equals p_id, copies every set property onto it
    ''' and saves it. Returns False without writing when no row matches. The builder can only form
    ''' the UPDATE if the table's select includes a primary key or unique column.
    ''' </summary>
    Public Function Update_pref_phases_job_codes(ByVal p_id As Guid) As Boolean
        ' Opens the table for updating
        _da_project_phase_job_code = New SqlDataAdapter("SELECT * FROM project_phase_job_code WHERE project_phase_job_code_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_phase_job_code = New System.Data.DataSet
        _da_project_phase_job_code.Fill(_ds_project_phase_job_code)
        _cmdBuilder = New SqlCommandBuilder(_da_project_phase_job_code)
        ' Update
        '  Initializes a dr to the datarow of the table which user wants to update
        Dim dr As System.Data.DataRow
        If _ds_project_phase_job_code.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            dr = _ds_project_phase_job_code.Tables(0).Rows(0)
            dr.BeginEdit()
            ' Only properties that differ from their defaults overwrite the loaded values, so an
            ' unset property keeps the stored value. A set project_phase_job_code_id is written
            ' too, even if it differs from p_id.
            If project_phase_job_code_id <> Nothing Then
                dr("project_phase_job_code_id") = _project_phase_job_code_id
            End If
            If project_phase_id <> Nothing Then
                dr("project_phase_id") = _project_phase_id
            End If
            If project_job_code_id <> Nothing Then
                dr("project_job_code_id") = _project_job_code_id
            End If
            If ol_client_id IsNot Nothing Then
                dr("ol_client_id") = _ol_client_id
            End If
            dr.EndEdit()
            _da_project_phase_job_code.Update(_ds_project_phase_job_code)
            Return True
        End If
    End Function

#End Region

#Region "Delete"
    ''' <summary>
    ''' With pJobCodeID left empty, deletes the single row keyed by p_id. With any other value, p_id
    ''' is ignored and every row with that project_job_code_id is deleted.
    ''' </summary>
    Public Function Delete_project_phase_job_code(ByVal p_id As Guid, Optional pJobCodeID As String = "") As Boolean
        Dim l_str_sql As String
        If pJobCodeID = "" Then
            l_str_sql = "DELETE FROM project_phase_job_code WHERE project_phase_job_code_id = '" & p_id.ToString & "';"
        Else
            ' Doubling single quotes keeps a quote inside pJobCodeID from closing the SQL string
            ' literal.
            l_str_sql = "DELETE FROM project_phase_job_code WHERE project_job_code_id = '" & Replace(pJobCodeID, "'", "''") & "';"
        End If


        Dim sql As New SQLNative
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Deletes rows of one phase. With pJobCode True, the default, only the row for pJobCodeID
    ''' within that phase goes. With pJobCode False, every row of the phase is deleted and
    ''' pJobCodeID is unused.
    ''' </summary>
    Public Function Delete_project_phase_job_code_By_PhaseID(ByVal phaseId As Guid, pJobCodeID As Guid, Optional pJobCode As Boolean = True) As Boolean

        Dim l_str_sql As String = "DELETE FROM project_phase_job_code WHERE project_phase_id='" & phaseId.ToString & "' "

        If pJobCode = True Then
            l_str_sql = l_str_sql & " AND project_job_code_id = '" & pJobCodeID.ToString & "';"
        End If


        Dim sql As New SQLNative
        If sql.ExecuteSql(l_str_sql, False) Then ' send the query contents to the function to update the database
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class

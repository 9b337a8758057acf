Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Link row between a phase and a job code. Insert and update write only the fields that were set.
''' </summary>
Public Class pref_phases_job_codes
    Private _ds_pref_phases_job_codes As DataSet
    Private _da_pref_phases_job_codes As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _pref_phase_job_code_id As Guid
    Private _pref_phase_id As Guid
    Private _pref_job_code_id As Guid
    ''' <summary>
    ''' Reading ol_client_id before it was set throws InvalidOperationException, because the getter
    ''' reads .Value.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)

    Public Sub New()
        ' Class constructor, call our "fpSetVariableToNothing" subroutine
        ' to set all of our private class variables to nothing
        fpSetVariableToNothing()
    End Sub

    Public Property pref_phase_job_code_id() As Guid
        Get
            Return _pref_phase_job_code_id
        End Get
        Set(ByVal Value As Guid)
            _pref_phase_job_code_id = Value
        End Set
    End Property

    Public Property pref_phase_id() As Guid
        Get
            Return _pref_phase_id
        End Get
        Set(ByVal Value As Guid)
            _pref_phase_id = Value
        End Set
    End Property

    Public Property pref_job_code_id() As Guid
        Get
            Return _pref_job_code_id
        End Get
        Set(ByVal Value As Guid)
            _pref_job_code_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.Value
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property


    Private Sub fpSetVariableToNothing()
        ' Simply set each of our class level
        ' variables to "nothing" or in other words, clear their current 
        ' values so that we will then be ready to use the object to
        ' obtain information from the database, to add a new record in the
        ' database or update an existing record in the database.

        _pref_phase_job_code_id = Nothing
        _pref_phase_id = Nothing
        _pref_job_code_id = Nothing
        _ol_client_id = Nothing
    End Sub

    ''' <summary>
    ''' Insert_pref_phases_job_codes inserts the information currently
    ''' set in this class object into the pref_phases_job_codes table in
    ''' the database
    ''' </summary>
    ''' <returns>Returns true upon successful insert</returns>
    Public Function Insert_pref_phases_job_codes() As Boolean
        ' WHERE 1=2 loads the column layout without any rows, which the builder and NewRow need.
        _da_pref_phases_job_codes = New SqlDataAdapter("SELECT * FROM pref_phases_job_codes WHERE 1=2;",
                                          CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases_job_codes = New DataSet
        _da_pref_phases_job_codes.Fill(_ds_pref_phases_job_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases_job_codes)
        Dim drNewRow As DataRow = _ds_pref_phases_job_codes.Tables(0).NewRow
        drNewRow.BeginEdit()
        ' Guids still at their default value are taken as unset and left out.
        If _pref_phase_job_code_id <> Nothing Then drNewRow("pref_phase_job_code_id") = _pref_phase_job_code_id
        If _pref_phase_id <> Nothing Then drNewRow("pref_phase_id") = _pref_phase_id
        If _pref_job_code_id <> Nothing Then drNewRow("pref_job_code_id") = _pref_job_code_id
        If _ol_client_id.HasValue Then drNewRow("ol_client_id") = _ol_client_id
        drNewRow.EndEdit()
        _ds_pref_phases_job_codes.Tables(0).Rows.Add(drNewRow)
        ' Failures raise exceptions here, so True is never returned for a failed insert.
        _da_pref_phases_job_codes.Update(_ds_pref_phases_job_codes)

        Return True
    End Function

    ''' <summary>
    ''' Update_pref_phases_job_codes updates the record in the
    ''' pref_phases_job_codes table with the information currently
    ''' set in this class object
    ''' </summary>
    ''' <returns>Returns true upon successful update, false if the record was not found</returns>
    Public Function Update_pref_phases_job_codes(ByVal p_id As Guid) As Boolean
        _da_pref_phases_job_codes = New SqlDataAdapter("SELECT * FROM pref_phases_job_codes WHERE pref_phase_job_code_id = '" & p_id.ToString() & "';",
                                      CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases_job_codes = New DataSet
        _da_pref_phases_job_codes.Fill(_ds_pref_phases_job_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases_job_codes)
        If _ds_pref_phases_job_codes.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim drEditRow As DataRow = _ds_pref_phases_job_codes.Tables(0).Rows(0)
            drEditRow.BeginEdit()
            ' This overwrites the stored id of the loaded row. The row itself is chosen by p_id.
            If _pref_phase_job_code_id <> Nothing Then drEditRow("pref_phase_job_code_id") = _pref_phase_job_code_id
            If _pref_phase_id <> Nothing Then drEditRow("pref_phase_id") = _pref_phase_id
            If _pref_job_code_id <> Nothing Then drEditRow("pref_job_code_id") = _pref_job_code_id
            If _ol_client_id.HasValue Then drEditRow("ol_client_id") = _ol_client_id
            drEditRow.EndEdit()
            _da_pref_phases_job_codes.Update(_ds_pref_phases_job_codes)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Delete_pref_phases_job_codes deletes the record with the given id
    ''' from the pref_phases_job_codes table in the database
    ''' </summary>
    ''' <returns>Returns true upon successful delete, false otherwise</returns>
    Public Function Delete_pref_phases_job_codes(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM pref_phases_job_codes WHERE pref_phase_job_code_id = '" & p_id.ToString() & "';"


        Dim x As New SQLNative
        Return x.ExecuteSql(strSql, False) <> 0
    End Function

    ''' <summary>
    ''' Removes every job code link of one phase, however many there are.
    ''' </summary>
    Public Function Delete_pref_phases_job_codes_by_pref_phase_id(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM pref_phases_job_codes WHERE pref_phase_id = '" & p_id.ToString() & "';"


        Dim x As New SQLNative
        Return x.ExecuteSql(strSql, False) <> 0
    End Function

    ''' <summary>
    ''' Removes only the links that match both the phase and the job code.
    ''' </summary>
    Public Function Delete_pref_phase_job_code_By_PhaseID(ByVal phaseId As Guid, ByVal pJobCodeID As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM pref_phases_job_codes WHERE pref_phase_id='" & phaseId.ToString() & "' AND pref_job_code_id = '" & pJobCodeID.ToString() & "';"


        Dim x As New SQLNative
        ' True when ExecuteSql returns a value other than zero.
        Return x.ExecuteSql(strSql, False) <> 0
    End Function
End Class

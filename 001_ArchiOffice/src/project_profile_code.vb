' Holds one link between a project and a profile code and stores it in the project_profile_code
' table through the session's cnGlobal SqlConnection. Insert and update follow the same pattern:
' fill a DataSet from a SqlDataAdapter, copy only the set properties into a DataRow, and let a
' SqlCommandBuilder generate the write. All three methods catch exceptions and report failure as
' False.
Imports System.Web

Public Class project_profile_code

#Region "Private Variables"

    ''' <summary>
    ''' Guid.Empty counts as unset for the Guid fields and Nothing for ol_client_id; unset values
    ''' are not copied to the row.
    ''' </summary>
    Private _project_profile_code_id As Guid
    Private _project_id As Guid
    Private _ol_client_id As Short?
    Private _profile_code_id As Guid

    Private _ds_project_profile_code As DataSet
    Private _da_project_profile_code As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

#End Region


#Region "Public Properties"

    Public Property project_profile_code_id As Guid
        Get
            Return _project_profile_code_id
        End Get
        Set(ByVal value As Guid)
            _project_profile_code_id = value
        End Set
    End Property

    Public Property project_id As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property

    Public Property ol_client_id As Short?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Short?)
            _ol_client_id = value
        End Set
    End Property

    Public Property profile_code_id As Guid
        Get
            Return _profile_code_id
        End Get
        Set(ByVal value As Guid)
            _profile_code_id = value
        End Set
    End Property

#End Region

    Public Function Insert_project_profile_code() As Boolean
        Try
            ' WHERE 1=2 returns just the column layout, giving NewRow the table schema and the
            ' builder a SELECT to derive its INSERT from.
            _da_project_profile_code = New SqlClient.SqlDataAdapter("SELECT * FROM project_profile_code WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project_profile_code = New DataSet
            _da_project_profile_code.Fill(_ds_project_profile_code)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_profile_code)

            Dim _dr_project_profile_code As DataRow = _ds_project_profile_code.Tables(0).NewRow
            _dr_project_profile_code.BeginEdit()

            ' Example: with project_id and profile_code_id set but project_profile_code_id left as
            ' Guid.Empty, that id column is not assigned and stays null in the DataRow.
            If project_profile_code_id <> Nothing Then _dr_project_profile_code("project_profile_code_id") = project_profile_code_id
            If project_id <> Nothing Then _dr_project_profile_code("project_id") = project_id
            If ol_client_id IsNot Nothing Then _dr_project_profile_code("ol_client_id") = ol_client_id
            If profile_code_id <> Nothing Then _dr_project_profile_code("profile_code_id") = profile_code_id
            _dr_project_profile_code.EndEdit()

            ' Adding the row marks it Added, which is what makes Update issue an INSERT.
            _ds_project_profile_code.Tables(0).Rows.Add(_dr_project_profile_code)
            _da_project_profile_code.Update(_ds_project_profile_code)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Overwrites the set columns of the row whose project_profile_code_id equals p_id. Unlike the
    ''' project_contact updates, errors here are caught and returned as False.
    ''' </summary>
    Public Function Update_project_profile_code(p_id As Guid) As Boolean
        Try

            ''-- Get Record...
            _da_project_profile_code = New SqlClient.SqlDataAdapter("SELECT * FROM project_profile_code WHERE project_profile_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project_profile_code = New DataSet
            _da_project_profile_code.Fill(_ds_project_profile_code)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_profile_code)

            ' Exit Function leaves the result at its default of False, so a missing row is
            ' reported just like a failure.
            If Not _ds_project_profile_code.Tables(0).Rows.Count > 0 Then Exit Function
            Dim _dr_project_profile_code As DataRow = _ds_project_profile_code.Tables(0).Rows(0)
            _dr_project_profile_code.BeginEdit()

            If project_profile_code_id <> Nothing Then _dr_project_profile_code("project_profile_code_id") = project_profile_code_id
            If project_id <> Nothing Then _dr_project_profile_code("project_id") = project_id
            If ol_client_id IsNot Nothing Then _dr_project_profile_code("ol_client_id") = ol_client_id
            If profile_code_id <> Nothing Then _dr_project_profile_code("profile_code_id") = profile_code_id
            _dr_project_profile_code.EndEdit()

            ' Only Rows(0) was edited, and the builder turns that change into the UPDATE.
            _da_project_profile_code.Update(_ds_project_profile_code)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of SQLNative.ExecuteSql, or False if building or running the statement
    ''' throws.
    ''' </summary>
    Public Function Delete_project_profile_code(p_id As Guid) As Boolean
        Try
            Dim strSQL As String = "DELETE FROM project_profile_code WHERE project_profile_code_id = '" & p_id.ToString & "';"
            Dim l_sqlNative As New SQLNative
            Return l_sqlNative.ExecuteSql(strSQL, False)

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

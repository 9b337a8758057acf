' Saves rows of the drawing_contact table from four property values, using the SqlConnection held
' in the session under "cnGlobal". Insert and update each load a fresh adapter and dataset into
' the shared fields. A SqlCommandBuilder derives the write command from the select, every set
' property is copied into the row, and Update pushes it back. Deletion skips the adapter and hands
' a DELETE statement to SQLNative.
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient

Public Class drawing_contact

    Private _drawing_contact_id As Guid
    Private _drawing_id As Guid
    Private _ol_client_id As Int16?
    Private _contact_id As Guid

    ''' <summary>
    ''' Each insert or update call recreates these, so they hold only the last call's adapter,
    ''' dataset and builder and nothing carries between calls.
    ''' </summary>
    Private _ds_drawing_contact As DataSet
    Private _da_drawing_contact As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Property drawing_contact_id() As Guid
        Get
            Return _drawing_contact_id
        End Get
        Set(ByVal Value As Guid)
            _drawing_contact_id = Value
        End Set
    End Property
    Public Property drawing_id() As Guid
        Get
            Return _drawing_id
        End Get
        Set(ByVal Value As Guid)
            _drawing_id = Value
        End Set
    End Property
    Public Property ol_client_id() As Int16?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int16?)
            _ol_client_id = Value
        End Set
    End Property
    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
        End Set
    End Property

    Public Function Insert_drawing_contact() As Boolean

        ' The always-false filter returns no rows but still loads the table's columns, so NewRow
        ' below gets the full schema to fill.
        _da_drawing_contact = New SqlDataAdapter("SELECT * FROM drawing_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_contact = New DataSet
        _da_drawing_contact.Fill(_ds_drawing_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_contact)

        Dim p_NewRow As DataRow = _ds_drawing_contact.Tables(0).NewRow()

        p_NewRow.BeginEdit()

        ' A Guid compared with Nothing is tested against Guid.Empty, so an unset identifier leaves
        ' its column unassigned in the new row.
        If Not drawing_contact_id = Nothing Then
            p_NewRow("drawing_contact_id") = drawing_contact_id
        End If
        If Not drawing_id = Nothing Then
            p_NewRow("drawing_id") = drawing_id
        End If
        If Not contact_id = Nothing Then
            p_NewRow("contact_id") = contact_id
        End If
        If ol_client_id.HasValue Then
            p_NewRow("ol_client_id") = ol_client_id
        End If

        p_NewRow.EndEdit()
        _ds_drawing_contact.Tables(0).Rows.Add(p_NewRow)
        _da_drawing_contact.Update(_ds_drawing_contact)
        ' Returns True whenever Update finishes; a failed write comes back as an exception, not as
        ' False.
        Return True
    End Function

    Public Function Update_drawing_contact(ByVal p_id As Guid) As Boolean

        _da_drawing_contact = New SqlDataAdapter("SELECT * FROM drawing_contact WHERE drawing_contact_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_contact = New DataSet
        _da_drawing_contact.Fill(_ds_drawing_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_contact)

        ' When no row has this id there is nothing to change, and this is the only case in which
        ' the method returns False.
        If _ds_drawing_contact.Tables(0).Rows.Count() = 0 Then
            Return False
        End If

        Dim p_Row As DataRow = _ds_drawing_contact.Tables(0).Rows(0)
        p_Row.BeginEdit()

        If Not drawing_contact_id = Nothing Then
            p_Row("drawing_contact_id") = drawing_contact_id
        End If
        If Not drawing_id = Nothing Then
            p_Row("drawing_id") = drawing_id
        End If
        If Not contact_id = Nothing Then
            p_Row("contact_id") = contact_id
        End If
        If ol_client_id.HasValue Then
            p_Row("ol_client_id") = ol_client_id
        End If

        p_Row.EndEdit()

        _da_drawing_contact.Update(_ds_drawing_contact)
        Return True
    End Function

    Public Function Delete_drawing_contact(ByVal p_id As Guid, Optional pDrawID As String = "") As Boolean

        Dim p_sql As String
        ' An empty drawing id removes one link by its own id. Otherwise every link of that drawing
        ' is deleted and p_id is ignored. Doubling quotes turns a value such as ab'c into ab''c
        ' inside the literal.
        If pDrawID = String.Empty Then
            p_sql = "DELETE FROM drawing_contact WHERE drawing_contact_id = '" & p_id.ToString() & "';"
        Else
            p_sql = "DELETE FROM drawing_contact WHERE drawing_id = '" & Replace(pDrawID, "'", "''") & "';"
        End If
        Dim pSQLNative As New SQLNative
        Return pSQLNative.ExecuteSql(p_sql, False)
    End Function


End Class

' Holds two classes that write rows for events. clsEvent_Attendees adds attendees to
' Event_Attendee. Its constructor loads an empty, schema-only copy of the table and builds a
' SqlCommandBuilder. The caller then sets the attendee properties and calls
' Insert_AssignProjectContactstoAsAttendee, which first runs a duplicate check through a COUNT
' query and then sends the new row through the adapter. event_document inserts, updates and
' deletes event_document rows through the session's "cnGlobal" connection. Every public method
' there turns any exception into a False result.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Data.SqlClient
Imports BQTimeLock2016Netx64
Imports IO = System.IO
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.Security
Imports System.Drawing.Color

Public Class clsEvent_Attendees

    Private _da_AssignProjectConatctsAsEventAttendee As System.Data.SqlClient.SqlDataAdapter = Nothing
    Private _dt_AssignProjectConatctsAsEventAttendee As System.Data.DataTable = Nothing
    Private _cb_AssignProjectConatctsAsEventAttendee As System.Data.SqlClient.SqlCommandBuilder = Nothing
    Private _Connection As SqlConnection = Nothing
    Private Shared cnSrc As SqlConnection

    ''' <summary>
    ''' The connection must be assigned before the schema load, because the adapter built there uses
    ''' _Connection.
    ''' </summary>
    Public Sub New()
        _Connection = clsEvents.Connection()
        _dt_AssignProjectConatctsAsEventAttendee = New System.Data.DataTable
        Get_EventAttendeeTable_Schema("SELECT * FROM Event_Attendee WHERE 1=2")
    End Sub

    Dim _Event_id_Attendee As Integer
    Public Property Event_id_Attendee() As Integer
        Get
            Return _Event_id_Attendee
        End Get
        Set(ByVal value As Integer)
            _Event_id_Attendee = value
        End Set
    End Property
    Dim _Event_User_id_Attendee As String
    Public Property user_id_Attendee() As String
        Get
            Return _Event_User_id_Attendee
        End Get
        Set(ByVal value As String)
            _Event_User_id_Attendee = value
        End Set
    End Property
    Dim _contact_id_Attendee As String
    Public Property contact_id_Attendee() As String
        Get
            Return _contact_id_Attendee
        End Get
        Set(ByVal value As String)
            _contact_id_Attendee = value
        End Set
    End Property
    Dim _description_Attendee As String
    Public Property description_Attendee() As String
        Get
            Return _description_Attendee
        End Get
        Set(ByVal value As String)
            _description_Attendee = value
        End Set
    End Property
    Dim _clc_user_name_Attendee As String
    Public Property clc_user_name_Attendee() As String
        Get
            Return _clc_user_name_Attendee
        End Get
        Set(ByVal value As String)
            _clc_user_name_Attendee = value
        End Set
    End Property
    Dim _ol_client_id_Attendee As String
    Public Property ol_client_id_Attendee() As String
        Get
            Return _ol_client_id_Attendee
        End Get
        Set(ByVal value As String)
            _ol_client_id_Attendee = value
        End Set
    End Property
    Dim _clc_event_conflict_Attendee As String
    Public Property clc_event_conflict_Attendee() As String
        Get
            Return _clc_event_conflict_Attendee
        End Get
        Set(ByVal value As String)
            _clc_event_conflict_Attendee = value
        End Set
    End Property

    ''' <summary>
    ''' The WHERE 1=2 filter returns no rows but gives the DataTable its column schema, which NewRow
    ''' needs. The command builder then derives the INSERT from this SELECT. OverwriteChanges makes
    ''' any generated UPDATE or DELETE match on the primary key only.
    ''' </summary>
    Private Sub Get_EventAttendeeTable_Schema(ByVal sql As String)
        _da_AssignProjectConatctsAsEventAttendee = New System.Data.SqlClient.SqlDataAdapter(sql, _Connection)
        _da_AssignProjectConatctsAsEventAttendee.Fill(_dt_AssignProjectConatctsAsEventAttendee)
        _cb_AssignProjectConatctsAsEventAttendee = New System.Data.SqlClient.SqlCommandBuilder(_da_AssignProjectConatctsAsEventAttendee)
        _cb_AssignProjectConatctsAsEventAttendee.ConflictOption = ConflictOption.OverwriteChanges
    End Sub

    ''' <summary>
    ''' Passing "Team" makes the duplicate check key on user_id; any other value keys on contact_id.
    ''' The result is False when the attendee already exists or any error occurs, and True after the
    ''' adapter sends the row. For example, a contact already on event 5 gives a count above 0, and
    ''' the function returns False without inserting.
    ''' </summary>
    Public Function Insert_AssignProjectContactstoAsAttendee(Optional ByVal ptable As String = "") As Boolean
        If ptable = "Team" Then
            If CheckExisting_EventAttendee(user_id_Attendee, "Team") Then
                Insert_AssignProjectContactstoAsAttendee = False
                Exit Function
            End If
        Else
            If CheckExisting_EventAttendee(contact_id_Attendee) Then
                Insert_AssignProjectContactstoAsAttendee = False
                Exit Function
            End If
        End If


        ' The row goes into the instance's table. Once Update succeeds, the adapter accepts it, so
        ' it stays there as Unchanged, and later calls send only their own new row.
        Dim dr As DataRow = _dt_AssignProjectConatctsAsEventAttendee.NewRow()
        Try
            dr("event_attendee_id") = Guid.NewGuid
            dr("Event_id") = Event_id_Attendee
            If Not IsNothing(user_id_Attendee) Then dr("user_id") = user_id_Attendee
            ' For team members, contact_id and description are left unset, which stores them as
            ' DBNull.
            If ptable <> "Team" Then
                If Not IsNothing(contact_id_Attendee) Then dr("contact_id") = contact_id_Attendee
                If Not IsNothing(description_Attendee) Then dr("description") = description_Attendee
            End If
            If Not IsNothing(clc_user_name_Attendee) Then dr("clc_user_name") = clc_user_name_Attendee
            _dt_AssignProjectConatctsAsEventAttendee.Rows.Add(dr)
            _da_AssignProjectConatctsAsEventAttendee.Update(_dt_AssignProjectConatctsAsEventAttendee)
            Insert_AssignProjectContactstoAsAttendee = True

        Catch ex As Exception
            ' Rejecting changes removes the unsent Added row, so a later Update on this instance
            ' does not try to insert it again.
            _dt_AssignProjectConatctsAsEventAttendee.RejectChanges()
            Insert_AssignProjectContactstoAsAttendee = False
        End Try
    End Function

    ''' <summary>
    ''' Outside team mode, the id matches either a row's own contact_id or the contact linked
    ''' through user_id. In team mode it matches either a row's user_id or the user linked through
    ''' contact_id. Single quotes are doubled before the id is placed inside the SQL literal. A
    ''' Nothing id makes ToString throw; that error is caught, so the result is False.
    ''' </summary>
    Public Function CheckExisting_EventAttendee(ByVal pEAID As Object, Optional ByVal ptable As String = "") As Boolean
        Try
            Dim sql As String
            Dim l_EAID As String = pEAID.ToString.Replace("'", "''")
            If ptable <> "Team" Then
                sql = "SELECT COUNT(*) FROM Event_attendee LEFT JOIN contact ON Event_attendee.user_id = contact.user_id WHERE event_id = " & Event_id_Attendee & " AND (contact.contact_id = '" & l_EAID & "' OR Event_attendee.contact_id = '" & l_EAID & "')"
            Else
                sql = "SELECT COUNT(*) FROM Event_attendee LEFT JOIN contact ON Event_attendee.contact_id = contact.contact_id WHERE event_id = " & Event_id_Attendee & " AND (contact.user_id = '" & l_EAID & "' OR Event_attendee.user_id = '" & l_EAID & "')"
            End If
            ' The scalar count is read into a Double. Any value above zero means the attendee is
            ' already on the event.
            Dim i As Double = mdlData.gf_ExecuteQueryScalar(sql, HttpContext.Current.Session(""), "Integer")
            If i > 0 Then
                Return True
            Else
                CheckExisting_EventAttendee = False
            End If
        Catch ex As Exception
            ' Any failure counts as "not existing", so the insert goes ahead after a failed check.
            CheckExisting_EventAttendee = False
        End Try
    End Function
End Class
''' <summary>
''' Reads and writes single event_document rows. Each method opens a new adapter on the session
''' connection stored under "cnGlobal".
''' </summary>
Public Class event_document
    Private _event_document_id As System.Guid
    Private _event_id As System.Nullable(Of Long)
    Private _document_id As System.Guid
    Private _ol_client_id As System.Nullable(Of Short)
    Private _ds_event_document As System.Data.DataSet
    Private _da_event_document As System.Data.SqlClient.SqlDataAdapter
    Private _cmdBuilder As System.Data.SqlClient.SqlCommandBuilder

    Public Property event_document_id() As System.Guid
        Get
            Return _event_document_id
        End Get
        Set(ByVal value As System.Guid)
            _event_document_id = value
        End Set
    End Property
    Public Property event_id() As System.Nullable(Of Long)
        Get
            Return _event_id
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            _event_id = value
        End Set
    End Property
    Public Property document_id() As System.Guid
        Get
            Return _document_id
        End Get
        Set(ByVal value As System.Guid)
            _document_id = value
        End Set
    End Property
    Public Property ol_client_id() As System.Nullable(Of Short)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As System.Nullable(Of Short))
            _ol_client_id = value
        End Set
    End Property

    ''' <summary>
    ''' A schema-only fill plus the command builder produces the INSERT. Properties without a value
    ''' leave their columns unset.
    ''' </summary>
    Public Function Insert_event_document() As Boolean
        Try
            _da_event_document = New SqlClient.SqlDataAdapter("SELECT * FROM event_document WHERE 1=2;", _
                                CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_event_document = New Data.DataSet
            _da_event_document.Fill(_ds_event_document)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_event_document)
            Dim row As DataRow = _ds_event_document.Tables(0).NewRow
            row.BeginEdit()
            ' In VB, comparing a Guid with Nothing tests for Guid.Empty. An empty id therefore
            ' leaves the column unset.
            If event_document_id <> Nothing Then row("event_document_id") = event_document_id
            ' IsNot Nothing on a Nullable checks HasValue, so an unset event_id stays DBNull.
            If event_id IsNot Nothing Then row("event_id") = event_id
            If document_id <> Nothing Then row("document_id") = document_id
            If ol_client_id IsNot Nothing Then row("ol_client_id") = ol_client_id
            row.EndEdit()
            _ds_event_document.Tables(0).Rows.Add(row)
            _da_event_document.Update(_ds_event_document)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads the single row with the given id and overwrites only the columns whose property holds
    ''' a value. Update then sends the UPDATE that the builder generated.
    ''' </summary>
    Public Function Update_event_document(ByVal p_id As Guid) As Boolean
        Try
            _da_event_document = New SqlClient.SqlDataAdapter( _
            "SELECT * FROM event_document WHERE event_document_id = '" & p_id.ToString & "';", _
            CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_event_document = New Data.DataSet
            _da_event_document.Fill(_ds_event_document)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_event_document)
            ' Returns False when no row has this id.
            If _ds_event_document.Tables(0).Rows.Count = 0 Then Return False
            Dim row As DataRow = _ds_event_document.Tables(0).Rows(0)
            row.BeginEdit()
            If event_document_id <> Nothing Then row("event_document_id") = event_document_id
            If event_id IsNot Nothing Then row("event_id") = event_id
            If document_id <> Nothing Then row("document_id") = document_id
            If ol_client_id IsNot Nothing Then row("ol_client_id") = ol_client_id
            row.EndEdit()
            _da_event_document.Update(_ds_event_document)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The DELETE runs through SQLNative.ExecuteSql. The Double count it returns is converted to
    ''' the Boolean result, so 0 deleted rows gives False and any nonzero count gives True.
    ''' </summary>
    Public Function Delete_event_document(ByVal p_id As Guid) As Boolean
        Try
            Dim l_str_query As String = "DELETE FROM event_document WHERE event_document_id = '" & p_id.ToString & "';"
            Dim dbl_RowsDeleted As Double
            Dim l_SQL_Native As New SQLNative
            dbl_RowsDeleted = l_SQL_Native.ExecuteSql(l_str_query, False)
            Return dbl_RowsDeleted
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

' Maps one row of the project_address table to properties and writes it through a DataSet and
' SqlDataAdapter. Callers set the properties, then call Insert_project_address to add a row or
' Update_project_address with an id to change one. Both methods load the table through the
' SqlConnection kept in the ASP.NET session under "cnGlobal" and let SqlCommandBuilder produce the
' write command. Only properties that hold a value are copied into the row. Delete_project_member
' removes a row by id through SQLNative, and each call replaces the dataset, adapter and builder
' fields.
Imports System.Data.SqlClient
Imports System.Web

Public Class project_address

    'TABLE ====> project_address 


#Region "INITIALIZE"


    Private _project_address_id As Guid
    Private _project_id As Guid
    Private _ol_client_id As Int16
    Private _project_address1 As String
    Private _project_address2 As String
    Private _project_city As String
    Private _project_status As String
    Private _project_zip As String
    Private _project_state As String
    Private _project_country As String


#End Region

#Region "DATASET"


    ''' <summary>
    ''' Recreated by every Insert or Update call, so they only hold the state of the most recent
    ''' call.
    ''' </summary>
    Private _ds_project_address As DataSet
    Private _da_project_address As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

#End Region

#Region "PROPERTIES project_address "


    Public Property project_address_id() As Guid
        Get
            Return _project_address_id
        End Get
        Set(ByVal Value As Guid)
            _project_address_id = Value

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

    Public Property ol_client_id() As Int16
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int16)
            _ol_client_id = Value

        End Set
    End Property
    Public Property project_address1() As String
        Get
            Return _project_address1
        End Get
        Set(ByVal Value As String)
            _project_address1 = Value

        End Set
    End Property

    Public Property project_address2() As String
        Get
            Return _project_address2
        End Get
        Set(ByVal Value As String)
            _project_address2 = Value

        End Set
    End Property

    Public Property project_city() As String
        Get
            Return _project_city
        End Get
        Set(ByVal Value As String)
            _project_city = Value

        End Set
    End Property
    Public Property project_status() As String
        Get
            Return _project_status
        End Get
        Set(ByVal Value As String)
            _project_status = Value

        End Set
    End Property
    Public Property project_zip() As String
        Get
            Return _project_zip
        End Get
        Set(ByVal Value As String)
            _project_zip = Value

        End Set
    End Property
    Public Property project_state() As String
        Get
            Return _project_state
        End Get
        Set(ByVal Value As String)
            _project_state = Value

        End Set
    End Property
    Public Property project_country() As String
        Get
            Return _project_country
        End Get
        Set(ByVal Value As String)
            _project_country = Value

        End Set
    End Property
#End Region

    Public Function Insert_project_address() As Boolean
        Try
            ' The condition 1=2 matches no rows, so Fill only brings back the column schema.
            ' NewRow then has the right columns, and the builder has a SELECT to derive the INSERT
            ' from.
            _da_project_address = New SqlDataAdapter("SELECT * FROM project_address WHERE 1=2;", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_address = New DataSet
            _da_project_address.Fill(_ds_project_address)

            ' Once attached, the builder gives the adapter its insert, update and delete commands,
            ' which Update uses below.
            _cmdBuilder = New SqlCommandBuilder(_da_project_address)

            Dim _dr_project_address As DataRow = _ds_project_address.Tables(0).NewRow

            With _dr_project_address

                .BeginEdit()
                ' Comparing a Guid with Nothing compares it with Guid.Empty, and an Int16 with 0.
                ' An empty id or a zero ol_client_id is therefore never written and leaves the
                ' column to the database. Strings use IsNot Nothing, so an empty string is still
                ' written.
                If project_address_id <> Nothing Then .Item("project_address_id") = project_address_id
                If project_id <> Nothing Then .Item("project_id") = project_id
                If ol_client_id <> Nothing Then .Item("ol_client_id") = ol_client_id
                If project_address1 IsNot Nothing Then .Item("project_address1") = project_address1
                If project_address2 IsNot Nothing Then .Item("project_address2") = project_address2
                If project_city IsNot Nothing Then .Item("project_city") = project_city
                If project_status IsNot Nothing Then .Item("project_status") = project_status
                If project_zip IsNot Nothing Then .Item("project_zip") = project_zip
                If project_state IsNot Nothing Then .Item("project_state") = project_state
                If project_country IsNot Nothing Then .Item("project_country") = project_country
                .EndEdit()

            End With

            ' The row must be added to the table before Update. A row that is only created has no
            ' Added state, and no INSERT would be sent.
            _ds_project_address.Tables(0).Rows.Add(_dr_project_address)
            _da_project_address.Update(_ds_project_address)


            Return True
        Catch ex As Exception
            ' Any exception, such as a missing session connection or a constraint failure, becomes
            ' False with no detail kept.
            Return False
        End Try
    End Function
    Public Function Update_project_address(ByVal p_id As Guid) As Boolean
        ' Unlike Insert, this method has no Try, so connection or database errors reach the caller
        ' instead of returning False.
        _da_project_address = New SqlDataAdapter("SELECT * FROM project_address WHERE project_address_id = '" & p_id.ToString & "';", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_address = New DataSet
        _da_project_address.Fill(_ds_project_address)

        _cmdBuilder = New SqlCommandBuilder(_da_project_address)
        ' No row matches p_id, so nothing is written and the caller gets False.
        If _ds_project_address.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim _dr_project_address As DataRow = _ds_project_address.Tables(0).Rows(0)

        With _dr_project_address
            .BeginEdit()
            ' Unset properties (Guid.Empty, 0 or Nothing) keep the row's loaded values. A partial
            ' update therefore changes only the columns that were assigned.
            If project_address_id <> Nothing Then .Item("project_address_id") = project_address_id
            If project_id <> Nothing Then .Item("project_id") = project_id
            If ol_client_id <> Nothing Then .Item("ol_client_id") = ol_client_id
            If project_address1 IsNot Nothing Then .Item("project_address1") = project_address1
            If project_address2 IsNot Nothing Then .Item("project_address2") = project_address2
            If project_city IsNot Nothing Then .Item("project_city") = project_city
            If project_status IsNot Nothing Then .Item("project_status") = project_status
            If project_zip IsNot Nothing Then .Item("project_zip") = project_zip
            If project_state IsNot Nothing Then .Item("project_state") = project_state
            If project_country IsNot Nothing Then .Item("project_country") = project_country

            .EndEdit()
        End With
        ' Only rows changed by the edit above are sent. For example, if only project_city was set,
        ' the generated UPDATE still sends every column, but the others keep their loaded values.
        _da_project_address.Update(_ds_project_address)
        Return True
    End Function


    Public Function Delete_project_member(ByVal p_id As Guid) As Boolean
        Dim _strSql As String
        _strSql = "DELETE FROM project_address WHERE project_address_id = '" & p_id.ToString & "';"

        Dim _sql As New SQLNative
        ' The result is True when ExecuteSql returns any nonzero value. Zero gives False.
        Return _sql.ExecuteSql(_strSql, False) <> 0
    End Function

End Class

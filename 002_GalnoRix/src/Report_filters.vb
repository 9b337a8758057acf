' Holds one set of report filter values for a user and a report, and writes them to the
' report_filters table through ADO.NET data adapters. Callers set the properties they need, then
' call Insert_report_filters to add a new row or Update_report_filters to change a row matching a
' user and a report. Both methods copy into the row only the fields that are not Nothing, or that
' have a value in the case of the two nullable integers. Untouched properties leave the column as
' DBNull in a new row, and keep their stored value on update. Both methods take their connection
' from the session entry "cnGlobal", which must hold a SqlConnection when either is called.
Imports System.Data.SqlClient
Imports System.Web

Public Class report_filters
#Region " Property Restriction Code "

    ''' <summary>
    ''' Rebuilt by each Insert or Update call; it holds the rows the adapter fills and later pushes
    ''' back to the database.
    ''' </summary>
    Private _ds_report_filters As DataSet
    ''' <summary>
    ''' Its select query fixes the columns of the DataSet, and the commands derived from that query
    ''' perform the write.
    ''' </summary>
    Private _da_report_filters As SqlDataAdapter
    ''' <summary>
    ''' Attaching the builder to the adapter lets Update produce INSERT and UPDATE statements from
    ''' the adapter's select query, so no write SQL is spelled out in this class.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' For the Guid fields, Nothing means Guid.Empty, and Guid.Empty is treated as "not set". A
    ''' property explicitly assigned Guid.Empty is skipped exactly like one never assigned.
    ''' </summary>
    Private _report_filters_id As Guid
    Private _user_id As Guid
    Private _report_id As Guid
    ''' <summary>
    ''' For the string parameters Nothing means "do not write this column". An empty string is not
    ''' Nothing, so it is written as an empty value.
    ''' </summary>
    Private _mreports_param01 As String
    Private _mreports_param02 As String
    Private _mreports_param03 As String
    Private _mreports_param04 As String
    Private _mreports_param05 As String
    Private _mreports_param06 As String
    Private _mreports_param07 As String
    Private _mreports_param08 As String
    Private _mreports_param09 As String
    Private _mreports_param10 As String
    Private _mreports_param11 As String
    Private _mreports_param12 As String
    Private _embedded_eval As String
    ''' <summary>
    ''' Nullable so that "no value" can be told apart from 0: with no value the column is skipped,
    ''' while an assigned 0 is written.
    ''' </summary>
    Private _foundset_size As Nullable(Of Integer)
    Private _foundset_pks As String
    Private _foundset_use As Nullable(Of Integer)
    Private _report_output As String
    Private _mreports_param13 As String

    ''' <summary>
    ''' A new instance starts with every field in its "not set" state, so a following Insert or
    ''' Update writes only what the caller assigns afterwards.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' fpSetVariableToNothing
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub fpSetVariableToNothing()

        ' Nothing yields Guid.Empty for the Guid fields, null for the strings and no value for the
        ' nullable integers, which are exactly the states the Insert and Update checks skip. It
        ' runs only from the constructor, so values assigned before one Insert or Update are still
        ' in place for any later call on the same instance.
        _report_filters_id = Nothing
        _report_id = Nothing
        _user_id = Nothing
        _mreports_param01 = Nothing
        _mreports_param02 = Nothing
        _mreports_param03 = Nothing
        _mreports_param04 = Nothing
        _mreports_param05 = Nothing
        _mreports_param06 = Nothing
        _mreports_param07 = Nothing
        _mreports_param08 = Nothing
        _mreports_param09 = Nothing
        _mreports_param10 = Nothing
        _mreports_param11 = Nothing
        _mreports_param12 = Nothing
        _embedded_eval = Nothing
        _foundset_size = Nothing
        _foundset_pks = Nothing
        _foundset_use = Nothing
        _report_output = Nothing
        _mreports_param13 = Nothing

    End Sub
#End Region

#Region " Property Set Methods  "

    Public Property report_filters_id() As Guid
        Get
            Return Me._report_filters_id
        End Get
        Set(ByVal Value As Guid)
            Me._report_filters_id = Value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return Me._user_id
        End Get
        Set(ByVal Value As Guid)
            Me._user_id = Value
        End Set
    End Property

    Public Property report_id() As Guid
        Get
            Return Me._report_id
        End Get
        Set(ByVal Value As Guid)
            Me._report_id = Value
        End Set
    End Property

    Public Property mreports_param01() As String
        Get
            Return Me._mreports_param01
        End Get
        Set(ByVal Value As String)
            Me._mreports_param01 = Value
        End Set
    End Property

    Public Property mreports_param02() As String
        Get
            Return Me._mreports_param02
        End Get
        Set(ByVal Value As String)
            Me._mreports_param02 = Value
        End Set
    End Property

    Public Property mreports_param03() As String
        Get
            Return Me._mreports_param03
        End Get
        Set(ByVal Value As String)
            Me._mreports_param03 = Value
        End Set
    End Property

    Public Property mreports_param04() As String
        Get
            Return Me._mreports_param04
        End Get
        Set(ByVal Value As String)
            Me._mreports_param04 = Value
        End Set
    End Property

    Public Property mreports_param05() As String
        Get
            Return Me._mreports_param05
        End Get
        Set(ByVal Value As String)
            Me._mreports_param05 = Value
        End Set
    End Property

    Public Property mreports_param06() As String
        Get
            Return Me._mreports_param06
        End Get
        Set(ByVal Value As String)
            Me._mreports_param06 = Value
        End Set
    End Property

    Public Property mreports_param07() As String
        Get
            Return Me._mreports_param07
        End Get
        Set(ByVal Value As String)
            Me._mreports_param07 = Value
        End Set
    End Property

    Public Property mreports_param08() As String
        Get
            Return Me._mreports_param08
        End Get
        Set(ByVal Value As String)
            Me._mreports_param08 = Value
        End Set
    End Property

    Public Property mreports_param09() As String
        Get
            Return Me._mreports_param09
        End Get
        Set(ByVal Value As String)
            Me._mreports_param09 = Value
        End Set
    End Property

    Public Property mreports_param10() As String
        Get
            Return Me._mreports_param10
        End Get
        Set(ByVal Value As String)
            Me._mreports_param10 = Value
        End Set
    End Property

    Public Property mreports_param11() As String
        Get
            Return Me._mreports_param11
        End Get
        Set(ByVal Value As String)
            Me._mreports_param11 = Value
        End Set
    End Property

    Public Property mreports_param12() As String
        Get
            Return Me._mreports_param12
        End Get
        Set(ByVal Value As String)
            Me._mreports_param12 = Value
        End Set
    End Property


    Public Property embedded_eval() As String
        Get
            Return Me._embedded_eval
        End Get
        Set(ByVal Value As String)
            Me._embedded_eval = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter reads .Value, which throws InvalidOperationException while no size has been
    ''' assigned; assign before reading.
    ''' </summary>
    Public Property foundset_size() As Integer
        Get
            Return Me._foundset_size.Value
        End Get
        Set(ByVal Value As Integer)
            Me._foundset_size = Value
        End Set
    End Property

    Public Property foundset_pks() As String
        Get
            Return Me._foundset_pks
        End Get
        Set(ByVal Value As String)
            Me._foundset_pks = Value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as foundset_size: reading before any assignment throws InvalidOperationException,
    ''' because .Value is used.
    ''' </summary>
    Public Property foundset_use() As Integer
        Get
            Return Me._foundset_use.Value
        End Get
        Set(ByVal Value As Integer)
            Me._foundset_use = Value
        End Set
    End Property

    Public Property report_output() As String
        Get
            Return Me._report_output
        End Get
        Set(ByVal Value As String)
            Me._report_output = Value
        End Set
    End Property

    Public Property mreports_param13() As String
        Get
            Return Me._mreports_param13
        End Get
        Set(ByVal Value As String)
            Me._mreports_param13 = Value
        End Set
    End Property

#End Region

#Region " Public Insert Method Code "

    ''' <summary>
    ''' The select uses WHERE 1=2, which matches no row, so Fill returns only the table's column
    ''' layout. A new row built from that empty table is filled from the set fields and added, and
    ''' Update sends it as the builder's generated INSERT. Failures in Fill or Update surface as
    ''' exceptions rather than as a False result.
    ''' </summary>
    Public Function Insert_report_filters() As Boolean

        '' Define Data Adapter
        _da_report_filters = New SqlDataAdapter( _
            "SELECT * FROM report_filters WHERE 1=2;", _
            CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

        '' Define DataSet
        _ds_report_filters = New DataSet

        '' Fill DataSet
        _da_report_filters.Fill(_ds_report_filters)

        '' Define Command Builder.  Note that this automatically generates SQL to reconcile to the database.
        _cmdBuilder = New SqlCommandBuilder(_da_report_filters)

        '' Define new DataRow and fill with data.
        Dim drNewRow As DataRow = _ds_report_filters.Tables(0).NewRow

        '' Inform Row that edits are beginning.
        drNewRow.BeginEdit()

        '' Modify Passed On Parameters
        If _report_filters_id <> Nothing Then
            ' On a Guid, <> Nothing compares against Guid.Empty, so the key column is written only
            ' when the caller has assigned a non-empty id; otherwise it stays DBNull in the new
            ' row.
            drNewRow("report_filters_id") = _report_filters_id
        End If

        '' Modify Passed On Parameters
        If _report_id <> Nothing Then
            drNewRow("report_id") = _report_id
        End If

        '' Modify Passed On Parameters
        If _user_id <> Nothing Then
            drNewRow("user_id") = _user_id
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param01 Is Nothing Then
            ' Strings are tested with Is Nothing, not for emptiness. For example, mreports_param01
            ' = "" stores an empty value, while a mreports_param01 never assigned stays DBNull.
            drNewRow("mreports_param01") = _mreports_param01
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param02 Is Nothing Then
            drNewRow("mreports_param02") = _mreports_param02
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param03 Is Nothing Then
            drNewRow("mreports_param03") = _mreports_param03
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param04 Is Nothing Then
            drNewRow("mreports_param04") = _mreports_param04
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param05 Is Nothing Then
            drNewRow("mreports_param05") = _mreports_param05
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param06 Is Nothing Then
            drNewRow("mreports_param06") = _mreports_param06
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param07 Is Nothing Then
            drNewRow("mreports_param07") = _mreports_param07
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param08 Is Nothing Then
            drNewRow("mreports_param08") = _mreports_param08
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param09 Is Nothing Then
            drNewRow("mreports_param09") = _mreports_param09
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param10 Is Nothing Then
            drNewRow("mreports_param10") = _mreports_param10
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param11 Is Nothing Then
            drNewRow("mreports_param11") = _mreports_param11
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param12 Is Nothing Then
            drNewRow("mreports_param12") = _mreports_param12
        End If

        '' Modify Passed On Parameters
        If Not _embedded_eval Is Nothing Then
            drNewRow("embedded_eval") = _embedded_eval
        End If

        '' Modify Passed On Parameters
        If _foundset_size.HasValue Then
            ' HasValue separates an assigned 0 from no assignment: foundset_size = 0 writes 0,
            ' while an untouched field leaves the column DBNull.
            drNewRow("foundset_size") = _foundset_size
        End If

        '' Modify Passed On Parameters
        If Not _foundset_pks Is Nothing Then
            drNewRow("foundset_pks") = _foundset_pks
        End If

        '' Modify Passed On Parameters
        If _foundset_use.HasValue Then
            drNewRow("foundset_use") = _foundset_use
        End If

        '' Modify Passed On Parameters
        If Not _report_output Is Nothing Then
            drNewRow("report_output") = report_output
        End If

        If Not _mreports_param13 Is Nothing Then
            drNewRow("mreports_param13") = _mreports_param13
        End If
        '' Inform Row that edits have completed.
        drNewRow.EndEdit()

        '' Update Dataset with New Row
        _ds_report_filters.Tables(0).Rows.Add(drNewRow)

        '' Update The Database
        _da_report_filters.Update(_ds_report_filters)

        ' Reached only when Fill and Update both return without throwing; this method has no path
        ' that returns False.
        Return True

    End Function
#End Region

#Region " Public Update Method Code "

    ''' <summary>
    ''' Loads the rows whose user_id equals pUserID and whose report_id equals p_id, edits only the
    ''' first one returned, and writes it back; returns False when nothing matches. The lookup uses
    ''' the arguments, not the _user_id and _report_id fields, so setting those fields rewrites the
    ''' found row's user or report columns.
    ''' </summary>
    Public Function Update_report_filters(ByVal p_id As Guid, ByVal pUserID As String) As Boolean

        '' Define SQL Statement
        Dim sqlStatement As String
        ' Both lookup values are bound as parameters. A pUserID of Nothing becomes an empty
        ' string, and p_id is sent as text, leaving SQL Server to convert each value to the
        ' column's type.
        sqlStatement = "SELECT * FROM report_filters WHERE user_id = @user_id AND report_id = @report_id;"

        '' Define Select Command with Parameters
        Dim selectCommand As New SqlCommand( _
            sqlStatement, _
            CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        selectCommand.Parameters.AddWithValue("@user_id", If(pUserID, String.Empty))
        selectCommand.Parameters.AddWithValue("@report_id", p_id.ToString())

        '' Define Data Adapter
        _da_report_filters = New SqlDataAdapter(selectCommand)

        '' Define DataSet
        _ds_report_filters = New DataSet

        '' Fill DataSet
        _da_report_filters.Fill(_ds_report_filters)

        '' Define Command Builder.  Note that this automatically generates SQL to reconcile to the database.
        _cmdBuilder = New SqlCommandBuilder(_da_report_filters)

        '' Check For No Rows Returned
        If _ds_report_filters.Tables(0).Rows.Count = 0 Then
            ' No matching row means there is nothing to edit, and the database is not written in
            ' this case.
            Return False
        End If

        '' Take the existing DataRow and fill with data.
        Dim drNewRow As DataRow = _ds_report_filters.Tables(0).Rows(0)

        '' Inform Row that edits are beginning.
        drNewRow.BeginEdit()

        '' Modify Passed On Parameters
        If _report_filters_id <> Nothing Then
            ' Unlike on insert, an assigned key field here overwrites the stored key column of the
            ' loaded row; leave it at Guid.Empty to keep the value that was read.
            drNewRow("report_filters_id") = _report_filters_id
        End If

        '' Modify Passed On Parameters
        If _report_id <> Nothing Then
            drNewRow("report_id") = _report_id
        End If

        '' Modify Passed On Parameters
        If _user_id <> Nothing Then
            drNewRow("user_id") = _user_id
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param01 Is Nothing Then
            ' Only assigned strings replace the loaded values. For example, with only
            ' mreports_param01 = "A" set, the UPDATE changes that column and every other column
            ' keeps what was read.
            drNewRow("mreports_param01") = _mreports_param01
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param02 Is Nothing Then
            drNewRow("mreports_param02") = _mreports_param02
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param03 Is Nothing Then
            drNewRow("mreports_param03") = _mreports_param03
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param04 Is Nothing Then
            drNewRow("mreports_param04") = _mreports_param04
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param05 Is Nothing Then
            drNewRow("mreports_param05") = _mreports_param05
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param06 Is Nothing Then
            drNewRow("mreports_param06") = _mreports_param06
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param07 Is Nothing Then
            drNewRow("mreports_param07") = _mreports_param07
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param08 Is Nothing Then
            drNewRow("mreports_param08") = _mreports_param08
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param09 Is Nothing Then
            drNewRow("mreports_param09") = _mreports_param09
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param10 Is Nothing Then
            drNewRow("mreports_param10") = _mreports_param10
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param11 Is Nothing Then
            drNewRow("mreports_param11") = _mreports_param11
        End If

        '' Modify Passed On Parameters
        If Not _mreports_param12 Is Nothing Then
            drNewRow("mreports_param12") = _mreports_param12
        End If

        '' Modify Passed On Parameters
        If Not _embedded_eval Is Nothing Then
            drNewRow("embedded_eval") = _embedded_eval
        End If

        '' Modify Passed On Parameters
        If _foundset_size.HasValue Then
            ' With no value the stored count is kept; an assigned value, including 0, replaces it.
            drNewRow("foundset_size") = _foundset_size
        End If

        '' Modify Passed On Parameters
        If Not _foundset_pks Is Nothing Then
            drNewRow("foundset_pks") = _foundset_pks
        End If

        '' Modify Passed On Parameters
        If _foundset_use.HasValue Then
            drNewRow("foundset_use") = _foundset_use
        End If

        '' Modify Passed On Parameters
        If Not _report_output Is Nothing Then
            drNewRow("report_output") = _report_output
        End If

        If Not _mreports_param13 Is Nothing Then
            drNewRow("mreports_param13") = _mreports_param13
        End If


        '' Inform Row that edits have completed.
        drNewRow.EndEdit()

        '' Update The Database
        _da_report_filters.Update(_ds_report_filters)

        ' Returned once the adapter's Update has run. Rows after the first that also matched the
        ' select are left as they were.
        Return True

    End Function
#End Region

End Class

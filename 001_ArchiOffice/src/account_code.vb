Imports System.Web
Imports System.Math
Imports System.Data.SqlClient

Public Class account_code

    ''' <summary>
    ''' Insert and Update create these three objects again on every call. The builder stays attached
    ''' to the adapter so it can supply the INSERT or UPDATE command when the adapter's Update runs.
    ''' </summary>
    Private _ds_account_code As DataSet
    Private _da_account_code As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ' Properties
    Private _modify_date As Nullable(Of Date)
    ''' <summary>
    ''' The Nullable fields start empty, and HasValue decides whether Insert and Update write the
    ''' column, so an unset field leaves its column alone.
    ''' </summary>
    Private _default_amount As Nullable(Of Double)
    Private _cost_rate As Nullable(Of Double)
    ''' <summary>
    ''' A plain Guid has no HasValue; Insert and Update treat its default value (Nothing) as unset.
    ''' </summary>
    Private _account_code_id As Guid
    Private _ol_client_id As Nullable(Of Integer)
    Private _default_quantity As Nullable(Of Integer)
    Private _mark_up As Nullable(Of Integer)
    Private _emp_reimbursable As Nullable(Of Integer)
    Private _account_type As String
    Private _name As String
    Private _code As String
    Private _qblinkid As String

    Sub New()

        ' Every field starts unset, so a new instance writes no columns until properties are
        ' assigned.
        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' Nullable-backed getters read .Value, so reading one before it is set throws
    ''' InvalidOperationException. Once set, a value can only be cleared by creating a new instance.
    ''' </summary>
    Public Property modify_date() As Date
        Get
            Return _modify_date.Value
        End Get
        Set(ByVal Value As Date)
            _modify_date = Value
        End Set
    End Property

    Public Property default_amount() As Double
        Get
            Return _default_amount.Value
        End Get
        Set(ByVal Value As Double)
            _default_amount = Value
        End Set
    End Property

    Public Property cost_rate() As Double
        Get
            Return _cost_rate.Value
        End Get
        Set(ByVal Value As Double)
            _cost_rate = Value
        End Set
    End Property

    Public Property account_code_id() As Guid
        Get
            Return _account_code_id
        End Get
        Set(ByVal Value As Guid)
            _account_code_id = Value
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

    Public Property default_quantity() As Integer
        Get
            Return _default_quantity.Value
        End Get
        Set(ByVal Value As Integer)
            _default_quantity = Value
        End Set
    End Property

    Public Property mark_up() As Integer
        Get
            Return _mark_up.Value
        End Get
        Set(ByVal Value As Integer)
            _mark_up = Value
        End Set
    End Property

    Public Property emp_reimbursable() As Integer
        Get
            Return _emp_reimbursable.Value
        End Get
        Set(ByVal Value As Integer)
            _emp_reimbursable = Value
        End Set
    End Property

    Public Property account_type() As String
        Get
            Return _account_type
        End Get
        Set(ByVal Value As String)
            _account_type = Value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property code() As String
        Get
            Return _code
        End Get
        Set(ByVal Value As String)
            _code = Value
        End Set
    End Property

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets every field to unset; only the constructor calls it.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _modify_date = Nothing
        _default_amount = Nothing
        _cost_rate = Nothing
        _account_code_id = Nothing
        _ol_client_id = Nothing
        _default_quantity = Nothing
        _mark_up = Nothing
        _emp_reimbursable = Nothing
        _account_type = Nothing
        _name = Nothing
        _code = Nothing
        _qblinkid = Nothing
    End Sub

    ''' <summary>
    ''' Adds one account_code row built from the assigned fields and returns True after the adapter
    ''' writes it. A database error surfaces as an exception rather than as False.
    ''' </summary>
    Public Function Insert() As Boolean
        ' WHERE 1=2 returns no rows but gives Fill the table's column layout, which NewRow needs
        ' and from which the builder derives the INSERT. A SqlConnection must already be in the
        ' session under "cnGlobal".
        _da_account_code = New SqlDataAdapter("SELECT * FROM account_code WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_account_code = New DataSet()
        _da_account_code.Fill(_ds_account_code)
        _cmdBuilder = New SqlCommandBuilder(_da_account_code)

        ' Columns not assigned below stay DBNull in the new row.
        Dim drOrigNew As DataRow = _ds_account_code.Tables(0).NewRow()
        drOrigNew.BeginEdit()

        If _modify_date.HasValue Then
            drOrigNew.Item("modify_date") = _modify_date
        End If
        If _default_amount.HasValue Then
            drOrigNew.Item("default_amount") = _default_amount
        End If
        If _cost_rate.HasValue Then
            drOrigNew.Item("cost_rate") = _cost_rate
        End If
        ' Comparing with Nothing replaces the HasValue test for a Guid, so a default Guid leaves
        ' the key column unassigned.
        If _account_code_id <> Nothing Then
            drOrigNew.Item("account_code_id") = _account_code_id
        End If
        If _ol_client_id.HasValue Then
            drOrigNew.Item("ol_client_id") = _ol_client_id
        End If
        If _default_quantity.HasValue Then
            drOrigNew.Item("default_quantity") = _default_quantity
        End If
        If _mark_up.HasValue Then
            drOrigNew.Item("mark_up") = _mark_up
        End If
        If _emp_reimbursable.HasValue Then
            drOrigNew.Item("emp_reimbursable") = _emp_reimbursable
        End If
        If _account_type IsNot Nothing Then
            drOrigNew.Item("account_type") = _account_type
        End If
        If _name IsNot Nothing Then
            drOrigNew.Item("name") = _name
        End If
        If _code IsNot Nothing Then
            drOrigNew.Item("code") = _code
        End If
        If _qblinkid IsNot Nothing Then
            drOrigNew.Item("qblinkid") = _qblinkid
        End If

        drOrigNew.EndEdit()
        ' Adding the row marks it Added, which is what makes the adapter's Update send an INSERT
        ' for it.
        _ds_account_code.Tables(0).Rows.Add(drOrigNew)
        _da_account_code.Update(_ds_account_code)

        Return True
    End Function

    ''' <summary>
    ''' Loads the row whose key equals p_id, overwrites only the assigned fields and saves it.
    ''' Returns False when no row matches, True otherwise. Unset fields keep their stored values, so
    ''' changing one column needs only that property set.
    ''' </summary>
    Public Function Update(ByVal p_id As Guid) As Boolean
        ' The builder can generate the UPDATE only if the selected columns include the table's
        ' primary key or a unique column.
        _da_account_code = New SqlDataAdapter("SELECT * FROM account_code WHERE account_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_account_code = New DataSet()
        _da_account_code.Fill(_ds_account_code)
        _cmdBuilder = New SqlCommandBuilder(_da_account_code)

        If _ds_account_code.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim r As DataRow = _ds_account_code.Tables(0).Rows(0)
        r.BeginEdit()

        If _modify_date.HasValue Then
            r.Item("modify_date") = _modify_date
        End If
        If _default_amount.HasValue Then
            r.Item("default_amount") = _default_amount
        End If
        If _cost_rate.HasValue Then
            r.Item("cost_rate") = _cost_rate
        End If
        ' A set account_code_id is written into the loaded row too: p_id picks the row, and this
        ' field decides the key value stored.
        If _account_code_id <> Nothing Then
            r.Item("account_code_id") = _account_code_id
        End If
        If _ol_client_id.HasValue Then
            r.Item("ol_client_id") = _ol_client_id
        End If
        If _default_quantity.HasValue Then
            r.Item("default_quantity") = _default_quantity
        End If
        If _mark_up.HasValue Then
            r.Item("mark_up") = _mark_up
        End If
        If _emp_reimbursable.HasValue Then
            r.Item("emp_reimbursable") = _emp_reimbursable
        End If
        If _account_type IsNot Nothing Then
            r.Item("account_type") = _account_type
        End If
        If _name IsNot Nothing Then
            r.Item("name") = _name
        End If
        If _code IsNot Nothing Then
            r.Item("code") = _code
        End If
        If _qblinkid IsNot Nothing Then
            r.Item("qblinkid") = _qblinkid
        End If

        r.EndEdit()
        _da_account_code.Update(_ds_account_code)
        Return True
    End Function


    ''' <summary>
    ''' Removes the row keyed by p_id through SQLNative. A result of 0 from ExecuteSql becomes False
    ''' and any other result True.
    ''' </summary>
    Public Function Delete(ByVal p_id As Guid) As Boolean
        Dim lsSql As String
        lsSql = "DELETE FROM account_code WHERE account_code_id = '" & p_id.ToString & "';"

        Dim lNative As New SQLNative
        If 0 = lNative.ExecuteSql(lsSql, False) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Shared, so it needs no instance. It opens its own connection from SQLNative's connection
    ''' string rather than the session one. The returned table has no rows when the id matches
    ''' nothing.
    ''' </summary>
    Public Shared Function gf_GetAccountCodeBillRate(ByVal account_code_id As Guid) As DataTable
        Using sqlCon As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            ' A freshly created connection is closed, so Open runs here.
            If sqlCon.State <> ConnectionState.Open Then
                sqlCon.Open()
            End If

            Dim sqlCmd As SqlClient.SqlCommand
            sqlCmd = sqlCon.CreateCommand
            ' ISNULL turns missing amount, quantity and cost rate into 0, so a row with
            ' default_amount NULL and cost_rate 45.5 returns 0 and 45.5. mark_up and
            ' emp_reimbursable are not wrapped and can come back as DBNull.
            sqlCmd.CommandText = "SELECT isnull(default_amount,0) as default_amount, isnull(default_quantity,0) as default_quantity, " & _
                                 "mark_up, emp_reimbursable, isnull(cost_rate,0) as cost_rate " & _
                                 "FROM account_code " & _
                                 "WHERE account_code_id = @account_code_id"
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.Transaction = Nothing
            With sqlCmd
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@account_code_id", SqlDbType.UniqueIdentifier)).Value = account_code_id
            End With

            'set the return datatable
            Dim dtOptions As DataTable = New DataTable("account_code")

            'fill the options datatable
            Dim daOptions As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(sqlCmd)
            ' Fill creates the columns and rows, and the Using block closes the connection after
            ' the table is returned.
            daOptions.Fill(dtOptions)

            'return the datatable
            Return dtOptions
        End Using
    End Function
End Class

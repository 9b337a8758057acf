' Maps one row of the chart_categories table to an object and saves it. Callers set the properties
' to store, then call Insert_chart_categories for a new row or Update_chart_categories with a key
' for an existing row. Both load the table through a SqlDataAdapter on the SqlConnection held in
' session under cnGlobal, copy only the fields that were set into a DataRow, and let a
' SqlCommandBuilder generate the SQL. Delete_chart_categories sends a DELETE through SQLNative
' instead.
Imports System.Data.SqlClient
Imports System.Web


Public Class chart_categories

    ''' <summary>
    ''' Insert and Update rebuild these on each call. The builder is attached to the adapter before
    ''' Update so the adapter has an INSERT or UPDATE to run.
    ''' </summary>
    Private _ds_chart_categories As DataSet
    Private _da_chart_categories As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

        Private _chart_category_id As Guid
        Public Property chart_category_id() As Guid
            Set(value As Guid)
                _chart_category_id = value
            End Set
            Get
                Return _chart_category_id
            End Get
        End Property

        Private _name As String
        Public Property name() As String
            Set(value As String)
                _name = value
            End Set
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' The nullable backing field means "no value" is not set, and Insert and Update then leave
        ''' the column alone. The getter reads .Value, so it throws InvalidOperationException until
        ''' a value is assigned.
        ''' </summary>
        Private _sort_order As Integer?
        Public Property sort_order() As Integer
            Set(value As Integer)
                _sort_order = value
            End Set
            Get
                Return _sort_order.Value
            End Get
        End Property

        Private _shuffle As Integer?
        Public Property shuffle() As Integer
            Set(value As Integer)
                _shuffle = value
            End Set
            Get
                Return _shuffle.Value
            End Get
        End Property

        Private _ol_client_id As Integer?
        Public Property ol_client_id() As Integer
            Set(value As Integer)
                _ol_client_id = value
            End Set
            Get
                Return _ol_client_id.Value
            End Get
        End Property

        Private _flag_system As Integer?
        Public Property flag_system() As Integer
            Set(value As Integer)
                _flag_system = value
            End Set
            Get
                Return _flag_system.Value
            End Get
        End Property


    ''' <summary>
    ''' Puts every field into the not-set state that the save methods test for: Guid.Empty for the
    ''' id, Nothing for the string, and no value for each nullable. Only the constructor calls this,
    ''' so values stay on an instance across later Insert or Update calls.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _chart_category_id = Nothing
        _name = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _ol_client_id = Nothing
        _flag_system = Nothing
    End Sub

    Public Function Insert_chart_categories() As Boolean
        ' WHERE 1=2 returns no rows but still gives the DataTable the table's columns, which
        ' NewRow and the generated INSERT depend on.
        _da_chart_categories = New SqlDataAdapter("SELECT * FROM chart_categories WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_chart_categories = New DataSet()
        _da_chart_categories.Fill(_ds_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_chart_categories)
        Dim objRow As DataRow
        objRow = _ds_chart_categories.Tables(0).NewRow
        objRow.BeginEdit()
        ' In VB, a Guid compared with Nothing is compared with Guid.Empty. An empty id is
        ' therefore not written, and the column stays DBNull in the new row.
        If _chart_category_id <> Nothing Then
            objRow("chart_category_id") = _chart_category_id
        End If
        If _name IsNot Nothing Then
            objRow("name") = _name
        End If
        If _sort_order.HasValue Then
            objRow("sort_order") = _sort_order
        End If
        If _shuffle.HasValue Then
            objRow("shuffle") = _shuffle
        End If
        If _ol_client_id.HasValue Then
            objRow("ol_client_id") = _ol_client_id
        End If
        If _flag_system.HasValue Then
            objRow("flag_system") = _flag_system
        End If
        objRow.EndEdit()
        _ds_chart_categories.Tables(0).Rows.Add(objRow)
        _da_chart_categories.Update(_ds_chart_categories)
        Return True
    End Function

    Public Function Update_chart_categories(ByVal p_id As System.Guid) As Boolean
        ' Loads the row to change by its key. Generating the UPDATE needs the SELECT to return the
        ' table's key column information.
        _da_chart_categories = New SqlDataAdapter("SELECT * FROM chart_categories WHERE chart_category_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_chart_categories = New DataSet()
        _da_chart_categories.Fill(_ds_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_chart_categories)
        If _ds_chart_categories.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim objRow As DataRow
        objRow = _ds_chart_categories.Tables(0).Rows(0)
        objRow.BeginEdit()
        ' Only fields set on this instance overwrite the loaded values. For example, setting just
        ' name = "Sales" changes that column and keeps sort_order, shuffle and the rest. A set
        ' chart_category_id that differs from p_id replaces the row's key.
        If _chart_category_id <> Nothing Then
            objRow("chart_category_id") = _chart_category_id
        End If
        If _name IsNot Nothing Then
            objRow("name") = _name
        End If
        If _sort_order.HasValue Then
            objRow("sort_order") = _sort_order
        End If
        If _shuffle.HasValue Then
            objRow("shuffle") = _shuffle
        End If
        If _ol_client_id.HasValue Then
            objRow("ol_client_id") = _ol_client_id
        End If
        If _flag_system.HasValue Then
            objRow("flag_system") = _flag_system
        End If
        objRow.EndEdit()
        _da_chart_categories.Update(_ds_chart_categories)
        Return True
    End Function

    Public Function Delete_chart_categories(ByVal p_id As System.Guid) As Boolean
        Dim strSql As String
        Dim iNumRows As Integer
        strSql = "DELETE FROM chart_categories WHERE chart_category_id = '" & p_id.ToString & "';"
        Dim objSql As New SQLNative()
        iNumRows = objSql.ExecuteSql(strSql, False)
        objSql = Nothing
        ' Returns False exactly when ExecuteSql returns 0; any other value gives True.
        If (iNumRows = 0) Then
            Return False
        End If
        Return True
    End Function

End Class

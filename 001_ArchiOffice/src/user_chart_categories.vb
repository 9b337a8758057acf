' Saves rows of user_chart_categories, each holding a user_id and a chart_category_id. Callers set
' properties, then call Insert_user_chart_categories to add a row or Update_user_chart_categories
' to rewrite the row whose user_chart_categorie_id matches. Both work through a SqlDataAdapter on
' the SqlConnection kept in session under cnGlobal, plus a SqlCommandBuilder. The two delete
' methods send DELETE statements through SQLNative, one by row key and one by category and user
' together.
Imports System.Data.SqlClient
Imports System.Web


Public Class user_chart_categories

    Private _ds_user_chart_categories As DataSet
    Private _da_user_chart_categories As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

        Private _user_chart_categorie_id As Guid
        Public Property user_chart_categorie_id() As Guid
            Set(value As Guid)
                _user_chart_categorie_id = value
            End Set
            Get
                Return _user_chart_categorie_id
            End Get
        End Property

        Private _user_id As Guid
        Public Property user_id() As Guid
            Set(value As Guid)
                _user_id = value
            End Set
            Get
                Return _user_id
            End Get
        End Property

        ''' <summary>
        ''' Stored as Integer? so that "not set" can be told apart from 0. The getter throws
        ''' InvalidOperationException while the field is unset.
        ''' </summary>
        Private _ol_client_id As Integer?
        Public Property ol_client_id() As Integer
            Set(value As Integer)
                _ol_client_id = value
            End Set
            Get
                Return _ol_client_id.Value
            End Get
        End Property

        Private _chart_category_id As Guid
        Public Property chart_category_id() As Guid
            Set(value As Guid)
                _chart_category_id = value
            End Set
            Get
                Return _chart_category_id
            End Get
        End Property


    ''' <summary>
    ''' The Guids become Guid.Empty and ol_client_id loses its value. The save methods skip exactly
    ''' these values, so a fresh instance writes only what is assigned afterwards.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _user_chart_categorie_id = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
        _chart_category_id = Nothing
    End Sub

    Public Function Insert_user_chart_categories() As Boolean
        ' The filter matches no rows, but Fill still loads the column layout that NewRow and the
        ' generated INSERT need.
        _da_user_chart_categories = New SqlDataAdapter("SELECT * FROM user_chart_categories WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_chart_categories = New DataSet()
        _da_user_chart_categories.Fill(_ds_user_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_user_chart_categories)
        Dim objRow As DataRow
        objRow = _ds_user_chart_categories.Tables(0).NewRow
        objRow.BeginEdit()
        ' Guid fields equal to Guid.Empty are skipped. A link row saved without user_id or
        ' chart_category_id set therefore holds DBNull in that column.
        If _user_chart_categorie_id <> Nothing Then
            objRow("user_chart_categorie_id") = _user_chart_categorie_id
        End If
        If _user_id <> Nothing Then
            objRow("user_id") = _user_id
        End If
        If _ol_client_id.HasValue Then
            objRow("ol_client_id") = _ol_client_id
        End If
        If _chart_category_id <> Nothing Then
            objRow("chart_category_id") = _chart_category_id
        End If
        objRow.EndEdit()
        ' The row must be in the table before Update, because the adapter only sends rows that the
        ' table holds in a changed state such as Added.
        _ds_user_chart_categories.Tables(0).Rows.Add(objRow)
        _da_user_chart_categories.Update(_ds_user_chart_categories)
        Return True
    End Function

    Public Function Update_user_chart_categories(ByVal p_id As System.Guid) As Boolean
        ' Returns False when no row has this key. Otherwise, fields that were set overwrite the
        ' loaded values and the rest are kept.
        _da_user_chart_categories = New SqlDataAdapter("SELECT * FROM user_chart_categories WHERE user_chart_categorie_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_chart_categories = New DataSet()
        _da_user_chart_categories.Fill(_ds_user_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_user_chart_categories)
        If _ds_user_chart_categories.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim objRow As DataRow
        objRow = _ds_user_chart_categories.Tables(0).Rows(0)
        objRow.BeginEdit()
        If _user_chart_categorie_id <> Nothing Then
            objRow("user_chart_categorie_id") = _user_chart_categorie_id
        End If
        If _user_id <> Nothing Then
            objRow("user_id") = _user_id
        End If
        If _ol_client_id.HasValue Then
            objRow("ol_client_id") = _ol_client_id
        End If
        If _chart_category_id <> Nothing Then
            objRow("chart_category_id") = _chart_category_id
        End If
        objRow.EndEdit()
        ' Sends the modified row using the builder's UPDATE, which needs the table's key column in
        ' the result of SELECT *.
        _da_user_chart_categories.Update(_ds_user_chart_categories)
        Return True
    End Function

    Public Function Delete_user_chart_categories(ByVal p_id As System.Guid) As Boolean
        Dim strSql As String
        Dim iNumRows As Integer
        strSql = "DELETE FROM user_chart_categories WHERE user_chart_categorie_id = '" & p_id.ToString & "';"
        Dim objSql As New SQLNative()
        iNumRows = objSql.ExecuteSql(strSql, False)
        objSql = Nothing
        ' Returns False only when ExecuteSql returns 0.
        If (iNumRows = 0) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes one user's link to one chart category. A result of False only means that user had not
    ''' chosen that category.
    ''' </summary>
    Public Function Delete_user_chart_categories_by_chart_category_id(ByVal p_id As System.Guid, ByVal p_user_id As System.Guid) As Boolean
        Dim strSql As String
        Dim iNumRows As Integer
        ' The category id goes into the text as its Guid string, and the user id is registered
        ' with AddParameter as @user_id before ExecuteSql runs the statement. Both must match, so
        ' removing category A for user U leaves U's other categories and other users' links to A
        ' untouched.
        strSql = "DELETE FROM user_chart_categories WHERE chart_category_id = '" & p_id.ToString & "' AND user_id = @user_id;"
        Dim objSql As New SQLNative()
        objSql.AddParameter("@user_id", SqlDbType.UniqueIdentifier, p_user_id)
        iNumRows = objSql.ExecuteSql(strSql, False)
        objSql = Nothing
        If (iNumRows = 0) Then
            Return False
        End If
        Return True
    End Function

End Class

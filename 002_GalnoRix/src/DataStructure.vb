''' <summary>
''' Wraps the untyped DataRowComparer.Default as a typed equality comparer, so rows of a DataRow
''' subtype compare by their column values. SearchedResultSet keeps a searched DataTable and its
''' name in the ASP.NET session. FillSearchedResultSet stores them under a key equal to the
''' session's own ID and also under a fixed key as an ArrayList. GetSearchedResultSet reads the ID
''' key, first storing an empty entry if nothing is there.
''' </summary>
Public NotInheritable Class DataRowComparer(Of TDataRow As DataRow)
    Implements IEqualityComparer(Of TDataRow)

    Public Function Equals(ByVal leftRow As TDataRow, ByVal rightRow As TDataRow) As _
        Boolean Implements IEqualityComparer(Of TDataRow).Equals

        ' Both methods delegate to the same comparer, so rows that are equal also hash alike, as
        ' hashing collections need.
        Return DataRowComparer.Default.Equals(leftRow, rightRow)
    End Function

    Public Function GetHashCode(ByVal obj As TDataRow) As Integer _
        Implements IEqualityComparer(Of TDataRow).GetHashCode

        Return DataRowComparer.Default.GetHashCode(obj)
    End Function
End Class


Public Class SearchedResultSet
    Inherits Object

    Public Shared Sub FillSearchedResultSet(ByRef _page As Web.UI.Page, ByVal _tableName As String, _
                                            ByVal _dataTable As DataTable)
        Dim _sResultSet As New SearchedResultSet
        _sResultSet.DataTable = _dataTable
        _sResultSet.TableName = _tableName
        ' The key is the session's own ID, so each session holds one result set and a later call
        ' replaces it.
        _page.Session(_page.Session.SessionID) = _sResultSet
        Dim _arr As New ArrayList
        _arr.Add(System.Web.HttpContext.Current.Session.SessionID)
        _arr.Add(_dataTable)
        _arr.Add(_tableName)
        ' Readers of this fixed key must index the list in this order: session ID, table, name.
        System.Web.HttpContext.Current.Session("CurrentReportCenterSession") = _arr

    End Sub

    Public Shared Function GetSearchedResultSet(ByRef _page As Web.UI.Page) As SearchedResultSet
        ' When nothing is stored, an empty table with an empty name is saved first, so a fresh
        ' session gets a usable object.
        If _page.Session(_page.Session.SessionID) Is Nothing Then
            Dim _sResultSet As New SearchedResultSet
            _sResultSet.DataTable = New DataTable
            _sResultSet.TableName = String.Empty
            _page.Session(_page.Session.SessionID) = _sResultSet
        End If
        Return CType(_page.Session(_page.Session.SessionID), SearchedResultSet)
    End Function

    Private _DataTable As DataTable
    Public Overloads Property DataTable() As DataTable
        Get
            Return Me._DataTable
        End Get
        Set(ByVal value As DataTable)
            Me._DataTable = value
        End Set
    End Property

    Private _TableName As String
    Public Overloads Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            _TableName = value
        End Set
    End Property
End Class

' Holds two DataTable fields, created empty for each page instance.
Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    Private dtBasic As New DataTable
    Private dtAddl As New DataTable

    Public Sub New()
    End Sub
End Class

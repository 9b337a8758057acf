Imports System.Web.UI

''' <summary>
''' The project list page (Project/ProjectList.aspx). Billing_Projects reads the listed projects
''' with sSQLALL &amp; " Project " and a where clause on project_id.
''' </summary>
Public Class ProjectList
    Inherits System.Web.UI.Page
    Public Shared sSQLALL As String = "select * from "
End Class

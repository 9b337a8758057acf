''' <summary>
''' The project list page (Project/ProjectList.aspx). Billing_Projects reads the listed projects
''' with sSQLALL &amp; " Project " and a where clause on project_id, leaves them in
''' Search.SearchedDataTable (currentTable "Project") and opens this page with requestFromSearch.
''' </summary>
Public Class ProjectList
    Inherits System.Web.UI.Page
    Public Shared sSQLALL As String = "select * from "

    Protected WithEvents grdProjects As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Lists the projects Billing_Projects left (requestFromSearch), else all projects, and leaves
    ''' their ids, in list order, for the project record's previous/next (Session("ProjectListIDs")).
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Request.QueryString("requestFromSearch") IsNot Nothing AndAlso Search.currentTable = "Project" Then
            grdProjects.DataSource = Search.SearchedDataTable
        Else
            grdProjects.DataSource = TypeHelper.gf_GetDataTable(sSQLALL & " Project ORDER BY project_number")
        End If
        grdProjects.DataBind()
        Session("ProjectListIDs") = String.Join("|.", CType(grdProjects.DataSource, DataTable).AsEnumerable().Select(Function(r) r("project_id").ToString()))
    End Sub

    Private Sub grdProjects_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdProjects.PageIndexChanging
        grdProjects.PageIndex = e.NewPageIndex
        grdProjects.DataBind()
    End Sub
End Class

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
    ''' Lists the projects a search left (requestFromSearch), the user's own (ListType MyList: those
    ''' the user made), else all projects, and leaves their ids, in list order, for the project
    ''' record's previous/next (Session("ProjectListIDs")).
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Request.QueryString("requestFromSearch") IsNot Nothing AndAlso Search.currentTable = "Project" Then
            grdProjects.DataSource = Search.SearchedDataTable
        ElseIf Request.QueryString("ListType") = "MyList" Then
            Dim cmd As New SqlClient.SqlCommand(sSQLALL & " Project WHERE created_by_id = @user ORDER BY project_number")
            cmd.Parameters.AddWithValue("@user", Guid.Parse(Session("gs_user_id").ToString()))
            grdProjects.DataSource = TypeHelper.gf_GetDataTable(cmd)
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

''' <summary>
''' The project search (Search/ProjectSearch.aspx): Find and Refind of the project record and the
''' report centre's Search for a project report. The projects found go to the project list
''' (Project/ProjectList.aspx with requestFromSearch), or their count to the report centre.
''' </summary>
Public Class ProjectSearch
    Inherits System.Web.UI.Page

    Protected WithEvents pnlmain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents panelProjectSearch As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtproject_number As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtproject_name As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtstatus As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnsearch As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Search.gp_OpenSearchPage(Me, "Project")
    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click
        Search.gp_SearchToList(Me, "Project", ProjectList.sSQLALL, "Project", "", "", New String() {}, "../Project/ProjectList.aspx?requestFromSearch=true&Page=Project")
    End Sub
End Class

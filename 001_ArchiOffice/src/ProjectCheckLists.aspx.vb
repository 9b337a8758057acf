''' <summary>
''' The project's Checklists tab (Project/ProjectCheckLists.aspx), which the first commit lacks: the
''' phases of Session("pid"), each opening ProjectCheckListsFilters.aspx with the pid (phase id) and
''' phase_name it reads; the PhaseId that the checklist pages hand back opens that phase at once.
''' </summary>
Partial Public Class ProjectCheckLists
    Inherits System.Web.UI.Page

    Protected WithEvents rptPhases As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents frmChecklist As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Dim cmd As New SqlClient.SqlCommand("SELECT project_phase_id, phase_name FROM project_phase WHERE project_id = @project_id ORDER BY sort_order", CType(Session("cnGlobal"), SqlClient.SqlConnection))
        cmd.Parameters.AddWithValue("@project_id", Guid.Parse(Session("pid").ToString))
        Dim dt As New DataTable
        Dim da As New SqlClient.SqlDataAdapter(cmd)
        da.Fill(dt)
        rptPhases.DataSource = dt
        rptPhases.DataBind()
        For Each dr As DataRow In dt.Rows
            If dr("project_phase_id").ToString = Request.QueryString("PhaseId") Then
                frmChecklist.Attributes("src") = "ProjectCheckListsFilters.aspx?pid=" & dr("project_phase_id").ToString & "&phase_name=" & HttpUtility.UrlEncode(dr("phase_name").ToString)
            End If
        Next
    End Sub
End Class

''' <summary>
''' The event list page (Cal/EventList.aspx). CalendarEventSearch wraps gs_SQL as a subquery
''' aliased E and joins event on E.event_id, so gs_SQL is a whole statement.
''' </summary>
Public Class EventList
    Inherits System.Web.UI.Page
    Public Shared gs_SQL As String = "select event.event_id, event.name, event.start_datetime, event.end_datetime, event.event_type, event.project_id, project.project_number, project.project_name from event left outer join project on project.project_id = event.project_id"

    Protected WithEvents grdEvents As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Lists the rows a search left (requestFromSearch), else all rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Search.gf_BindGrid(Me, grdEvents, "Event", Request.QueryString("requestFromSearch") Is Nothing, gs_SQL)
    End Sub

    Private Sub grdEvents_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdEvents.PageIndexChanging
        grdEvents.PageIndex = e.NewPageIndex
        grdEvents.DataBind()
    End Sub
End Class

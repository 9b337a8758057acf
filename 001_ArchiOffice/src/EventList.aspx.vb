Imports System.Web.UI

''' <summary>
''' The event list page (Cal/EventList.aspx). CalendarEventSearch wraps gs_SQL as a subquery
''' aliased E and joins event on E.event_id, so gs_SQL is a whole statement.
''' </summary>
Public Class EventList
    Inherits System.Web.UI.Page
    Public Shared gs_SQL As String = "select event.event_id, event.name, event.start_datetime, event.end_datetime, event.event_type, event.project_id, project.project_number, project.project_name from event left outer join project on project.project_id = event.project_id"
End Class

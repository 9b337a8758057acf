''' <summary>
''' Main/ReportCenter.aspx: the join to the report centre. The pages open it with LoadApp (and the
''' report's SessionName, InvoiceNo, ...); it sends the browser on to the report centre's landing
''' URL that gp_LaunchReportCenterApplication builds from them.
''' </summary>
Public Class ReportCenter
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Redirect(gp_LaunchReportCenterApplication())
    End Sub
End Class

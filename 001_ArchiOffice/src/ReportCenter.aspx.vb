''' <summary>
''' Main/ReportCenter.aspx: the join to the report centre. The pages open it with LoadApp (and the
''' report's SessionName, InvoiceNo, ...); it sends the browser on to the report centre's landing
''' URL that gp_LaunchReportCenterApplication builds from them; the report named by SessionName is
''' handed over as a file (the two applications keep separate sessions).
''' </summary>
Public Class ReportCenter
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' the report a page made goes along with its rows: saved in the user's folder of the export
        ' folder both parts reach, where the report centre's landing loads it
        Dim lcReport = TryCast(Session(Request.QueryString("SessionName") & ""), CrystalDecisions.CrystalReports.Engine.ReportDocument)
        If lcReport IsNot Nothing Then lcReport.SaveAs(IO.Directory.CreateDirectory(Server.MapPath("~/ReportCenter/ReportExport/" & Session("gs_user_id"))).FullName & "/" & Replace(Request.QueryString("SessionName"), "ReportDocument_", "", 1, 1) & ".rpt", True)
        Response.Redirect(gp_LaunchReportCenterApplication())
    End Sub
End Class

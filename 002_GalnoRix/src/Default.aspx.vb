''' <summary>
''' Default.aspx: the report centre's landing page. 001 opens it with the encrypted
''' ReportCenterConfigInfo (and LoadApp); gp_ConnectToReportCenter fills the session from it and
''' sends the browser on to the page that LoadApp names.
''' </summary>
Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_ConnectToReportCenter()
    End Sub
End Class

''' <summary>
''' ContextReportLanding.aspx: where the landing page sends a report that a page of 001 asked for.
''' ReportCenterReportInfo (encrypted by 001's gf_BuildReportCenterLandingPageURL) names it:
''' CONTEXTREPORT gives the report's SessionName ("ReportDocument_" and the report name), sort and
''' SelectionFormula; INVOICE gives InvoiceNo, IsEmail and EmailString. The report is made here and
''' shown in ReportView.
''' </summary>
Public Class ContextReportLanding
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lcInfo As Specialized.NameValueCollection = HttpUtility.ParseQueryString(DoDecryptSafeMode(Request.QueryString("ReportCenterReportInfo") & ""))
        Select Case UCase(Request.QueryString("LoadApp"))
            Case "CONTEXTREPORT"
                Dim lsSessionName As String = lcInfo("SessionName") & ""
                Dim lsError As String = report.PrintReport(Replace(lsSessionName, "ReportDocument_", "", 1, 1), 0, lcInfo("SelectionFormula") & "", Nothing, Nothing, Nothing, False, "", lcInfo("sort") & "")
                If lsError = String.Empty AndAlso Session(lsSessionName) IsNot Nothing Then
                    Response.Redirect("ReportCenter/ReportView.aspx?SessionName=" & Server.UrlEncode(lsSessionName))
                End If
                Response.Write(HttpUtility.HtmlEncode(If(lsError = String.Empty, "The report " & lsSessionName & " could not be made.", lsError)))
            Case "INVOICE"
                If Invoice.gf_PreviewInvoice(lcInfo("InvoiceNo") & "", lcInfo("IsEmail") = "True", lcInfo("EmailString") & "") Then
                    Response.Redirect("ReportCenter/ReportView.aspx")
                End If
                Response.Write(HttpUtility.HtmlEncode("The invoice " & lcInfo("InvoiceNo") & " could not be made."))
        End Select
    End Sub
End Class

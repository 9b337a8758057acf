''' <summary>
''' ContextReportLanding.aspx: where the landing page sends a report that a page of 001 asked for.
''' ReportCenterReportInfo (encrypted by 001's gf_BuildReportCenterLandingPageURL) names it.
''' CONTEXTREPORT gives the report's SessionName ("ReportDocument_" and the report name): the page
''' of 001 has made that report with its own filter (report.PrintReport exports it to the report
''' centre's ReportExport folder, which 001 reaches as ReportCenter\ReportExport); ReportView opens
''' that document by the report's template, and mail exports the report that 001's Main/ReportCenter
''' saved with its rows in the user's folder there. INVOICE gives InvoiceNo, IsEmail and EmailString: the
''' invoice is made here and ReportView opens it. BULKINVOICE gives InvoiceNos: the invoices are made
''' here, one report a template, and this page opens ReportView for each.
''' </summary>
Public Class ContextReportLanding
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lcInfo As Specialized.NameValueCollection = HttpUtility.ParseQueryString(DoDecryptSafeMode(Request.QueryString("ReportCenterReportInfo") & ""))
        Select Case UCase(Request.QueryString("LoadApp"))
            Case "CONTEXTREPORT"
                Dim lsSessionName As String = lcInfo("SessionName") & ""
                Dim lsTemplate As String = Server.MapPath("Reports/" & Replace(lsSessionName, "ReportDocument_", "", 1, 1) & ".rpt")
                If lsSessionName.StartsWith("ReportDocument_") AndAlso IO.File.Exists(lsTemplate) Then
                    Dim lcReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    ' the report the caller saved with its rows (001's Main/ReportCenter) in the user's folder
                    Dim lsSaved As String = Server.MapPath("ReportExport/" & Session("gs_User_ID") & "/" & IO.Path.GetFileName(lsTemplate))
                    lcReport.Load(If(IO.File.Exists(lsSaved), lsSaved, lsTemplate))
                    Session(lsSessionName) = lcReport
                    Session("currentReport") = lcReport
                    Session("CalledFrom") = "Reports"
                    Session("ViewOption") = "PDF"
                    Response.Redirect("ReportCenter/ReportView.aspx?SessionName=" & Server.UrlEncode(lsSessionName))
                End If
                Response.Write(HttpUtility.HtmlEncode("The report " & lsSessionName & " could not be found."))
            Case "INVOICE"
                ' an invoice e-mailed from a list comes as "number," with "address|. subject.|": the invoice and its address
                If Invoice.gf_PreviewInvoice(Split(lcInfo("InvoiceNo") & "", ",")(0), lcInfo("IsEmail") = "True", Split(lcInfo("EmailString") & "", "|.")(0)) Then
                    Response.Redirect("ReportCenter/ReportView.aspx")
                End If
                Response.Write(HttpUtility.HtmlEncode("The invoice " & lcInfo("InvoiceNo") & " could not be made."))
            Case "BULKINVOICE"
                ' InvoiceNos names the setting where the caller wrote the invoice numbers; the page
                ' then opens a viewer window for each template's invoices. Their exports are named by
                ' template and calling page, as the viewer reads them, not by a single invoice an
                ' earlier preview left.
                Session("PAGECALLEDFROM") = Request.QueryString("PAGECALLEDFROM")
                Session("IR_InvNum") = Nothing
                If Not Invoice.gf_BulkPreviewInvoice(Split(gf_GetSettings("", lcInfo("InvoiceNos") & ""), ",")) Then
                    Response.Write(HttpUtility.HtmlEncode("The invoices could not be made."))
                End If
        End Select
    End Sub
End Class

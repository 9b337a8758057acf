Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web.UI

Public Module mdlReports
    Public g_ReportObject As New ArrayList

    ' Open Report 
    Public Sub gp_OpenReport(ByVal ReportName As String, _
                        ByVal Session As System.Web.SessionState.HttpSessionState, _
                        ByVal Page1 As System.Web.UI.Page, _
                        Optional ByVal ChangePath As Boolean = False, _
                        Optional ByVal FiltersEnabled As Boolean = False)

        ' Names IR and BR (compared case-insensitively) keep the CalledFrom and TempCalledFrom
        ' session values, so a report opened from those screens can still tell where it was
        ' launched from; every other report clears both.
        If ReportName.ToUpper <> "IR" AndAlso ReportName.ToUpper <> "BR" Then
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing
        End If

        Dim currentReportName As String
        Dim g As Guid
        Dim scriptString(), strOpenWindowScript() As String

        ' Clears any report kept from an earlier request so the viewer page does not show it
        ' again; Report_Name below keeps the caller's name before the GUID is appended.
        System.Web.HttpContext.Current.Session("currentReport") = Nothing
        Session("Report_Name") = ReportName
        g = Guid.NewGuid
        ReportName = ReportName & g.ToString
        ' ReportFromNavigator is always the inverse of FiltersEnabled: True when filters are off,
        ' False when they are on.
        If FiltersEnabled = True Then
            Session("ReportFromNavigator") = False
        Else
            Session("ReportFromNavigator") = True
        End If

        ' Strips spaces, brackets, hyphens and commas (and in the same pass & and +) from the name
        ' plus GUID. For example, "Project List (A)" with a GUID "1a2b-3c" becomes
        ' "ProjectListA1a2b3c". Replace removes every occurrence, so the loop ends after one pass.
        While InStr(ReportName, " ", CompareMethod.Binary) <> 0 Or InStr(ReportName, "(", CompareMethod.Binary) <> 0 Or InStr(ReportName, ")", CompareMethod.Binary) <> 0 Or InStr(ReportName, "-", CompareMethod.Binary) <> 0 Or InStr(ReportName, ",", CompareMethod.Binary) <> 0
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")
        End While

        ReDim scriptString(0)
        ReDim strOpenWindowScript(0)

        Dim strpath As String
        ' ChangePath gives a path one folder up, for pages that live in a subfolder rather than at
        ' the application root.
        If ChangePath = True Then
            strpath = "../ReportCenter/ReportView.aspx"
        Else
            strpath = "ReportCenter/ReportView.aspx"
        End If
        Dim NewReportName As String

        NewReportName = "Reports"

        ' The window name is always "Reports", so the browser reuses an already open report
        ' window. The block is registered under the key "MyWin", so only the first registration
        ' within one page request takes effect.
        Page1.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & strpath & "','" & NewReportName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

    End Sub

    ''*****************************************************************************************
    'gp_LaunchReportCenterApplication 
    'This function is for liking the report via pagedhistory to ReportCenter pages
    'and Dash Board
    ''*****************************************************************************************
    '   This function is used to redirect currently selected report from reports navigator to ReportCenter application
    Public Function gp_LaunchReportCenterApplication(Optional ByVal isContextReport As Boolean = False) As String
        Dim ReportContent As String = ""
        ' LoadApp is compared in upper case, so "reportcenter" and "ReportCenter" pick the same
        ' module. An unknown value leaves the result as an empty string, and isContextReport is
        ' only consulted when LoadApp is missing or blank.
        If (Not String.IsNullOrWhiteSpace(System.Web.HttpContext.Current.Request.QueryString("LoadApp"))) Then
            If (System.Web.HttpContext.Current.Request.QueryString("LoadApp").ToUpper() = "REPORTCENTER") Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.ReportCenter)
            ElseIf (System.Web.HttpContext.Current.Request.QueryString("LoadApp").ToUpper() = "CONTEXTREPORT") Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
            ElseIf (System.Web.HttpContext.Current.Request.QueryString("LoadApp").ToUpper() = "INVOICE") Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.Invoice)
            ElseIf (System.Web.HttpContext.Current.Request.QueryString("LoadApp").ToUpper() = "BULKINVOICE") Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.BulkInvoice)
            ElseIf (System.Web.HttpContext.Current.Request.QueryString("LoadApp").ToUpper() = "CUSTOMINVOICE") Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.CustomInvoice)
            ElseIf (System.Web.HttpContext.Current.Request.QueryString("LoadApp").ToUpper() = "CUSTOMREPORT") Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.CustomReport)
            End If
        Else
            If (isContextReport) Then
                ReportContent = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
            End If
        End If
        Return ReportContent
    End Function

    'This function is used to build the report landingpage URL to ReportCenter
    Public Function gf_BuildReportCenterLandingPageURL(pLandingModule As LandingModule) As String
        Dim ReportCenterURL As String = ""
        ReportCenterURL = gf_GetReportCenterAppURL()
        Dim ReportContent As String
        Dim db As String = ""
        ' The connection string is passed through DoEncryptSafeMode and URL-encoded, then embedded
        ' in ReportContent. That block is passed through DoEncryptSafeMode and encoded again, so
        ' this value is URL-encoded twice in the final URL.
        db = System.Web.HttpUtility.UrlEncode(DoEncryptSafeMode(System.Web.HttpContext.Current.Session("gs_ConnectString")))
        ReportContent = "&DBConString=" & db & "&UserID=" & System.Web.HttpContext.Current.Session("gs_user_id") & "&PFFullName=" & System.Web.HttpContext.Current.Session("ProdFlavorFullName") & "&DBEMsg=" & System.Web.HttpContext.Current.Session("DashBoardEvalMessage") & "&PMode=" & System.Web.HttpContext.Current.Session("ProductMode")
        ReportContent = DoEncryptSafeMode(ReportContent)
        ReportContent = System.Web.HttpUtility.UrlEncode(ReportContent)
        Dim ReportURL As String = String.Empty
        ' Each module sets its own LoadApp value. In HOST mode the session's HostQueryString is
        ' appended after an "&". ContextReport, Invoice and BulkInvoice also forward values from
        ' the current query string inside ReportCenterReportInfo.
        If pLandingModule = LandingModule.ReportCenter Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ReportURL = ReportCenterURL & "?LoadApp=ReportCenter&" & System.Web.HttpContext.Current.Session("HostQueryString")
            Else
                ReportURL = ReportCenterURL & "?LoadApp=ReportCenter"
            End If
        ElseIf pLandingModule = LandingModule.ContextReport Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ReportURL = ReportCenterURL & "?LoadApp=ContextReport&" & System.Web.HttpContext.Current.Session("HostQueryString")
            Else
                ReportURL = ReportCenterURL & "?LoadApp=ContextReport"
            End If
            ReportURL = ReportURL & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(DoEncryptSafeMode("&SessionName=" & Web.HttpContext.Current.Request.QueryString("SessionName") & "&sort=" & Web.HttpContext.Current.Request.QueryString("sort") & "&SelectionFormula=" & Web.HttpContext.Current.Request.QueryString("SelectionFormula")))
        ElseIf pLandingModule = LandingModule.Invoice Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ReportURL = ReportCenterURL & "?LoadApp=INVOICE&" & System.Web.HttpContext.Current.Session("HostQueryString")
            Else
                ReportURL = ReportCenterURL & "?LoadApp=INVOICE"
            End If
            ' EmailString is URL-encoded on its own before the whole block is wrapped, so an "&"
            ' inside an address list cannot split the block's inner key/value pairs.
            ReportURL = ReportURL & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(DoEncryptSafeMode("&InvoiceNo=" & Web.HttpContext.Current.Request.QueryString("InvoiceNo") & "&IsEmail=" & Web.HttpContext.Current.Request.QueryString("IsEmail") & "&AttachIntoSingle=" & Web.HttpContext.Current.Request.QueryString("AttachIntoSingle") & "&UniqueKeyInvoice=" & Web.HttpContext.Current.Request.QueryString("UniqueKeyInvoice") & "&EmailString=" & System.Web.HttpUtility.UrlEncode(Web.HttpContext.Current.Request.QueryString("EmailString"))))
        ElseIf pLandingModule = LandingModule.BulkInvoice Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ReportURL = ReportCenterURL & "?LoadApp=BULKINVOICE&PAGECALLEDFROM=" & Web.HttpContext.Current.Request.QueryString("PAGECALLEDFROM") & "&" & System.Web.HttpContext.Current.Session("HostQueryString")
            Else
                ReportURL = ReportCenterURL & "?LoadApp=BULKINVOICE&PAGECALLEDFROM=" & Web.HttpContext.Current.Request.QueryString("PAGECALLEDFROM") & ""
            End If
            ReportURL = ReportURL & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(DoEncryptSafeMode("&InvoiceNos=" & System.Web.HttpContext.Current.Request.QueryString("InvoiceNos")))
        ElseIf pLandingModule = LandingModule.CustomInvoice Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ReportURL = ReportCenterURL & "?LoadApp=CUSTOMINVOICE&" & System.Web.HttpContext.Current.Session("HostQueryString")
            Else
                ReportURL = ReportCenterURL & "?LoadApp=CUSTOMINVOICE"
            End If
        ElseIf pLandingModule = LandingModule.CustomReport Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ReportURL = ReportCenterURL & "?LoadApp=CUSTOMREPORT&" & System.Web.HttpContext.Current.Session("HostQueryString")
            Else
                ReportURL = ReportCenterURL & "?LoadApp=CUSTOMREPORT"
            End If
        End If
        ' Every module gets the config block last. A resulting URL looks like
        ' ".../ReportCenter/Default.aspx?LoadApp=ReportCenter&ReportCenterConfigInfo=<encoded
        ' block>".
        ReportURL = ReportURL & "&ReportCenterConfigInfo=" & ReportContent
        ' Writes the date part of the session's ClientDate under CLIENTDATE each time a URL is
        ' built. Session("ClientDate") must hold a date value for .Date to resolve.
        gf_WriteSettings("", "CLIENTDATE", System.Web.HttpContext.Current.Session("ClientDate").Date)
        Return ReportURL
    End Function

    'This function is used build ReportCente AppURL from server settings
    Public Function gf_GetReportCenterAppURL() As String
        Dim ReportCenterAppURL As String = String.Empty
        ''get reportcenterURL from server settingsxml
        If (System.Web.HttpContext.Current.Session("Mode") = "HOST") Then
            System.Web.HttpContext.Current.Session("ReportCenterURL") = gf_GetSettings("", "REPORTCENTER_URL", ReportCenterAppURL, "String")
            If (System.Web.HttpContext.Current.Session("ReportCenterURL") = "") Then
                Dim LandingPage As String = Nothing
                LandingPage = ff_GetSettings("APPSETTINGS", "ReportCenterAppURL", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If (LandingPage.Trim() <> "") Then
                    ReportCenterAppURL = LandingPage
                Else
                    Dim objRequest = System.Web.HttpContext.Current.Request
                    Dim appPath = System.Web.HttpRuntime.AppDomainAppVirtualPath
                    If (String.IsNullOrWhiteSpace(appPath)) Then
                        appPath &= "/"
                    End If
                    ReportCenterAppURL = String.Format("{0}://{1}{2}", objRequest.Url.Scheme, objRequest.Url.Authority, appPath.TrimEnd("/")) & "/ReportCenter/Default.aspx"
                End If
            Else
                ReportCenterAppURL = System.Web.HttpContext.Current.Session("ReportCenterURL")
            End If
        Else
            ' Outside HOST mode the request-derived URL is computed first and passed as the
            ' default to the REPORTCENTER_URL lookup. If building it throws, the exception is
            ' swallowed and the default stays empty.
            Try
                Dim objRequest = System.Web.HttpContext.Current.Request
                Dim appPath = System.Web.HttpRuntime.AppDomainAppVirtualPath
                If (String.IsNullOrWhiteSpace(appPath)) Then
                    appPath &= "/"
                End If
                ReportCenterAppURL = String.Format("{0}://{1}{2}", objRequest.Url.Scheme, objRequest.Url.Authority, appPath.TrimEnd("/")) & "/ReportCenter/Default.aspx"
            Catch ex As Exception
            End Try
            ' The result is stored in Session("ReportCenterURL"), but the lookup still runs again
            ' on every call rather than reading the cached value first.
            System.Web.HttpContext.Current.Session("ReportCenterURL") = gf_GetSettings("", "REPORTCENTER_URL", ReportCenterAppURL, "String")
            If (System.Web.HttpContext.Current.Session("ReportCenterURL") = "") Then
                Dim LandingPage As String = Nothing
                LandingPage = ff_GetSettings("APPSETTINGS", "ReportCenterAppURL", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If (LandingPage.Trim() <> "") Then
                    ReportCenterAppURL = LandingPage
                Else
                    Dim objRequest = System.Web.HttpContext.Current.Request
                    Dim appPath = System.Web.HttpRuntime.AppDomainAppVirtualPath
                    If (String.IsNullOrWhiteSpace(appPath)) Then
                        appPath &= "/"
                    End If
                    ReportCenterAppURL = String.Format("{0}://{1}{2}", objRequest.Url.Scheme, objRequest.Url.Authority, appPath.TrimEnd("/")) & "/ReportCenter/Default.aspx"
                End If
            Else
                ReportCenterAppURL = System.Web.HttpContext.Current.Session("ReportCenterURL")
            End If
        End If
        Return ReportCenterAppURL
    End Function
    'Subject (0), attachment name (1) and message (2) of a report mail; Nothing where the defaults stand.
    'Without pInvoiceNumber an invoice's number is the value of its selection formula's first term.
    Public Function gf_BuildEmailElements(ByVal pReportType As String, ByVal pInvoiceNumber As String, ByVal pSelectionFormula As String) As String()
        ' The array has four slots (0 to 3). Slot 2, the message, is never set here, so callers
        ' get Nothing for it.
        Dim lc_Elements(3) As String
        If Trim(pInvoiceNumber) = "" AndAlso pSelectionFormula & "" <> "" Then
            ' Only the text before the first case-sensitive "AND" is used, and the value is
            ' whatever follows its first "=". For example, "{inv.no} = '1234' AND {x} = 1" yields
            ' " '1234' ". Trimming and removing quotes then gives 1234, the subject "Invoice 1234
            ' from <company_name>", and the attachment name "Invoice No 1234".
            Dim lc_Term() As String = pSelectionFormula.Split({"AND"}, StringSplitOptions.RemoveEmptyEntries)(0).Split("="c)
            If lc_Term.Length > 1 Then pInvoiceNumber = lc_Term(1)
        End If
        If UCase(pReportType) = "INVOICE" AndAlso Trim(pInvoiceNumber) <> "" Then
            Dim lc_Number As String = Trim(pInvoiceNumber).Replace("'", "").Replace("""", "")
            ' Reads company_name from ol_client over the session's cnGlobal connection. Appending
            ' "" turns a null result into an empty string before Trim.
            lc_Elements(0) = "Invoice " & lc_Number & " from " & Trim(gf_ExecuteQueryScalar("SELECT company_name FROM ol_client;", System.Web.HttpContext.Current.Session("cnGlobal")) & "")
            lc_Elements(1) = "Invoice No " & lc_Number
        End If
        Return lc_Elements
    End Function

    'Sends the report as an attachment through the mail server of Preferences > System > Email Settings
    Public Sub gp_SendReportMail(ByVal pReport As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal pFormat As String, ByVal pTo As String, ByVal pCC As String, ByVal pNumber As String, ByVal pReportType As String)
        Dim lc_Elements() As String = gf_BuildEmailElements(pReportType, pNumber, pReport.RecordSelectionFormula)
        ' The temp file is named after the attachment element, or "Report" when that is Nothing,
        ' with pFormat in lower case as its extension.
        Dim lc_File As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), If(lc_Elements(1), "Report") & "." & LCase(pFormat))
        pReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, lc_File)
        ' The SMTP server, port and sender all come from settings with empty defaults. The port is
        ' changed only when SMTPPORTNO is non-empty, and CInt throws if it is not numeric.
        Using message As New System.Net.Mail.MailMessage, smtp As New System.Net.Mail.SmtpClient(gf_GetSettings("", "SMTPOUTGOINGMAILSERVER", "", "String"))
            If gf_GetSettings("", "SMTPPORTNO", "", "String") <> "" Then smtp.Port = CInt(gf_GetSettings("", "SMTPPORTNO", "", "String"))
            message.From = New System.Net.Mail.MailAddress(gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String"))
            ' Semicolons become commas because MailAddressCollection.Add accepts a comma-separated
            ' list. CC is added only when non-blank.
            message.To.Add(pTo.Replace(";", ","))
            If Trim(pCC) <> "" Then message.CC.Add(pCC.Replace(";", ","))
            message.Subject = If(lc_Elements(0), "")
            message.Body = If(lc_Elements(2), "") ' Mono's SmtpClient sends no attachment without a body
            message.Attachments.Add(New System.Net.Mail.Attachment(lc_File))
            smtp.Send(message)
        End Using
        ' The delete runs after the Using block has disposed the message and its attachment, which
        ' releases the file handle; deleting inside the block could fail while the file is still
        ' open.
        System.IO.File.Delete(lc_File)
    End Sub
    ''' <summary>
    ''' Members take the default values 0 to 5 in order, so ContextReport is the value of an unset
    ''' LandingModule.
    ''' </summary>
    Public Enum LandingModule
        ContextReport
        ReportCenter
        Invoice
        BulkInvoice
        CustomInvoice
        CustomReport
    End Enum
End Module

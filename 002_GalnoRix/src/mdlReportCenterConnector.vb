Option Strict Off
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Math
Imports System.IO
Imports System.Drawing.Printing
Imports System.Management
Imports System.Configuration
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.HttpServerUtility
Imports System.Web.Configuration

''' <summary>
''' Sets up a report-center web session from an encrypted query-string payload sent by a calling
''' application, then redirects the browser to the report page that the request asks for.
''' gp_ConnectToReportCenter fills many Session keys, including mode, help link, reports path, user,
''' license and connection details, plus a SqlConnection kept in "cnGlobal", and sets shared fields
''' in TimeLockRegLic and gs_ProductMode that other pages read. The steps must run in order: decrypt
''' and parse the payload, rebuild the connection string, check the user against user_table, then
''' dispatch on LoadApp. Any missing or invalid step writes a message and ends the response with
''' Response.End, so later steps never run for that request.
''' </summary>
Module mdlReportCenterConnector

    Public Sub gp_ConnectToReportCenter()

        HttpContext.Current.Session.Item("ID") = HttpContext.Current.Session.SessionID
        Dim myRequest As HttpRequest = HttpContext.Current.Request
        Dim myResponse As HttpResponse = HttpContext.Current.Response

        ' An absent HostMode key and a false HostMode both give the same non-host defaults, so
        ' only an explicit true value switches to host mode.
        If Not ConfigurationManager.AppSettings("HostMode") Is Nothing Then
            ' With Option Strict Off, the setting text is converted to Boolean at run time: "True"
            ' or "False" in any case works, and any other text throws InvalidCastException.
            If ConfigurationManager.AppSettings("HostMode") Then
                HttpContext.Current.Session("Mode") = "HOST"
                HttpContext.Current.Session("HelpFileLink") = "ArchiOfficeHelp/archiofficeonline.htm"
                ' Only host mode reads the product name from web.config; both other branches
                ' hard-code it.
                HttpContext.Current.Session("gs_MyProductName") = WebConfigurationManager.AppSettings("MyProductName").ToString

                ' OL application must find "UP" Path from running Web Config - not configuration manager - not ini file
                HttpContext.Current.Session("UPLOADPATH") = ConfigurationManager.AppSettings("UploadPath")
            Else
                HttpContext.Current.Session("Mode") = ""
                HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2016Help/index.htm"
                HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
            End If
        Else
            HttpContext.Current.Session("Mode") = ""
            HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2016Help/index.htm"
            HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
        End If

        ' Set the Reports Path if not already set in the Settings file or the login page
        If HttpContext.Current.Session("ReportsPath") Is Nothing Then
            ' Appending "" turns a missing gs_SettingPath into an empty path before the settings
            ' lookup. gs_SettingPath itself is only assigned further down this method, at the end
            ' of the payload branch.
            HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath") & "")
        End If

        Dim cn As SqlConnection
        Dim tblUser As DataTable

        ' In VB a Nothing session value compares equal to "", so a reports path that is missing or
        ' empty both fall back to a Reports folder under the application root.
        If HttpContext.Current.Session("ReportsPath") = "" Then
            Dim path As String = HttpRuntime.AppDomainAppPath
            ' AppDomainAppPath ends with a backslash, so the result is, for example, "<app
            ' root>\Reports".
            HttpContext.Current.Session("ReportsPath") = path & "Reports"
        End If

        ' Without ReportCenterConfigInfo the Else branch at the end ends the request, so
        ' everything below it assumes the payload was present.
        If myRequest.QueryString.Count > 0 AndAlso myRequest.QueryString("ReportCenterConfigInfo") IsNot Nothing Then

            Dim vs_ReportCenterConfigInfo As String = myRequest.QueryString("ReportCenterConfigInfo")

            ' It will be decrypted from calling application
            If vs_ReportCenterConfigInfo Is Nothing Then
                myResponse.Write("Report Center Application needs calling application - ReportCenterParams value is missing")
                myResponse.End()
            End If

            ' An empty result from DoDecryptSafeMode is treated as a failed decrypt and ends the
            ' request.
            vs_ReportCenterConfigInfo = DoDecryptSafeMode(vs_ReportCenterConfigInfo)

            If vs_ReportCenterConfigInfo = "" Then
                myResponse.Write("Report Center Application needs calling application - ReportCenterParams decrypt value return empty string")
                myResponse.End()
            End If

            Dim vNameValCollection As Specialized.NameValueCollection = Nothing
            Try
                ' The decrypted text is read as a query string of name=value pairs joined by "&",
                ' and each setting below is looked up by its key.
                vNameValCollection = System.Web.HttpUtility.ParseQueryString(vs_ReportCenterConfigInfo)
            Catch pEx As Exception
                myResponse.Write("Report Center Application  - ReportCenterParams Parse Query Collection returned an exception")
                ' The exception is passed to gp_ExceptionHandler before Response.End stops the
                ' request, so vNameValCollection is never used while still Nothing.
                gp_ExceptionHandler(pEx)
                myResponse.End()
            End Try

            Dim ls_DBConString As String = ""
            ' GetValues returns Nothing for a missing key; when a key repeats, only its first
            ' value is used. The same pattern is applied to each key below.
            If vNameValCollection.GetValues("DBConString") IsNot Nothing Then

                ls_DBConString = vNameValCollection.GetValues("DBConString")(0)
            Else
                ls_DBConString = ""
            End If
            If ls_DBConString = "" Then
                myResponse.Write("Report Center Application  - ReportCenterParams QueryString DBConString value is empty")
                myResponse.End()
            Else
                ' The connection string is encrypted a second time inside the payload. It is
                ' HTML-decoded first, then decrypted again.
                ls_DBConString = DoDecryptSafeMode(HttpUtility.HtmlDecode(ls_DBConString))
            End If


            Dim ls_UserID As String = ""
            If vNameValCollection.GetValues("UserID") IsNot Nothing Then

                ls_UserID = vNameValCollection.GetValues("UserID")(0)
            Else
                ls_UserID = ""
            End If

            ' The user id is required, because the user_table lookup further down depends on it.
            If ls_UserID = "" Then
                myResponse.Write("Report Center Application  - ReportCenterParams QueryString ls_UserID value is empty")
                myResponse.End()
            End If
            HttpContext.Current.Session("gs_UserID") = ls_UserID
            Dim ls_ProdFlavorFullName As String = ""
            If vNameValCollection.GetValues("PFFullName") IsNot Nothing Then

                ls_ProdFlavorFullName = vNameValCollection.GetValues("PFFullName")(0)
            Else
                ls_ProdFlavorFullName = ""
            End If
            HttpContext.Current.Session("ProdFlavorFullName") = ls_ProdFlavorFullName
            ' Set the product flavor regardless of Dashboard evaluation messages.
            TimeLockRegLic.gs_ProdFlavorFullName = ls_ProdFlavorFullName

            Dim ls_DashBoardEvalMessage As String = ""
            If vNameValCollection.GetValues("DBEMsg") IsNot Nothing Then

                ls_DashBoardEvalMessage = vNameValCollection.GetValues("DBEMsg")(0)
            Else
                ls_DashBoardEvalMessage = ""
            End If
            HttpContext.Current.Session("DashBoardEvalMessage") = ls_DashBoardEvalMessage

            Dim ls_ProductMode As String = ""
            If vNameValCollection.GetValues("PMode") IsNot Nothing Then

                ls_ProductMode = vNameValCollection.GetValues("PMode")(0)
            Else
                ls_ProductMode = ""
            End If
            HttpContext.Current.Session("ProductMode") = ls_ProductMode
            ' The product mode is kept both per session and in the shared gs_ProductMode field.
            gs_ProductMode = ls_ProductMode

            HttpContext.Current.Session("gs_User_ID") = ls_UserID
            ' Set the Builder in the login page then set the global variables
            Dim vb_Builder As New System.Data.SqlClient.SqlConnectionStringBuilder(ls_DBConString)
            ' SqlConnectionStringBuilder throws ArgumentException on a malformed string. Its parts
            ' are stored one by one so the connection string can be rebuilt below and read
            ' separately by other pages.
            HttpContext.Current.Session("gs_ServerName") = vb_Builder.DataSource
            HttpContext.Current.Session("gs_InitialCatalog") = vb_Builder.InitialCatalog
            HttpContext.Current.Session("gs_saUID") = vb_Builder.UserID
            HttpContext.Current.Session("gs_saPWD") = vb_Builder.Password
            HttpContext.Current.Session("UseWinAuth") = vb_Builder.IntegratedSecurity

            ' DBID and SID repeat the catalog and server under a second pair of key names.
            HttpContext.Current.Session("DBID") = vb_Builder.InitialCatalog
            HttpContext.Current.Session("SID") = vb_Builder.DataSource

            HttpContext.Current.Session("actID") = If(vNameValCollection.GetValues("actID") IsNot Nothing, vNameValCollection.GetValues("actID")(0), "")
            HttpContext.Current.Session("adID") = If(vNameValCollection.GetValues("adID") IsNot Nothing, vNameValCollection.GetValues("adID")(0), "")

            ' Add Lic Key, NumOfLicUser, EvaluateBQOSampleDBView
            HttpContext.Current.Session("LicKey") = If(vNameValCollection.GetValues("LicKey") IsNot Nothing, vNameValCollection.GetValues("LicKey")(0), "")

            ' "BQOP" maps to PRO/Professional. "BQOE", "BQOEPlus", an empty key and any unknown
            ' key all map to ENT/Enterprise.
            Select Case HttpContext.Current.Session("LicKey")
                Case "BQOP"
                    TimeLockRegLic.gs_ProdFlavor = "PRO"
                    TimeLockRegLic.gs_ProdFlavorFullName = "Professional"
                Case "BQOE", "BQOEPlus"
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdFlavorFullName = "Enterprise"
                Case Else
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdFlavorFullName = "Enterprise"
            End Select

            HttpContext.Current.Session("NumOfLicUser") = If(vNameValCollection.GetValues("NumOfLicUser") IsNot Nothing, vNameValCollection.GetValues("NumOfLicUser")(0), "")
            ' A missing count defaults to 2000 paid users. Otherwise CShort must succeed: "25"
            ' gives 25, while non-numeric text or a value above 32767 throws.
            If HttpContext.Current.Session("NumOfLicUser") = "" Then
                TimeLockRegLic.gvi_NumOfPaidUsers = 2000
            Else
                TimeLockRegLic.gvi_NumOfPaidUsers = CShort(HttpContext.Current.Session("NumOfLicUser"))
            End If
            ' The session value is rewritten with the numeric result, so later readers get 2000 or
            ' the parsed Short instead of the raw text.
            HttpContext.Current.Session("NumOfLicUser") = TimeLockRegLic.gvi_NumOfPaidUsers

            ' Unlike the other optional keys, a missing EvaluateBQOSampleDBView defaults to the
            ' text "False" instead of "".
            HttpContext.Current.Session("EvaluateBQOSampleDBView") = If(vNameValCollection.GetValues("EvaluateBQOSampleDBView") IsNot Nothing, vNameValCollection.GetValues("EvaluateBQOSampleDBView")(0), "False")
            ' The connection string is rebuilt from the stored parts. Integrated Security is
            ' rendered from the Boolean as "True" or "False".
            HttpContext.Current.Session("gs_ConnectString") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                                                                            ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & _
                                                                            ";User ID=" & HttpContext.Current.Session("gs_saUID") & _
                                                                            ";Password=" & HttpContext.Current.Session("gs_saPWD") & _
                                                                            ";Integrated Security=" & HttpContext.Current.Session("UseWinAuth")

            ' MapPath(".") resolves against the folder of the current request, so the ini path
            ' depends on which page called this method.
            Dim ls_SettingPath = HttpContext.Current.Server.MapPath(".") & "\Setting\AO2016Setting.ini"
            HttpContext.Current.Session("gs_SettingPath") = ls_SettingPath
        Else
            myResponse.Write("Report Center Application needs calling parameter")
            myResponse.End()
        End If

        ' the connection an earlier opening of this session left is closed before the new one takes its place
        If TypeOf HttpContext.Current.Session("cnGlobal") Is SqlConnection Then CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Close()
        ' The connection is only created and configured here, not opened. Pages that share it take
        ' it from Session("cnGlobal").
        cn = New SqlConnection
        cn.ConnectionString = HttpContext.Current.Session("gs_ConnectString")
        HttpContext.Current.Session.Item("cnGlobal") = cn

        ' The command timeout comes from Session("AOCommandTimeOut"), which this method does not
        ' set.
        Dim vSQLDMOWrapper As New SQLNative(HttpContext.Current.Session("gs_ConnectString").ToString, HttpContext.Current.Session("AOCommandTimeOut"))

        ' Read the users profile information for later use.
        tblUser = New DataTable
        ' Single quotes in the user id are doubled so it stays one SQL string literal; for example
        ' O'Neil becomes 'O''Neil'.
        tblUser = gf_GetDataTable2(cn, "SELECT user_logon, clc_user_name FROM user_table WHERE user_id = '" & Replace(CStr(HttpContext.Current.Session("gs_User_ID")), "'", "''") & "'")
        ' A null table or zero rows means the calling application's user id is unknown in this
        ' database, and the session is not completed.
        If Not tblUser Is Nothing AndAlso tblUser.Rows.Count > 0 Then
            HttpContext.Current.Session("UserName") = tblUser.Rows(0).Item("clc_user_name").ToString
            HttpContext.Current.Session("user_logon") = tblUser.Rows(0).Item("user_logon").ToString
        Else
            myResponse.Write("User not recognized.")
            myResponse.End()
        End If

        ' Takes the scalar result of selecting company_name from ol_client as the company name
        ' shown to the user.
        HttpContext.Current.Session("UserCompanyName") = gf_ExecuteQueryScalar("SELECT company_name FROM ol_client", cn)

        ' OL application variable - filepath is different (web.config file)
        HttpContext.Current.Session("gs_ol_client") = "1"

        ' Initialize the cultural date and money settings from the regional settings
        AOCulture.gf_Reset()

        ' Set the version number for viewing if needed
        HttpContext.Current.Session("ls_Version") = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion

        Dim vSecurity As New ArchiOffice.Security(HttpContext.Current.Session("gs_User_ID"))

        ' load report center apps directly from URL {V10018}
        If Not String.IsNullOrWhiteSpace(myRequest.QueryString("LoadApp")) AndAlso myRequest.QueryString("LoadApp").ToUpper = "REPORTCENTER" Then
            myResponse.Redirect("ReportCenter/Reports.aspx", True)
            Exit Sub
        End If

        ' EXPORT ITEM REPORT HTML per web site
        If Not String.IsNullOrWhiteSpace(myRequest.QueryString("LoadApp")) AndAlso myRequest.QueryString("LoadApp").ToUpper = "CONTEXTREPORT" Then
            ' The report info is forwarded still encrypted, and UrlEncode keeps characters such as
            ' "+", "/" and "=" intact inside the new query string.
            Dim ls_ReportCenterReportInfo As String = myRequest.QueryString("ReportCenterReportInfo")
            myResponse.Redirect("ContextReportLanding.aspx?LoadApp=CONTEXTREPORT&ReportCenterReportInfo=" & HttpUtility.UrlEncode(ls_ReportCenterReportInfo), True)
            Exit Sub
        End If
        ' EXPORT ITEM REPORT HTML per web site
        If Not String.IsNullOrWhiteSpace(myRequest.QueryString("LoadApp")) AndAlso myRequest.QueryString("LoadApp").ToUpper = "INVOICE" Then
            Dim ls_ReportCenterReportInfo As String = myRequest.QueryString("ReportCenterReportInfo")
            myResponse.Redirect("ContextReportLanding.aspx?LoadApp=INVOICE&ReportCenterReportInfo=" & HttpUtility.UrlEncode(ls_ReportCenterReportInfo), True)
            Exit Sub
        End If

        ' CUSTOM INVOICES - no code base
        If Not String.IsNullOrWhiteSpace(myRequest.QueryString("LoadApp")) AndAlso myRequest.QueryString("LoadApp").ToUpper = "CUSTOMINVOICE" Then
            Dim ls_ReportCenterReportInfo As String = myRequest.QueryString("ReportCenterReportInfo")
            myResponse.Redirect("Preference/ReportsCustomInvoices.aspx?LoadApp=CUSTOMINVOICE&ReportCenterReportInfo=" & HttpUtility.UrlEncode(ls_ReportCenterReportInfo), True)
            Exit Sub
        End If

        ' CUSTOM Reports - no code base
        If Not String.IsNullOrWhiteSpace(myRequest.QueryString("LoadApp")) AndAlso myRequest.QueryString("LoadApp").ToUpper = "CUSTOMREPORT" Then
            Dim ls_ReportCenterReportInfo As String = myRequest.QueryString("ReportCenterReportInfo")
            myResponse.Redirect("Preference/ReportsCustomReports.aspx?LoadApp=CUSTOMREPORT&ReportCenterReportInfo=" & HttpUtility.UrlEncode(ls_ReportCenterReportInfo), True)
            Exit Sub
        End If


        ' Bulk Invoice - Launch specific report from TimeLock
        Dim ls_ReportCenterReportInfo2 As String = myRequest.QueryString("ReportCenterReportInfo")


        ' Any request that did not match a LoadApp value above, including one with no LoadApp,
        ' ends up here as a bulk invoice. PAGECALLEDFROM is passed on only when the caller
        ' supplied it.
        If myRequest.QueryString("PAGECALLEDFROM") IsNot Nothing Then
            Dim ls_PageCalledFrom As String = myRequest.QueryString("PAGECALLEDFROM")
            myResponse.Redirect("ContextReportLanding.aspx?LoadApp=BULKINVOICE&PAGECALLEDFROM=" & ls_PageCalledFrom & "&ReportCenterReportInfo=" & HttpUtility.UrlEncode(ls_ReportCenterReportInfo2), True)
            Exit Sub
        Else
            myResponse.Redirect("ContextReportLanding.aspx?LoadApp=BULKINVOICE&ReportCenterReportInfo=" & HttpUtility.UrlEncode(ls_ReportCenterReportInfo2), True)
            Exit Sub
        End If

    End Sub

End Module

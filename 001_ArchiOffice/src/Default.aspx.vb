Imports System.Configuration
Imports System.Management

Imports System.Web.Services
Imports System.Web.Configuration
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.IO
Imports ArchiOffice.mdlGlobalFunctions
Imports ArchiOffice.mdlGlobalProcs
Imports ArchiOffice.mdlData
Imports BQTimeLock2016Netx64
Imports System.Web

''' <summary>
''' Login page for the web application. Page_Load classifies where each request comes from and, on
''' the first GET, builds the session: mode, connection strings, the shared "cnGlobal" connection,
''' labels and banners. ibOk_Click gates the login on maintenance flags, validates the credentials
''' and redirects. PreRender adds the client-side autocomplete hooks that read the "user_ajax" list
''' filled on every load.
''' </summary>
Public Class _Default
    Inherits System.Web.UI.Page

#Region " Initialize                                                                                                "

    ''' <summary>
    ''' Only the origin check, fillAjaxSessions, the evaluation banner and the company label run on
    ''' postbacks too. Everything inside the Not IsPostBack block runs once per GET. Postbacks
    ''' therefore depend on Session("cnGlobal") having been opened by an earlier GET in the same
    ''' session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' UserHostAddress is the raw client address string, so the prefix tests below work on its
        ' dotted text form.
        Dim lsIPAddress As String = Request.UserHostAddress

        If Request.IsLocal = True Then
            Session("IsLocalRequest") = True
        ElseIf (lsIPAddress.StartsWith("192.168") Or lsIPAddress.StartsWith("10.") _
           Or (lsIPAddress.StartsWith("172.") AndAlso Val(lsIPAddress.Split("."c)(1)) >= 16 AndAlso Val(lsIPAddress.Split("."c)(1)) <= 31)) Then

            Session("IsLocalRequest") = True
        Else
            Session("IsLocalRequest") = False
        End If

        ' Shared by every error branch below, which fills these before building the HTML error
        ' page with gf_BuildHTMLErrMsg.
        Dim ls_Message As String
            Dim ls_CaptionString As String
            Dim ls_Version As String

            If Not Page.IsPostBack Then

                ' A "loginaction=destroy" query value, in any letter case, wipes the session
                ' before any setup step, so everything below rebuilds it from nothing.
                If Me.Page.Request.QueryString("loginaction") IsNot Nothing Then
                    If Me.Page.Request.QueryString("loginaction").ToLower = "destroy" Then
                        HttpContext.Current.Session.Clear()
                    End If
                End If

                ' The timeout banner is shown once and the flag is reset at once, so a refresh no
                ' longer shows it.
                If gb_SessionTimeOutFlag Then
                    divSessionExpired.Visible = True
                    gb_SessionTimeOutFlag = False
                End If

                ' A missing HostMode key, or one that CBool reads as False, selects the non-host
                ' path, which also calls gp_LoadApplicationSettings. CBool throws on text it can't
                ' convert, such as "yes", and that exception is not caught here.
                If System.Configuration.ConfigurationManager.AppSettings("HostMode") IsNot Nothing Then
                    If CBool(ConfigurationManager.AppSettings("HostMode")) Then
                        HttpContext.Current.Session("Mode") = "HOST"
                        HttpContext.Current.Session("HelpFileLink") = "ArchiOfficeHelp/archiofficeonline.htm"
                        ' In host mode the MyProductName AppSetting must exist; ToString on a
                        ' missing key throws a NullReferenceException.
                        HttpContext.Current.Session("gs_MyProductName") = System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString()
                    Else
                        HttpContext.Current.Session("Mode") = ""
                        HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2016Help/index.htm"
                        HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
                        gp_LoadApplicationSettings()
                    End If
                Else
                    HttpContext.Current.Session("Mode") = ""
                    HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2016Help/index.htm"
                    HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
                    gp_LoadApplicationSettings()
                End If

                ' Host mode needs a query string. With none at all the user is sent to HostAppURL.
                ' With one but no usable DBID/SID after decryption, none of the host setup runs
                ' and control drops to the shared setup after this block.
                If HttpContext.Current.Session("Mode") = "HOST" Then
                    If Request.QueryString IsNot Nothing AndAlso Request.QueryString.Count > 0 Then
                            'Parse the encrypted query string
                            Dim pageParams As System.Collections.Specialized.NameValueCollection
                            ' MagicString is decrypted by DoDecryptSafeMode and the plain text is
                            ' parsed as a query string. For each key, GetValues returns Nothing
                            ' when it is absent, giving the "" fallback, and only the first value
                            ' is used when the key repeats.
                            pageParams = System.Web.HttpUtility.ParseQueryString(DoDecryptSafeMode(Request.QueryString.Item("MagicString")))
                            Dim DBID As String = (If((pageParams.GetValues("DBID") IsNot Nothing), pageParams.GetValues("DBID")(0), ""))
                            Dim SID As String = (If((pageParams.GetValues("SID") IsNot Nothing), pageParams.GetValues("SID")(0), ""))
                            ' Both DBID and SID must be non-empty. They become the catalog and
                            ' server of the connection string built below.
                            If DBID <> "" And SID <> "" Then
                                HttpContext.Current.Session("DBID") = DBID
                                HttpContext.Current.Session("SID") = SID
                                HttpContext.Current.Session("actID") = (If((pageParams.GetValues("actID") IsNot Nothing), pageParams.GetValues("actID")(0), ""))
                                HttpContext.Current.Session("adID") = (If((pageParams.GetValues("adID") IsNot Nothing), pageParams.GetValues("adID")(0), ""))
                                ' gf_GetHostQueryString is called only after DBID, SID, actID and
                                ' adID are stored in the session.
                                Session("HostQueryString") = gf_GetHostQueryString()
                                HttpContext.Current.Session("LicKey") = (If((pageParams.GetValues("LicKey") IsNot Nothing), pageParams.GetValues("LicKey")(0), ""))


                                ' LicKey chooses the product flavor held in TimeLockRegLic: "BQOP"
                                ' gives PRO/Professional. "BQOE", "BQOEPlus" and any other value,
                                ' including an empty or missing key, give ENT/Enterprise.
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

                                HttpContext.Current.Session("NumOfLicUser") = (If((pageParams.GetValues("NumOfLicUser") IsNot Nothing), pageParams.GetValues("NumOfLicUser")(0), ""))

                                ' An empty user count falls back to the fixed ceiling. Otherwise
                                ' the text is converted to Short, so a non-numeric value throws
                                ' InvalidCastException and anything above 32767 throws
                                ' OverflowException.
                                If HttpContext.Current.Session("NumOfLicUser") = "" Then
                                    'set to maximum limit of archioffice version.
                                    TimeLockRegLic.gvi_NumOfPaidUsers = 2000
                                Else
                                    TimeLockRegLic.gvi_NumOfPaidUsers = CType(HttpContext.Current.Session("NumOfLicUser"), Short)
                                End If

                                ' Written back so the session holds the numeric value that was
                                ' actually applied. Example: "25" is stored as 25, and "" becomes
                                ' 2000.
                                HttpContext.Current.Session("NumOfLicUser") = TimeLockRegLic.gvi_NumOfPaidUsers

                                ' Unlike the other parameters, this one defaults to the string
                                ' "False", not "".
                                HttpContext.Current.Session("EvaluateBQOSampleDBView") = (If((pageParams.GetValues("EvaluateBQOSampleDBView") IsNot Nothing), pageParams.GetValues("EvaluateBQOSampleDBView")(0), "False"))


                                '===================== get IsOwner ===================================================================
                                Dim ls_Sql As String = "SELECT adEmail, IsOwner FROM AccountDetail "
                                ' adID is wrapped in braces and any single quote is doubled.
                                ' Example: adID "ab'c" produces WHERE adID ='{ab''c}'. The query
                                ' runs on Session("cnGlobalHost"), a separate connection from the
                                ' tenant "cnGlobal" opened below.
                                ls_Sql += " WHERE adID ='{" & Replace(CStr(Session("adID")), "'", "''") & "}';"
                                Dim lt_AO As DataTable = gf_GetDataTable(CType(Session("cnGlobalHost"), SqlConnection), ls_Sql, 1, 1000, 1000, True)
                                ' IsOwner starts at 0 and is replaced only when an account row is
                                ' found. adEmail is not reset, so with no row it keeps any earlier
                                ' session value.
                                HttpContext.Current.Session("IsOwner") = 0
                                If lt_AO IsNot Nothing AndAlso lt_AO.Rows.Count > 0 Then
                                    Session("adEmail") = lt_AO.Rows(0)("adEmail")
                                    Session("IsOwner") = lt_AO.Rows(0)("IsOwner")
                                End If

                                ' These session constants are assigned again later for every mode.
                                ' Keep both copies in step when changing them.
                                Session("CSS") = "blue.css"
                                Session("gs_ol_client") = 1
                                Session("CompanyName") = "Example Vendor Corp"
                                Session("PhoneNo") = "(555) 010-0100"
                                Session("Email") = "sales@vendor.example"
                                Session("NoOfAjaxRecords") = 30
                                Session("constant_projectTypeBillable") = Guid.Parse("00000001-0000-0000-0000-000000000000")
                                Session("constant_projectTypeRFP") = Guid.Parse("00000002-0000-0000-0000-000000000000")
                                Session("constant_DocumentTypeFolder") = Guid.Parse("00000016-0000-0000-0000-000000000000")

                                HttpContext.Current.Session("gs_DataProvider") = "SQL"
                                ' Server and catalog come from the same decrypted SID and DBID
                                ' values checked above.
                                HttpContext.Current.Session("gs_ServerName") = (If((pageParams.GetValues("SID") IsNot Nothing), pageParams.GetValues("SID")(0), ""))
                                HttpContext.Current.Session("gs_InitialCatalog") = (If((pageParams.GetValues("DBID") IsNot Nothing), pageParams.GetValues("DBID")(0), ""))
                                ' The SQL login comes from AppSettings. A missing key throws a
                                ' NullReferenceException on ToString, and nothing here catches it.
                                HttpContext.Current.Session("gs_saUID") = System.Web.Configuration.WebConfigurationManager.AppSettings("SQLsaUserID").ToString()
                                HttpContext.Current.Session("gs_saPWD") = System.Web.Configuration.WebConfigurationManager.AppSettings("SQLsaPassword").ToString()
                                ' Four strings are built from the same parts. gs_ConnectString and
                                ' gs_ConnectStringSQLNative are identical. The two
                                ' "WithoutPassword" variants omit the password, and the first of
                                ' them adds an OLE DB provider prefix; the host error messages
                                ' below show that one.
                                HttpContext.Current.Session("gs_ConnectString") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                                HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"
                                HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                                HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"


                                ' An existing connection is reused only if it targets the same
                                ' server, catalog and user. Both sides go through
                                ' fp_WithoutPassword because SqlConnection.ConnectionString drops
                                ' the password once the connection has been opened, unless Persist
                                ' Security Info is set. Same target: the connection is reopened if
                                ' closed. Different target: a new one replaces it.
                                If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                                    If fp_WithoutPassword(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString) = fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) Then
                                        If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                                            Try
                                                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                                            Catch ex As Exception
                                                ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                                ls_Message += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                                ls_Message += "Error Message:-  " & ex.Message & "<BR>"
                                                ls_Message += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                                ls_Message += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                                ls_CaptionString = ""
                                                ' gf_BuildHTMLErrMsg output is written straight to
                                                ' the response, and Response.End stops the request,
                                                ' so the page never renders after a connection
                                                ' failure.
                                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                                                HttpContext.Current.Response.End()
                                            End Try
                                        End If
                                    Else
                                        Dim cnLocal As New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))

                                        Try
                                            cnLocal.Open()
                                            HttpContext.Current.Session("cnGlobal") = cnLocal

                                            ' AOCulture.gf_Reset is called only when a different
                                            ' database replaces the previous connection, not on
                                            ' first open or reopen.
                                            Call AOCulture.gf_Reset()

                                        Catch ex As SqlException
                                            ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                            ls_Message += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                            ls_Message += "Error Message:-  " & ex.Message & "<BR>"
                                            ls_Message += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                            ls_Message += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                            ls_CaptionString = ""
                                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                                            HttpContext.Current.Response.End()
                                        End Try
                                    End If
                                Else
                                    ' No connection exists yet in this session. Open one, and
                                    ' store it only if Open succeeds.
                                    Dim cnLocal As New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))
                                    Try
                                        cnLocal.Open()
                                        HttpContext.Current.Session("cnGlobal") = cnLocal
                                    Catch sqlex As SqlException
                                        ' A failed login is detected by searching the SqlException
                                        ' text case-insensitively. Its message page ends the
                                        ' response, so the generic SqlException message after it
                                        ' is only written for other SQL errors.
                                        If sqlex.Message.ToLower().Contains("login failed for user") Then
                                            ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                            ls_Message += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                            ls_Message += "Your database password is incorrect. "
                                            ls_CaptionString = "If you are administrator, please click on below link and open your existing data file."""
                                            ls_CaptionString += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                                            HttpContext.Current.Response.End()
                                        End If
                                        ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                        ls_Message += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                        ls_Message += "Error Message:-  " & sqlex.Message & "<BR>"
                                        ls_Message += "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                                        ls_Message += "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                                        ls_CaptionString = ""
                                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                                        HttpContext.Current.Response.End()

                                    Catch ex As Exception
                                        ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                        ls_Message += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                        ls_Message += "Error Message:-  " & ex.Message & "<BR>"
                                        ls_Message += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                        ls_Message += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                        ls_CaptionString = ""
                                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                                        HttpContext.Current.Response.End()
                                    End Try
                                End If

                                ' The command timeout comes from AOCommandTimeOut. A missing or
                                ' empty key gives 30. Otherwise CInt is applied, so "60" gives 60
                                ' and non-numeric text throws.
                                If System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut") IsNot Nothing Then
                                    If System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut") <> "" Then
                                        Session("AOCommandTimeOut") = CInt(System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut"))
                                    Else
                                        Session("AOCommandTimeOut") = 30
                                    End If
                                Else
                                    Session("AOCommandTimeOut") = 30
                                End If

                                Dim sqlN As SQLNative = New SQLNative(HttpContext.Current.Session("gs_ConnectString").ToString, Session("AOCommandTimeOut"))
                                ' gf_ExecuteQueryScalar reads the company name through the
                                ' connection just stored. The label set here is overwritten from
                                ' Session("UserCompanyName") after this block, so gs_Coname is
                                ' what keeps this value.
                                Dim ls_Co As String = gf_ExecuteQueryScalar("SELECT company_name FROM ol_client;", Session("cnGlobal"))
                                If ls_Co = "" Then
                                    lblCompanyName.Text = ""
                                    Session("gs_Coname") = ""
                                Else
                                    lblCompanyName.Text = ls_Co
                                    Session("gs_Coname") = ls_Co
                                End If
                                gs_InitializeGlobilization()

                                gp_SetCultureSessions()
                                gp_InitializeSettingsFilePath()

                                HttpContext.Current.Session("UPLOADPATH") = (ConfigurationManager.AppSettings("UploadPath"))

                                ' Session("ID") mirrors the ASP.NET session identifier.
                                HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID


                                lblStatus.Visible = True
                                lblStatus.Text = ""

                                gp_LoadApplicationSettings()
                                gp_LaunchMainPageForHost()
                            End If
                    Else
                        ' HostAppURL must be configured. Redirect with endResponse True stops this
                        ' request here.
                        Dim lsAppURL As String = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString()
                        Response.Redirect(lsAppURL, True)
                    End If
                Else
                    ' Non-host mode only resets Mode to "" and goes on to the shared setup below.
                    HttpContext.Current.Session("Mode") = ""
                End If


                ls_Version = (System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion)
                ' On a first load this is often Nothing. The "DBMode=NEW" branch and the final
                ' assignment at the end of Page_Load can still change it.
                lblCompanyName.Text = Session("UserCompanyName")

                HttpContext.Current.Session("ls_Version") = ls_Version
                ls_Version = "(V" & ls_Version.Split("."c)(2) & ")"
                lblCurrentVersion.Text = If(ls_Version Is Nothing, "", ls_Version)

                ' The startup-options link opens the admin page held in Session("strAdminPage")
                ' through the client function OpenCustomizedPage, with fixed window features.
                lnkStartUpOptions.Attributes.Add("href", "javascript:OpenCustomizedPage('" & HttpContext.Current.Session("strAdminPage") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")

                ' These run in every mode, so in host mode they overwrite the values set earlier.
                ' gs_MyProductName is rebuilt from ProductMode: "X" gives "X 2016", and an unset
                ' ProductMode becomes "" through & "" and gives " 2016".
                Session("CSS") = "blue.css"
                Session("gs_ol_client") = 1
                Session("gs_MyProductName") = HttpContext.Current.Session("ProductMode") & "" & " 2016"
                Session("CompanyName") = "Example Vendor"
                Session("PhoneNo") = "(555) 010-0100"
                Session("Email") = "sales@vendor.example"
                Session("NoOfAjaxRecords") = 30
                Session("constant_projectTypeBillable") = Guid.Parse("00000001-0000-0000-0000-000000000000")
                Session("constant_projectTypeRFP") = Guid.Parse("00000002-0000-0000-0000-000000000000")
                Session("constant_DocumentTypeFolder") = Guid.Parse("00000016-0000-0000-0000-000000000000")

                ' The same reuse-or-open logic runs for every mode on gs_ConnectString. In host
                ' mode the connection was just opened with that string, so the comparison matches
                ' and it is kept. Error text here strips the password with fp_WithoutPassword and
                ' points to the security-permission section.
                If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                    If fp_WithoutPassword(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString) = fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) Then
                        If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                            Try
                                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                            Catch ex As Exception
                                ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                ls_Message += "Database Connection String : " & fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                                ls_Message += "Error Message:-  " & ex.Message & "<BR>"
                                ls_Message += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                ls_CaptionString = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                                HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' Only SqlException is caught when switching to a different target. Any
                        ' other exception from Open propagates out of Page_Load.
                        Dim cnLocal As New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))

                        Try
                            cnLocal.Open()
                            HttpContext.Current.Session("cnGlobal") = cnLocal

                        Catch ex As SqlException
                            ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                            ls_Message += "Database Connection String : " & fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                            ls_Message += "Error Message:-  " & ex.Message & "<BR>"
                            ls_Message += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            ls_CaptionString = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                Else

                    Dim cnLocal As New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        cnLocal.Open()
                        HttpContext.Current.Session("cnGlobal") = cnLocal
                    Catch sqlex As SqlException

                        ' Same login-failure check as the host path. Response.End prevents the
                        ' generic message below from also being written.
                        If sqlex.Message.ToLower().Contains("login failed for user") Then
                            ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                            ls_Message += "Database Connection String : " & fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                            ls_Message += "Your database password is incorrect. "
                            ls_CaptionString = "If you are administrator, please click on below link and open your existing data file."""
                            ls_CaptionString += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                        ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                        ls_Message += "Database Connection String : " & fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                        ls_Message += "Error Message:-  " & sqlex.Message & "<BR>"
                        ls_Message += "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                        ls_CaptionString = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()

                    Catch ex As Exception
                        ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                        ls_Message += "Database Connection String : " & fp_WithoutPassword(HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                        ls_Message += "Error Message:-  " & ex.Message & "<BR>"
                        ls_Message += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        ls_CaptionString = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_CaptionString, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End Try
                End If
                ' The timeout is re-read for all modes, with the same defaults as above.
                If System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut") IsNot Nothing Then
                    If System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut") <> "" Then
                        Session("AOCommandTimeOut") = CInt(System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut"))
                    Else
                        Session("AOCommandTimeOut") = 30
                    End If
                Else
                    Session("AOCommandTimeOut") = 30
                End If

                Dim lo_SqlNative As SQLNative = New SQLNative(HttpContext.Current.Session("gs_ConnectString").ToString, Session("AOCommandTimeOut"))

                ' "DBMode=NEW" marks a freshly created data file. The company name is read for the
                ' session, and the user is shown the default Admin credentials and a tutorial
                ' link. If the read fails, only UserCompanyName is reset to "", and gs_CoName
                ' keeps its earlier value.
                If Request.QueryString("DBMode") IsNot Nothing AndAlso Request.QueryString("DBMode").ToUpper = "NEW" Then
                    Dim ls_Sql As String
                    Dim ls_Co As String

                    Try
                        ls_Sql = "SELECT company_name, ol_client_id FROM ol_client"
                        ls_Co = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        HttpContext.Current.Session("UserCompanyName") = ls_Co
                        HttpContext.Current.Session("gs_CoName") = ls_Co
                    Catch ex As Exception
                        HttpContext.Current.Session("UserCompanyName") = ""
                    End Try

                    lblStatus.Text = "Your data file was created successfully." & "To get started, please login in with User Name as <b>Admin</b> and Password as <b>Admin</b>. <BR> "
                    lblStatus.Text += "It is highly recommended to view <a href=""http://www.vendor.example/media/PDF/ao/2016/ArchiOffice-Getting-Started-Guide-2016.pdf"" target=""_blank"">getting started tutorial.</a>"

                End If

                ' ShowPatchUpdateMessageOnDefault equal to "-1" shows the update notice. Any other
                ' value hides both the label and the "info" container. A missing key shows the
                ' label but leaves "info" as it was. The notice text is cached in
                ' Session("PatchUpdateMessage").
                If System.Configuration.ConfigurationManager.AppSettings("ShowPatchUpdateMessageOnDefault") IsNot Nothing Then
                    If System.Configuration.ConfigurationManager.AppSettings("ShowPatchUpdateMessageOnDefault") = "-1" Then
                        lblPatchUpdateMessage.Visible = True
                        info.Visible = True
                        lblPatchUpdateMessage.Text = gp_GetUpdates(True)
                        Session("PatchUpdateMessage") = lblPatchUpdateMessage.Text

                    Else
                        lblPatchUpdateMessage.Visible = False
                        info.Visible = False
                    End If
                Else
                    lblPatchUpdateMessage.Visible = True
                    lblPatchUpdateMessage.Text = gp_GetUpdates(True)
                    Session("PatchUpdateMessage") = lblPatchUpdateMessage.Text
                End If

            End If

            ' Runs on every request, postbacks included. It needs Session("cnGlobal") to be a live
            ' connection.
            fillAjaxSessions()


            'evaluation mode.
            Dim ls_EvalMsg As String = ""
            Dim ls_Status As String = ""
            ' The evaluation banner appears only when gf_IsInEvalMode returns True and also
            ' supplies a non-empty message.
            If gf_IsInEvalMode(ls_EvalMsg, ls_Status) Then
                If ls_EvalMsg <> "" Then
                    lblEvalMsg.Text = ls_EvalMsg
                    pnlEvalAlert.Visible = True
                End If
            End If
            ' & "" turns a missing company name into an empty label rather than Nothing.
            lblCompanyName.Text = Session("UserCompanyName") & ""
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

    End Sub
#End Region

#Region " Fill Ajax Sessions "

    ''' <summary>
    ''' Loads "logon |. id" strings for active, licensed users of client 1, sorted by logon, into
    ''' Session("user_ajax"). Example: logon "jdoe" with id 7 becomes "jdoe |. 7". The username
    ''' box's GetItems handler, attached in PreRender, reads the list by that session key.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Try
            Dim ls_Sql As String = ""

            ls_Sql = "SELECT user_logon + ' |. ' +  CAST(user_id AS VARCHAR(100)) as ID FROM [user_table] u WHERE u.ol_client_id = 1 AND u.is_licensed = 1 AND u.status = 'Active' ORDER BY u.user_logon;"
            Session("user_ajax") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Sql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parses the string with SqlConnectionStringBuilder, removes the Password key and returns the
    ''' builder's regenerated text. Both sides of each comparison pass through it, so they are
    ''' compared in the same generated form. A malformed string throws ArgumentException.
    ''' </summary>
    Private Function fp_WithoutPassword(ByVal as_ConnectString As String) As String
        Dim lo_Builder As New SqlConnectionStringBuilder(as_ConnectString)
        lo_Builder.Remove("Password")
        Return lo_Builder.ConnectionString
    End Function

#End Region

#Region " Login button click                                                                                        "

    ''' <summary>
    ''' The login runs through these gates in order: an update in progress, then an archive restore
    ''' in progress, then credential validation. Either maintenance gate ends the click handler
    ''' before the credentials are checked.
    ''' </summary>
    Protected Sub ibOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibOk.Click
        Dim ls_Message As String
        Dim lo_LastChangePwdDate As Object
        Dim li_PwdExpirationInDays As Integer
        ' The password-age inputs are seeded with the current time and 30 days before
        ' gf_CheckPasswordExpiration is called with them.
        Dim lo_Now As Object = Now()

        Try

            Session("PatchUpdateNotificationClosed") = False

            Dim ls_SubscriptionValidationMsg As String = ""
            ls_Message = ""
            lo_LastChangePwdDate = lo_Now
            li_PwdExpirationInDays = 30

            'check if update is in progress.
            Dim ls_Val As String = ""
            Dim ls_Section As String = "UPDATES_IN_PROGRESS"

            ' While UPDATES_IN_PROGRESS is "1", the update start time is read, with a default 20
            ' minutes in the future. A missing start time therefore gives a DateDiff of -20 and
            ' the "please wait" text. Example: stored 10:00 UTC, now 10:20 UTC gives 20, which is
            ' more than 15, so the flag is reset to "0" and the user is told the updates did not
            ' apply. Login stops in both cases.
            If gf_GetSettings(ls_Val, ls_Section, "0", "String") = "1" Then
                ls_Val = ""
                ls_Section = "SP2_Update_DateTime"
                If DateDiff(DateInterval.Minute, CType(gf_GetSettings(ls_Val, ls_Section, CStr(DateAdd(DateInterval.Minute, 20, System.DateTime.UtcNow)), "String"), Date), System.DateTime.UtcNow) > 15 Then
                    gf_WriteSettings("", "UPDATES_IN_PROGRESS", "0")
                    ls_Message = "It seems that the recent updates were not applied to your database. Please contact our customer care."
                    lblStatus.Visible = True
                    lblStatus.Text = ls_Message
                Else
                    ls_Message = "Some important updates are being applied to the database. Please wait and try again later."
                    lblStatus.Visible = True
                    lblStatus.Text = ls_Message
                End If
                Exit Sub
            End If

            'check if archive restore is in progress.
            Dim ls_IsArchRestInProgress As String = ""
            ls_Section = "ArchiveRestoreStatus"
            ' ArchiveRestoreStatus is compared case-insensitively with "INPROGRESS", and the login
            ' always stops when it matches. The message appears only if the restore start date is
            ' today or earlier. An empty or unparsable start date makes CDate throw, which ends in
            ' the generic failure text of the outer Catch.
            If gf_GetSettings(ls_IsArchRestInProgress, ls_Section, "", "String").ToUpper = "INPROGRESS" Then
                Dim ldte_ArchRestoreStartDate As Date
                ls_Val = ""
                ls_Section = "ArchiveRestoreStartDateTime"
                ldte_ArchRestoreStartDate = CDate(gf_GetSettings(ls_Val, ls_Section, "", "String"))
                If ldte_ArchRestoreStartDate.Date <= DateTime.Now.Date Then
                    ls_Message = "It seems that Archive Restore data is in progress. Please wait and try again later or contact your administrator."
                    lblStatus.Visible = True
                    lblStatus.Text = ls_Message
                End If
                Exit Sub
            End If

            'VALIDATE USER CODE.
            If gf_LoginValidateCode(gf_CleanString(txtUserName.Text), gf_CleanString(txtPassword.Text), ls_SubscriptionValidationMsg, ls_Message) Then

                ' A valid login needs an open connection: the stored one is reopened if closed, or
                ' gp_cnGlobal(True) is called when none exists.
                If Not Session("cnGlobal") Is Nothing Then
                    If CType(Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                        CType(Session("cnGlobal"), SqlConnection).Open()
                    End If
                Else
                    gp_cnGlobal(True)
                End If


                'Set the current user properties.
                Dim lo_SecurityObj As New Security(Session("gs_user_id").ToString())

                'Supress MyTasks Notification popup in startup.
                gf_WriteSettings(CType(Session("gs_user_id"), String), "DASH_TEDate", FormatDateTime(Date.Now, DateFormat.ShortDate))
                ' Both dashboard dates are stored per user id as today's short date.
                gf_WriteSettings(CType(Session("gs_user_id"), String), "DASH_MilestoneDate", FormatDateTime(Date.Now, DateFormat.ShortDate))

                DeployDatabaseChanges.ApplySchemaPatches()

                ' A non-empty subscription message is kept in the session for later pages;
                ' otherwise any earlier one is cleared.
                If ls_SubscriptionValidationMsg <> "" Then
                    Session("ReturnedSubscriptionValidationMsg") = ls_SubscriptionValidationMsg
                Else
                    Session("ReturnedSubscriptionValidationMsg") = Nothing
                End If

                Try
                    ' The ping runs only when an internet connection is detected, inside an empty
                    ' Catch, so any failure there never blocks the login.
                    If fp_IsInternetConnectionAvailable() = True Then
                        POSTArchiOfficePingToBRINOMEX()
                    End If
                Catch ex As Exception
                End Try

                'Added to recheck for notifications on login rather than during the day.
                'Last Check Variable
                gf_WriteSettings("", CStr(Session("gs_user_id") & "_LASTNOTIFICATIONCHECK"), String.Empty)

                'Check Password Expiration only for local users not for network users
                If gf_CheckPasswordExpiration(lo_LastChangePwdDate, li_PwdExpirationInDays) Then
                    ' If the password has expired, the user goes to the dashboard with the enforce
                    ' flag. Otherwise days left = expiration days minus days since the last
                    ' change, and a value under 10 is stored. Example: 30-day expiry, changed 25
                    ' days ago, gives 5, which is stored as ResetDaysLeft.
                    Session("EnforcePasswordChange") = True
                    Response.Redirect("Main/Dashboard.aspx?EnforcePasswordChange=True", True)
                ElseIf (li_PwdExpirationInDays - DateDiff(DateInterval.Day, CDate(lo_LastChangePwdDate), Today)) < 10 Then
                    Session("ResetDaysLeft") = li_PwdExpirationInDays - DateDiff(DateInterval.Day, CDate(lo_LastChangePwdDate), Today)
                End If

                Response.Redirect("Main/Dashboard.aspx", True)
            End If

            ' Reached when validation fails. Both messages present: show both. Only the
            ' subscription message: show it in the eval panel, or go to the license page if it
            ' reports a validation failure. Otherwise: only the status label.
            If ls_SubscriptionValidationMsg <> "" And ls_Message <> "" Then

                ' "\n" is a literal backslash-n pair, since VB strings have no escapes. The raw
                ' text goes to the alert, then the HTML copy turns "\n\n" into "<br>" and drops
                ' single ones. Example: "A\n\nB\nC" becomes "A<br>BC".
                If ls_SubscriptionValidationMsg.Contains("\n") Then
                    'Show Alert first and then replace \n with <br>
                    [Alert].Show(ls_SubscriptionValidationMsg)
                    ls_SubscriptionValidationMsg = ls_SubscriptionValidationMsg.Replace("\n\n", "<br>").Replace("\n", "")
                End If
                lblEvalMsg.Text = ls_SubscriptionValidationMsg
                pnlEvalAlert.Visible = True
                lblStatus.Text = ls_Message
                lblStatus.Visible = True

            ElseIf ls_SubscriptionValidationMsg <> "" Then

                ' A subscription that can't be validated sends the user to the license page.
                ' ReturnURL is relative to that page's folder, so it leads back here.
                If ls_SubscriptionValidationMsg.Contains("Application is unable to validate your subscription") Then
                    Session("ReturnedSubscriptionValidationMsg") = ls_SubscriptionValidationMsg
                    Session("ReturnURL") = "../Default.aspx"
                    Response.Redirect("Company/frmlicense.aspx", True)
                    Response.End()
                End If

                If ls_SubscriptionValidationMsg.Contains("\n") Then
                    [Alert].Show(ls_SubscriptionValidationMsg)
                    ls_SubscriptionValidationMsg = ls_SubscriptionValidationMsg.Replace("\n\n", "<br>").Replace("\n", "")
                End If

                lblEvalMsg.Text = ls_SubscriptionValidationMsg
                pnlEvalAlert.Visible = True
                lblStatus.Visible = False

            Else
                pnlEvalAlert.Visible = False
                lblStatus.Visible = True
                lblStatus.Text = ls_Message
            End If

        Catch ex As Exception
            ' Any exception from the gates or the validation ends in this one generic message. The
            ' exception details are not shown.
            lblStatus.Visible = True
            lblStatus.Text = "Unable to log in at this time. Please try again later or contact your administrator."
        End Try

    End Sub

#End Region

#Region " Controls Events                                                                                           "

    ''' <summary>
    ''' autocomplete is always turned off. The lookup handlers are attached only when
    ''' gs_SecuredLogin is exactly "0"; an unset value compares as "" and attaches nothing. They
    ''' clear any text containing "[" and call GetItems with the "user_ajax" session key.
    ''' </summary>
    Private Sub _Default_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try
            txtUserName.Attributes.Add("autocomplete", "off")
            If Session("gs_SecuredLogin") = "0" Then
                txtUserName.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'user_ajax',false);")
                txtUserName.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'user_ajax',false);")
            End If

            ' The "ready to buy" link opens a product page chosen by comparing gs_ProductMode
            ' case-insensitively. If gs_ProductMode is Nothing, ToUpper throws, and the empty
            ' Catch leaves the link without a handler.
            If gs_ProductMode.ToUpper() = "ENGINEEROFFICE" Then
                lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ProductOverview.asp?prodId=EO','EngineerOffice','status=1,resizable=1'); Nwnd.focus();return false;")
            Else
                lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ProductOverview.asp?prodId=AO','ArchiOffice','status=1,resizable=1'); Nwnd.focus();return false;")
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region " Debugging                                                                                                 "

    ''' <summary>
    ''' This subroutine should be used to debug domain, printer, user name ad all that related to user account info.
    ''' </summary>
    ''' <remarks>IT IS OPTIONAL AND BE USED FOR DEBUGGING ONLY.</remarks>
    Private Sub fp_DebugUserEnvironment()
        ' Runs only when "Show=TRUE" is in the query, in any letter case. It writes request,
        ' environment and page identity details. Only NullReferenceException is caught, and it
        ' prints "Error". Finally always calls Response.End, so the normal page never renders
        ' after it.
        If Request.QueryString("Show") IsNot Nothing AndAlso Request.QueryString("Show").ToUpper = "TRUE" Then
            Try
                Response.Write("<DIV>")

                Response.Write("Request LogonUserIdentity VARIABLE -------------------------")
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity Name: " & Request.LogonUserIdentity.Name)
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity User: " & Request.LogonUserIdentity.User.ToString)
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity Owner: " & Request.LogonUserIdentity.Owner.ToString)
                Response.Write("<BR>")
                Response.Write("<BR>")

                'USED ONLY FOR DEBUGGING.
                Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")
                Response.Write("<BR>")
                Response.Write("<BR>Environment Username: " & Environment.UserName.ToString())
                Response.Write("<BR>")
                Response.Write("<br>Environment User Domain Name: " & Environment.UserDomainName.ToString())
                Response.Write("<BR>")
                Response.Write("<BR>")

                Response.Write("Page User Identity VARIABLE----------------------------------")
                Response.Write("<BR>")
                Response.Write("<br>Page User Identity Name: " & Me.Page.User.Identity.Name.ToString)
                Response.Write("<BR>")
                Response.Write("<br>Page User IsAuthenticated: " & Me.Page.User.Identity.IsAuthenticated.ToString)
                Response.Write("<BR>")
                Response.Write("<br>Page User AuthenticationType: " & Me.Page.User.Identity.AuthenticationType.ToString)

                Response.Write("<DIV>")
                Response.Write("<BR>")
                Response.Write("<BR>")
                Response.Write("<DIV>")
            Catch ex As System.NullReferenceException
                Response.Write("Error")
            Finally
                Response.End()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' ReturnURL is set before the redirect so the license page can send the user back to this
    ''' login page.
    ''' </summary>
    Protected Sub lnkLicense_Click(sender As Object, e As EventArgs) Handles lnkLicense.Click
        Session("ReturnURL") = "../Default.aspx"
        Response.Redirect("Company/frmlicense.aspx", True)
    End Sub

#End Region


End Class

Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Web.HttpContext
Imports System.Web.DataVisualization
Imports TimeLockRegLic
''' <summary>
''' Keeps the start-up routines that fill the ASP.NET session with the mode, product name, version,
''' connection strings and folder paths that later pages read.
''' </summary>
Module mdlStartUp

    ''' <summary>
    ''' Picks host or local mode from the HostMode app setting and sets the version text. In host
    ''' mode it builds the connection from Session("SID") and Session("DBID") and the credentials in
    ''' web.config. Otherwise it reads the server, catalog and credentials from the settings file
    ''' and may redirect to the admin startup page. Both paths end by choosing the product mode and
    ''' the update list URL. In host mode, Session("DBID"), Session("SID") and the MyProductName
    ''' setting must already exist, because ToString on Nothing throws NullReferenceException.
    ''' </summary>
    Public Sub gp_LoadApplicationSettings()
        Dim ls_OptionDataPath As String = ""
        ' A missing HostMode key and a False value give the same local-mode values. CBool accepts
        ' True, False or numeric text and throws InvalidCastException on any other text.
        If System.Configuration.ConfigurationManager.AppSettings("HostMode") IsNot Nothing Then
            If CBool(System.Configuration.ConfigurationManager.AppSettings("HostMode")) Then
                Current.Session("Mode") = "HOST"
                Current.Session("HelpFileLink") = "WebiHelp/archiofficeonline.htm"
                Current.Session("gs_MyProductName") = System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString()
            Else
                Current.Session("Mode") = ""
                Current.Session("HelpFileLink") = "ArchiOffice2016Help/index.htm"
                Current.Session("gs_MyProductName") = "ArchiOffice"
            End If
        Else
            Current.Session("Mode") = ""
            Current.Session("HelpFileLink") = "ArchiOffice2016Help/index.htm"
            Current.Session("gs_MyProductName") = "ArchiOffice"
        End If
        ' Sets Session("gs_SettingPath"). It has to run before any ff_GetSettings call, starting
        ' with the version fallback just below.
        gp_InitializeSettingsFilePath()

        'ArchiOffice Version
        Dim ls_Version As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
            ls_Version = ff_GetSettings("APPSETTINGS", "AppVer", Current.Session("gs_SettingPath"))
        End If
        ls_Version = "Version: " & ls_Version
        Current.Session("ls_Version") = ls_Version
        If Current.Session("Mode") = "HOST" Then
            ' Both the server id and the database id must be non-empty, or host-mode setup is
            ' skipped entirely. Setup still reaches the product-mode code at the end.
            If Current.Session("DBID").ToString().ToUpper() <> "" And Current.Session("SID").ToString().ToUpper() <> "" Then
                ' Only "BQOP" gives the PRO flavor. Every other key, including an empty or missing
                ' one, gives ENT.
                Select Case Current.Session("LicKey")
                    Case "BQOP"
                        gs_ProdFlavor = "PRO"
                    Case "BQOE", "BQOEPlus"
                        gs_ProdFlavor = "ENT"
                    Case Else
                        gs_ProdFlavor = "ENT"
                End Select

                ' Appending "" turns a missing value into "", so an unset user count defaults to
                ' 2000. CShort throws on non-numeric text or on values above 32767.
                If Current.Session("NumOfLicUser") & "" = "" Then
                    gvi_NumOfPaidUsers = 2000
                Else
                    gvi_NumOfPaidUsers = CShort(Current.Session("NumOfLicUser"))
                End If

                ' Runs before the AccountDetail lookup, which casts Session("cnGlobalHost") to a
                ' SqlConnection.
                gp_cnGlobalHost(True)
                'Adding Connection String
                'SQL Server
                Dim dt As DataTable = Nothing
                Dim ls_cmd As String
                ls_cmd = "SELECT adEmail, IsOwner FROM AccountDetail "
                ' The id is wrapped in braces, and single quotes are doubled inside the literal.
                ' For example, ab'c becomes '{ab''c}'.
                ls_cmd += " WHERE adID ='{" & Replace(Current.Session("adID") & "", "'", "''") & "}';"
                dt = gf_GetDataTable(CType(Current.Session("cnGlobalHost"), SqlClient.SqlConnection), ls_cmd, 1, 1000, 1000, True)
                ' Defaults to 0, so an account with no matching row, or a Nothing table, is
                ' treated as a non-owner. In that case adEmail keeps whatever value the session
                ' already held.
                Current.Session("IsOwner") = 0
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Current.Session("adEmail") = dt.Rows(0)("adEmail")
                        Current.Session("IsOwner") = dt.Rows(0)("IsOwner")
                    End If
                End If
                Current.Session("gs_DataProvider") = "SQL"
                Current.Session("gs_ServerName") = Current.Session("SID").ToString()
                Current.Session("gs_InitialCatalog") = Current.Session("DBID").ToString()
                ' Host mode takes its SQL credentials from web.config, while the server and
                ' catalog come from the session ids set earlier.
                Current.Session("gs_saUID") = System.Web.Configuration.WebConfigurationManager.AppSettings("SQLsaUserID").ToString()
                Current.Session("gs_saPWD") = System.Web.Configuration.WebConfigurationManager.AppSettings("SQLsaPassword").ToString()

                Current.Session("gs_ConnectString") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";Password=" & Current.Session("gs_saPWD")
                ' The password-free forms are used for comparison with the live connection and in
                ' trace messages. This keeps the password out of the logs.
                Current.Session("gs_ConnectStringWithoutPassword") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";"

                Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";Password=" & Current.Session("gs_saPWD")
                Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";"
                Dim ls_msg As String = ""
                Dim ls_suggest As String = ""

                If Current.Session("cnGlobal") IsNot Nothing Then
                    ' By default SqlConnection drops the password from ConnectionString once the
                    ' connection is opened. An equal string therefore means the stored connection
                    ' already targets this server, catalog and user, so it is reopened if closed
                    ' rather than replaced.
                    If CType(Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection).ConnectionString = Current.Session("gs_ConnectStringWithoutPassword") Then
                        If CType(Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection).State = ConnectionState.Closed Then
                            Try
                                CType(Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection).Open()
                            Catch ex As Exception
                                ls_msg = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                System.Diagnostics.Trace.TraceError("Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & " - Error Source : " & ex.Source & " - " & ex.ToString())
                                ls_suggest = ""
                                Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_suggest, Current.Session("strAdminPage")))
                                ' Response.End stops the request here, so the user only sees the
                                ' HTML error built by gf_BuildHTMLErrMsg.
                                Current.Response.End()
                            End Try
                        End If
                    Else
                        'Modified for passing user int end of connection string
                        Dim cnGlobal As New System.Data.SqlClient.SqlConnection(Current.Session("gs_ConnectString"))
                        ' The new connection is opened before the old one is closed and replaced.
                        ' If opening fails, the old connection stays in the session.
                        Try
                            cnGlobal.Open()
                            CType(Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection).Close()
                            Current.Session("cnGlobal") = cnGlobal
                        Catch ex As SqlException
                            ls_msg = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            System.Diagnostics.Trace.TraceError("Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & " - Error Source : " & ex.Source & " - " & ex.ToString())
                            ls_suggest = ""
                            Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_suggest, Current.Session("strAdminPage")))
                            Current.Response.End()
                        End Try
                    End If

                Else
                    'Modified for passing user int end of connection string
                    Dim cnGlobal As New System.Data.SqlClient.SqlConnection(Current.Session("gs_ConnectString"))
                    Try
                        cnGlobal.Open()
                        Current.Session("cnGlobal") = cnGlobal
                    Catch ex As SqlException
                        ' A login failure gets a password-specific message and a link to the admin
                        ' page. Response.End stops there, so the generic message below is only
                        ' written for other SqlExceptions.
                        If ex.Message.ToLower.Contains("login failed for user") Then
                            ls_msg = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            System.Diagnostics.Trace.TraceError("Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & " - Error Source : " & ex.Source & " - " & ex.ToString())
                            ls_msg &= "Your database password is incorrect. "
                            ls_suggest = "If you are administrator, please click on below link and open your existing data file."""
                            ls_suggest += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_suggest, Current.Session("strAdminPage")))
                            Current.Response.End()
                        End If
                        ls_msg = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        System.Diagnostics.Trace.TraceError("Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & " - Error Source : " & ex.Source & " - " & ex.ToString())
                        ls_suggest = ""
                        Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_suggest, Current.Session("strAdminPage")))
                        Current.Response.End()
                    Catch ex As Exception
                        ls_msg = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        System.Diagnostics.Trace.TraceError("Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & " - Error Source : " & ex.Source & " - " & ex.ToString())
                        ls_suggest = ""
                        Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_suggest, Current.Session("strAdminPage")))
                        Current.Response.End()
                    End Try
                End If
                ' A missing or empty AOCommandTimeOut gives 30. Non-numeric text makes CInt throw.
                If Not System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut") Is Nothing Then
                    If Not System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut") = "" Then
                        Current.Session("AOCommandTimeOut") = CInt(System.Configuration.ConfigurationManager.AppSettings("AOCommandTimeOut"))
                    Else
                        Current.Session("AOCommandTimeOut") = 30
                    End If
                Else
                    Current.Session("AOCommandTimeOut") = 30
                End If
                Dim aoSQLNative As New SQLNative(Current.Session("gs_ConnectString").ToString(), CInt(Current.Session("AOCommandTimeOut")))

                'Add for new Screens - Start  '
                ls_OptionDataPath = gf_ExecuteQueryScalar("SELECT company_name FROM ol_client;", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
                If ls_OptionDataPath = "" Then
                    Current.Session("gs_Coname") = ""
                    Current.Session("UserCompanyName") = ""
                Else
                    Current.Session("gs_Coname") = ls_OptionDataPath
                    Current.Session("UserCompanyName") = ls_OptionDataPath
                End If
                'Add for new Screens - End  '

                gs_InitializeGlobilization()
                gp_SetCultureSessions()

                gp_InitializeSettingsFilePath()
                ' Copies the ASP.NET session id into Session("ID").
                Current.Session("ID") = Current.Session.SessionID
                Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", Current.Session("gs_SettingPath"))
                ' With no custom path in the settings file, invoices and reports fall back to the
                ' session's InvoicesPath and ReportsPath. Appending "" turns a missing value into
                ' "".
                If Current.Session("CustomInvoiceReportsPath") = "" Then
                    Current.Session("gs_CustomInvoicesPath") = Current.Session("InvoicesPath") & ""
                    Current.Session("gs_CustomReportsPath") = Current.Session("ReportsPath") & ""
                Else
                    Current.Session("gs_CustomInvoicesPath") = Current.Session("CustomInvoiceReportsPath") & ""
                    Current.Session("gs_CustomReportsPath") = Current.Session("CustomInvoiceReportsPath") & ""
                    ' Both custom folders point at the same directory, which is created if it is
                    ' absent. A failure to create it is ignored, and the path is kept anyway.
                    If System.IO.Directory.Exists(Current.Session("CustomInvoiceReportsPath")) = False Then
                        Try
                            System.IO.Directory.CreateDirectory(Current.Session("CustomInvoiceReportsPath"))
                        Catch
                        End Try
                    End If
                End If

                'Code Added for Report Export -Start
                Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode", Current.Session("gs_SettingPath"))
                ' The default is ReportExport\ under the application's physical folder. For
                ' example, C:\site\ becomes C:\site\ReportExport\.
                If Current.Session("gs_ReportExportsPath") = "" Then
                    Current.Session("gs_ReportExportsPath") = Current.Request.PhysicalApplicationPath + "ReportExport\"
                End If

                ' Folder creation errors are swallowed, so export code must cope with a directory
                ' that does not exist.
                If System.IO.Directory.Exists(Current.Session("gs_ReportExportsPath")) = False Then
                    Try
                        System.IO.Directory.CreateDirectory(Current.Session("gs_ReportExportsPath"))
                    Catch
                    End Try
                End If
                'Code Added for Report Export -End
            End If

        Else
            ' An empty setting gives 29. Note that the number is stored as an Integer, while a
            ' configured value is stored as text.
            Current.Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", Current.Session("gs_SettingPath"))
            If Current.Session("NOOFAJAXRECORDS") = "" Then
                Current.Session("NOOFAJAXRECORDS") = 29
            End If

            Dim urlRef As String
            ' Drops the query string and the last path segment. For a request ending in
            ' /app/Pages/Home.aspx?x=1, urlRef ends in /app/Pages.
            Dim ls_RawUrl As String = Current.Request.Url.OriginalString.Split("?"c)(0)
            urlRef = ls_RawUrl.Substring(0, ls_RawUrl.LastIndexOf("/"))

            Dim ls_LoginPage = urlRef + "/Default.aspx"
            ' ReturnURL is the login page beside the current page. ReturnPath is the current
            ' physical folder with backslashes turned into forward slashes. Both values are
            ' escaped for use in the query string.
            Dim ParamStr As String = "ReturnURL=" & Uri.EscapeDataString(ls_LoginPage) & "&ReturnPath=" & Uri.EscapeDataString(Current.Server.MapPath(".").Replace("\", "/"))
            Dim ls_AdminPage As String = urlRef + "/Admin/frmStartupOptions.aspx?" & ParamStr
            Current.Session("strAdminPage") = ls_AdminPage

            Current.Session("BQAppMode") = ff_GetSettings("APPSETTINGS", "BQAPPMODE", Current.Session("gs_SettingPath"))
            If Current.Session("BQAppMode") IsNot Nothing Then
                ' An empty BQAPPMODE, or one containing NEW in any case, sends the user to the
                ' startup options page. Redirect with True ends the request.
                If Current.Session("BQAppMode") = "" Or CStr(Current.Session("BQAppMode")).ToUpper().Contains("NEW") Then

                    Current.Response.Redirect(ls_AdminPage, True)
                End If
            End If
            Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", Current.Session("gs_SettingPath"))
            ' ProdCode and PWD are passed through DoDecrypt before being stored. The other
            ' settings are stored as read.
            Current.Session("ProdCode") = DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", Current.Session("gs_SettingPath")))
            Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", Current.Session("gs_SettingPath"))
            Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", Current.Session("gs_SettingPath"))
            Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", Current.Session("gs_SettingPath"))
            Current.Session("gs_saPWD") = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", Current.Session("gs_SettingPath")))
            Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", Current.Session("gs_SettingPath"))
            ' The SQL provider needs a catalog, so without one the user is sent to the admin page.
            ' Exit Sub is only reached if the redirect does not end the request.
            If Current.Session("gs_InitialCatalog") = "" And Current.Session("gs_DataProvider") = "SQL" Then
                Current.Response.Redirect(Current.Session("strAdminPage"), True)
                Exit Sub
            Else

                ' An existing session connection is reused and opened if closed. Otherwise
                ' gp_cnGlobal(True) is asked to supply one.
                If Not (Current.Session("cnGlobal") Is Nothing) Then
                    If CType(Current.Session("cnGlobal"), SqlClient.SqlConnection).State = ConnectionState.Closed Then
                        CType(Current.Session("cnGlobal"), SqlClient.SqlConnection).Open()
                    End If
                Else
                    gp_cnGlobal(True)
                End If

                Try
                    ' A blank flag becomes 0. Any error, including Trim on a Nothing result, is
                    ' swallowed and leaves gs_SecuredLogin unchanged.
                    ls_OptionDataPath = gf_ExecuteQueryScalar("SELECT flag_secure_login FROM ol_client;", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If ls_OptionDataPath.Trim <> "" Then
                        Current.Session("gs_SecuredLogin") = ls_OptionDataPath
                    Else
                        Current.Session("gs_SecuredLogin") = 0
                    End If
                Catch
                End Try

                Try
                    ' The query names two columns, but the value is read through the scalar
                    ' helper. Any failure stores an empty company name.
                    Dim gs_OwnersName As String = gf_ExecuteQueryScalar("SELECT company_name, ol_client_id FROM ol_client", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    Current.Session("UserCompanyName") = gs_OwnersName
                Catch
                    Current.Session("UserCompanyName") = ""
                End Try

                ' The attachment and log folders are only loaded on the local-mode path. Host mode
                ' leaves these keys untouched.
                Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Current.Session("gs_SettingPath"))
                Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", Current.Session("gs_SettingPath"))

                gs_InitializeGlobilization()
                gp_SetCultureSessions()
                ' Called again with False once the settings are loaded. The True call above only
                ' happens when no connection existed.
                gp_cnGlobal(False)
            End If
        End If

        ' A missing value, an empty value, or ARCHIOFFICE in any case selects the first mode. Any
        ' other text selects the second mode. Both the session and gs_ProductMode receive the same
        ' value.
        Current.Session("ProductMode") = ff_GetSettings("APPSETTINGS", "ProductMode", Current.Session("gs_SettingPath"))
        If Current.Session("ProductMode") IsNot Nothing Then
            If (Current.Session("ProductMode") = "" OrElse CStr(Current.Session("ProductMode")).ToUpper() = "ARCHIOFFICE") Then
                Current.Session("ProductMode") = "ArchiOffice"
                gs_ProductMode = "ArchiOffice"
            Else
                Current.Session("ProductMode") = "EngineerOffice"
                gs_ProductMode = "EngineerOffice"
            End If
        Else
            Current.Session("ProductMode") = "ArchiOffice"
            gs_ProductMode = "ArchiOffice"
        End If
        ' The mode chosen above picks which update list the patch checker reads.
        If gs_ProductMode.ToUpper() = "ENGINEEROFFICE" Then
            gs_PatchUpdateURL = "http://updates.example/UserService/EO2016Updates.txt"
        Else
            gs_PatchUpdateURL = "http://updates.example/UserService/AO2016Updates.txt"
        End If

    End Sub

    ''' <summary>
    ''' Builds the settings file path from the physical folder of the application root, adding
    ''' \Setting\AO2016Setting.ini. It stores the result in Session("gs_SettingPath"), which every
    ''' ff_GetSettings call in this module reads.
    ''' </summary>
    Public Sub gp_InitializeSettingsFilePath()
        Dim ls_Path As String = ""
        ls_Path = Current.Server.MapPath(Current.Request.ApplicationPath) & "\Setting\AO2016Setting.ini"
        Current.Session("gs_SettingPath") = ls_Path


    End Sub

End Module

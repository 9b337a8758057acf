Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports ArchiOffice2016NewDB
Imports System.IO
Imports System.Security.Cryptography

Partial Public Class frmNewdatabase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set by gf_LicKeyCheck60: False only when the time-lock check returns 0, True in every other
    ''' branch.
    ''' </summary>
    Dim gb_InEvalMode As Boolean = True
    ''' <summary>
    ''' Holds the AONewDB instance built by gf_CreateSQLDatabaseUsingScript; page fields are
    ''' recreated on every request, so it lives only for the postback that creates the database.
    ''' </summary>
    Private f_ObjDBCreate As AONewDB = Nothing
    ''' <summary>
    ''' Gets the exception text and stack trace from gf_CreateSQLDatabaseUsingScript, or the error
    ''' string returned by AONewDB, which cmdOK_Click then shows in txtMessage.
    ''' </summary>
    Private f_ErrorMessage As String = Nothing
    Private f_IsDBCreated As Boolean = False

    ''' <summary>
    ''' Runs on every request. The query string and saved settings are read only on the first load.
    ''' The caption, tips, help links and panel layout for the chosen mode are set again on each
    ''' postback, because they depend on Session("DBMode").
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Sends the browser back one history entry; the trailing return false stops the button
        ' from posting back, so no server handler runs for Cancel.
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"


        'Set version numbers
        lblVersion.Text = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        ' Cached so cmdOK_Click can restore the label on postback without reading the assembly
        ' file version again.
        Session.Item("ls_Version") = lblVersion.Text

        Dim ls_Msg As String = ""
        If Not Page.IsPostBack Then
            ' Defaults used when the page is opened with no query string: create a new database on
            ' SQL Server.
            Dim ls_DBMode As String = "NEW"
            Dim ls_DBProviderType As String
            ls_DBProviderType = "SQL"

            ' Any query string at all switches to reading both Mode and DataProviderType from it,
            ' so callers pass both together.
            If Request.QueryString.Count > 0 Then
                ls_DBMode = Request.QueryString("Mode")
                ls_DBProviderType = Request.QueryString("DataProviderType")
            End If
            ' Stored upper-case so the later Select Case and string comparisons on these session
            ' values can match upper-case literals directly.
            Session("DBMode") = ls_DBMode.ToUpper
            Session("DBProviderType") = ls_DBProviderType.ToUpper


            ' Prefills the form from the APPSETTINGS section of the settings file at
            ' Session("gs_SettingPath"); any failure while reading leaves the fields as they are
            ' and is not reported.
            Try
                If Not Session("DBProviderType").ToString.ToUpper = "JET" Then
                    txtSQLServerName.Text = ff_GetSettings("APPSETTINGS", "ServerName", CStr(Session("gs_SettingPath")))
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "InitialCatalog", CStr(Session("gs_SettingPath")))
                    txtSQLUserID.Text = ff_GetSettings("APPSETTINGS", "UID", CStr(Session("gs_SettingPath")))
                    ' The PWD entry is written through DoEncrypt in cmdOK_Click, so it is reversed
                    ' here before being shown.
                    txtSQLPassword.Text = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", CStr(Session("gs_SettingPath"))))
                    Dim ls_Temp As String = ff_GetSettings("APPSETTINGS", "UseWinAuth", CStr(Session("gs_SettingPath")))
                    ' UseWinAuth is written as CInt of the Windows option's Selected flag. False
                    ' becomes 0 and True becomes -1, so "0" or a missing entry means SQL Server
                    ' authentication (item 0) and anything else means Windows authentication (item
                    ' 1).
                    If ls_Temp = "0" OrElse ls_Temp = "" Then
                        chkAuthenticationMode.Items(0).Selected = True

                    Else
                        chkAuthenticationMode.Items(1).Selected = True
                    End If
                End If
            Catch ex As Exception
            End Try
            ' DBMode was stored upper-case above, so this matches for create mode. A new database
            ' starts with an empty name instead of the catalog saved for the current one.
            If Session("DBMode") & "".ToUpper = "NEW" Then
                txtDatabaseName.Text = ""
            End If
        End If


        ' Each mode sets the client-side loading message for the OK button, the captions, the help
        ' topic and which panels show. The top offsets move pnlSQLServer up when the name fields
        ' above it are hidden.
        Select Case Session("DBMode").ToString.ToUpper
            Case "OPENSAMPLE"
                Dim lsImageFunction As String = "Opening Sample database.<BR/>Please wait!<BR/><BR/>"
                ' ShowLoadingImage runs in the browser before the postback, so the wait message
                ' appears while the server does the long copy and attach work.
                cmdOK.OnClientClick = "javascript:ShowLoadingImage('" + lsImageFunction + "');"
                txtMessage.Text = ""
                lblCaption.Text = "Open Sample Database"
                cmdOK.Text = "Open"
                Page.Header.Title = Session("gs_MyProductName") & "- Open Sample Database"

                ' The help page is opened on the client, with Session("ProductMode") passed as the
                ' third argument; return false keeps the link from posting back.
                lnkHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") + "" + "');" & "return false;")
                cmdHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") + "" + "');" & "return false;")

                ls_Msg = "Please enter SQL Server Name and SQL Server system administrator's User ID and Password."
                ' The sample database name is derived on the server from the sample version
                ' setting, so the name and company fields are hidden in this mode.
                lblDBName.Visible = False
                txtDatabaseName.Visible = False
                lblCompanyName.Visible = False
                txtCompanyName.Visible = False
                pnlReportsLocation.Visible = False
                pnlLogFile.Visible = False
                pnlDatabaseName.Style("height") = "33px"
                pnlSQLServer.Style("top") = "85px"

            Case "OPEN"
                Dim lsImageFunction As String = "Opening existing database.<BR/>Please wait!<BR/><BR/>"
                cmdOK.OnClientClick = "javascript:ShowLoadingImage('" + lsImageFunction + "');"
                lblCaption.Text = "Open an existing Database"
                Page.Header.Title = Session("gs_MyProductName") & "- Open an existing Database"
                cmdOK.Text = "Open"
                txtCompanyName.Visible = False
                lblCompanyName.Visible = False

                txtMessage.Text = ""
                ls_Msg = "Please enter your SQL Server Name, Database Name and Login credentials. By default "
                ls_Msg &= "ArchiOffice 2016 SQL Server User ID is <b>AOEOSQL</b> and Password is <b>admin</b>"
                ' Swaps the default product name inside the tip for the current gs_ProductMode, so
                ' one message serves both product modes.
                ls_Msg = ls_Msg.Replace("ArchiOffice", mdlGProc.gs_ProductMode)

                lnkHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") + "" + "');" & "return false;")
                cmdHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") + "" + "');" & "return false;")

                pnlDatabaseName.Visible = True
                lblDBName.Visible = True
                txtDatabaseName.Visible = True
                lblCompanyName.Visible = False
                txtCompanyName.Visible = False
                pnlReportsLocation.Visible = False
                pnlLogFile.Visible = False
                pnlSQLServer.Style("top") = "120px"

            Case "NEW"

                Dim lsImageFunction As String = "New database being created.<BR/>Please wait!<BR/><BR/>"
                cmdOK.OnClientClick = "javascript:ShowLoadingImage('" + lsImageFunction + "');"
                lblCaption.Text = "Create a new database"
                Page.Header.Title = Session("gs_MyProductName") & "- Create a new database"
                cmdOK.Text = "Create"
                txtMessage.Text = ""
                ls_Msg = "Please enter SQL Server Name, Database Name and SQL Server system administrator's User ID and Password."
                txtCompanyName.Enabled = True
                lblCompanyName.Enabled = True
                ' When the company name field loses focus, its text is copied into the database
                ' name field, but only if that field is still empty, so a name the user typed is
                ' kept.
                txtCompanyName.Attributes.Add("onblur", "javascript:if(document.getElementById('txtDatabaseName').value=='') document.getElementById('txtDatabaseName').value=this.value;")
                lnkHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('/New_Company.htm',false,'" + Session("ProductMode") + "" + "');" & "return false;")
                cmdHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('/New_Company.htm',false,'" + Session("ProductMode") + "" + "');" & "return false;")
                pnlReportsLocation.Visible = False
                pnlLogFile.Visible = False
                pnlSQLServer.Style("top") = "120px"

        End Select

        ' Empty when DBMode is none of the three handled modes.
        lblTips.Text = ls_Msg

        ' Only the SQL and MSDE provider types show the server panel here; other types leave it as
        ' the page markup declares it.
        Select Case Session("DBProviderType").ToString.ToUpper
            Case "SQL", "MSDE"
                pnlSQLServer.Visible = True
                ' Item 0 is SQL Server authentication. Login fields are enabled only for it, and
                ' the same rule is applied in chkAuthenticationMode_SelectedIndexChanged when the
                ' choice changes.
                If chkAuthenticationMode.Items(0).Selected Then
                    txtSQLUserID.Enabled = True
                    txtSQLPassword.Enabled = True
                    txtSQLServerName.Enabled = True
                Else
                    txtSQLUserID.Enabled = False
                    txtSQLPassword.Enabled = False
                    txtSQLServerName.Enabled = False
                End If
        End Select


    End Sub

    ''' <summary>
    ''' Registered at PreRender so the attributes are present on every render. Each browse button
    ''' opens folderlist.aspx in a pop-up, with txtBox naming the text box that should get the
    ''' chosen folder.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Select reports files location and change view to show Directories
        cmdBrowseReports.Attributes.Add("onClick", "javascript:" & "var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtReportsLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');" & "Nwnd.focus();")
        cmdBrowseInvoices.Attributes.Add("onClick", "javascript:" & "var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtInvoicesLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');" & "Nwnd.focus();")

    End Sub

    ''' <summary>
    ''' Validates the form for the current mode, then creates, opens or attaches the database and
    ''' confirms it can be reached. Only when lb_Ret is True are the settings file updated, the
    ''' company and user rows ensured, and the user redirected onward. Every validation or
    ''' connection failure exits early with a message in txtMessage.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim lb_Ret As Boolean

        Dim ls_SQLConnectString As String
        Dim ls_SQLServerName As String
        Dim ls_SQLDatabaseName As String
        Dim ls_SQLUserID As String
        Dim ls_SQLPwd As String
        ' Maroon is the default colour for error messages; only the success paths switch the
        ' message to green.
        txtMessage.ForeColor = Drawing.Color.Maroon
        txtMessage.Text = ""
        lblVersion.Text = CStr(Session("ls_Version")) 'Set version numbers

        ls_SQLServerName = txtSQLServerName.Text
        ls_SQLDatabaseName = txtDatabaseName.Text
        ls_SQLUserID = txtSQLUserID.Text
        ls_SQLPwd = txtSQLPassword.Text

        ' Session("DBMode") is already upper-case, so the cases match the stored mode directly.
        Select Case CStr(Session("DBMode") & "".ToString.ToUpper)
            Case "NEW"
                ' Create mode needs a company name because fp_updateCompanyTable writes it into
                ' ol_client later in this handler.
                If txtCompanyName.Text.Trim = "" Then
                    txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                    Exit Sub
                End If
                ' With SQL Server authentication all four values are required; with Windows
                ' authentication only the server and database names are needed.
                If chkAuthenticationMode.Items(0).Selected Then
                    If ls_SQLServerName = "" Or ls_SQLDatabaseName = "" Or ls_SQLUserID = "" Or ls_SQLPwd = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If
                Else
                    If ls_SQLServerName = "" Or ls_SQLDatabaseName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name and Database Name."
                        Exit Sub
                    End If
                End If
                'blank database thru script (for SQL Server Authentication)
                txtMessage.Text = "New database being created.Please wait!"
                Dim ls_DBCreateError As String = ""
                ' Delegates to AONewDB through gf_CreateSQLDatabaseUsingScript; on failure
                ' ls_DBCreateError carries the message shown below.
                lb_Ret = gf_CreateSQLDatabaseUsingScript(True, ls_DBCreateError)

                If lb_Ret Then
                    ' Flag left in session for later pages after a fresh database is created.
                    Session("isFirstTime") = True
                    txtMessage.ForeColor = Drawing.Color.Green
                    txtMessage.Text = "Database created successfully."
                Else
                    lb_Ret = False
                    f_ErrorMessage = ls_DBCreateError
                    txtMessage.Text = "An error occurred while creating a new data base : <br/><br/>" & f_ErrorMessage
                    txtMessage.ForeColor = Drawing.Color.Maroon
                    Exit Sub
                End If

            Case "OPEN"
                ' Item 1 is Windows authentication, so the connection string uses integrated
                ' security and leaves the user and password empty.
                If chkAuthenticationMode.Items(1).Selected Then
                    If ls_SQLServerName = "" Or ls_SQLDatabaseName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name, Database Name."
                        Exit Sub
                    End If
                    ls_SQLConnectString = fp_BuildConnectionString(ls_SQLServerName, ls_SQLDatabaseName, "", "", True, False)
                Else
                    If ls_SQLServerName = "" Or ls_SQLDatabaseName = "" Or ls_SQLUserID = "" Or ls_SQLPwd = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name, Database Name, User ID and Password."
                        Exit Sub
                    End If
                    ls_SQLConnectString = fp_BuildConnectionString(ls_SQLServerName, ls_SQLDatabaseName, ls_SQLUserID, ls_SQLPwd, False, False)
                End If
                Dim cn As SqlClient.SqlConnection
                cn = New SqlClient.SqlConnection(ls_SQLConnectString)
                Try
                    ' Opening the connection proves the server, database and credentials work.
                    ' fp_checkValidDB then inspects the open connection, and any non-empty string
                    ' it returns is treated as a rejection.
                    cn.Open()
                    lb_Ret = True
                    Dim ErrMesg As String = fp_checkValidDB(cn)
                    If ErrMesg <> "" Then
                        txtMessage.Text = ErrMesg
                        lb_Ret = False
                        cn.Close()
                        Exit Sub
                    End If

                Catch myError As SqlException
                    ' SQL errors such as a bad login or an unknown server are shown inline, so the
                    ' user can correct the form and retry.
                    txtMessage.Text = myError.Message & "<BR>Error Code: " & myError.ErrorCode
                    Exit Sub

                Catch Excep As Exception
                    ' Other failures produce a full HTML error page written straight to the
                    ' response. Response.End stops the request, so the page itself is not rendered
                    ' after it.
                    Dim lsErrorMessage As String = "ArchiOffice encountered problem when trying to open your database.<BR><BR>"
                    lsErrorMessage += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"
                    lsErrorMessage += "Error Message:-  " + Excep.Message + "<BR>"
                    lsErrorMessage += "Error Stack Trace :-  " + Excep.StackTrace + "<BR>"
                    lsErrorMessage += "Error Source :-  " + Excep.Source + "<BR><BR><BR>"
                    Dim lsResolveMessage As String = "Please contact ArchiOffice administrator and refer to installation guide section - Security Permission.<BR>"
                    lsResolveMessage = lsResolveMessage.Replace("ArchiOffice", gs_ProductMode)
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsErrorMessage, lsResolveMessage, ""))
                    HttpContext.Current.Response.End()

                    lb_Ret = False
                    Exit Sub

                End Try

                ' Open mode only checks that the database can be reached; the connection is closed
                ' here and the saved settings are written further down.
                If cn.State = ConnectionState.Open Then
                    cn.Close()
                    cn = Nothing
                    lb_Ret = True
                End If

            Case "OPENSAMPLE"
                ' Server name is always required. User ID and password are required unless the
                ' Windows authentication option is selected.
                If ls_SQLServerName = "" Or (Not chkAuthenticationMode.Items(1).Selected And (ls_SQLUserID = "" Or ls_SQLPwd = "")) Then
                    txtMessage.Text = "You need to provide SQL Server Name,User ID and Password."
                    Exit Sub
                End If

                ls_SQLDatabaseName = ""
                ' The sample database name is a product-specific prefix plus the SampleDBVersion
                ' value from the sample version ini file; for example, a version value of 3 gives
                ' a name ending in Datafile2016_3.
                If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                    ls_SQLDatabaseName = "EO2016_Sample_Datafile2016_" & ff_GetSettings("APPSETTINGS", "SampleDBVersion", Server.MapPath("Database_SQLScripts/Sample2016DBVersion.ini"))
                Else
                    ls_SQLDatabaseName = "AO2016_Sample_Datafile2016_" & ff_GetSettings("APPSETTINGS", "SampleDBVersion", Server.MapPath("Database_SQLScripts/Sample2016DBVersion.ini"))
                End If
                Dim cn As SqlClient.SqlConnection = Nothing
                ' Three steps must all succeed in order: copy the sample files to the data folder,
                ' attach them to the server under the derived name, then connect and validate.
                ' Failures in copy or attach have already written their message, so this handler
                ' just exits.
                If ff_CopySampleDatafile(ls_SQLDatabaseName) Then
                    If ff_AttachSQLDatabase(ls_SQLServerName, ls_SQLUserID, ls_SQLPwd, CStr(Session("SampleDBpath")), ls_SQLDatabaseName) Then
                        If Not chkAuthenticationMode.Items(1).Selected Then
                            ' Connects to the newly attached sample database with the same
                            ' credential choice that was validated above.
                            If ls_SQLServerName = "" Or ls_SQLDatabaseName = "" Or ls_SQLUserID = "" Or ls_SQLPwd = "" Then
                                txtMessage.Text = "You need to provide SQL Server Name, Database Name, User ID and Password."
                                Exit Sub
                            End If
                            ls_SQLConnectString = fp_BuildConnectionString(ls_SQLServerName, ls_SQLDatabaseName, ls_SQLUserID, ls_SQLPwd, False, False)
                        Else
                            If ls_SQLServerName = "" Or ls_SQLDatabaseName = "" Then
                                txtMessage.Text = "You need to provide SQL Server Name, Database Name."
                                Exit Sub
                            End If
                            ls_SQLConnectString = fp_BuildConnectionString(ls_SQLServerName, ls_SQLDatabaseName, "", "", True, False)
                        End If
                        Try
                            cn = New SqlClient.SqlConnection(ls_SQLConnectString)
                            cn.Open()
                            lb_Ret = True
                            Dim ErrMesg As String = ""
                            ErrMesg = fp_checkValidDB(cn)
                            If ErrMesg <> "" Then
                                txtMessage.Text = ErrMesg
                                lb_Ret = False
                                cn.Close()
                                Exit Sub
                            End If

                        Catch myError As SqlException
                            txtMessage.ForeColor = Drawing.Color.Maroon
                            txtMessage.Text = myError.Message & "<BR>Error Code: " & myError.ErrorCode
                            lb_Ret = False
                            Exit Sub

                        Catch Excep As Exception
                            Dim lsErrorMessage As String = "ArchiOffice encountered problem when trying to open your database.<BR><BR>"
                            lsErrorMessage += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"
                            lsErrorMessage += "Error Message:-  " + Excep.Message + "<BR>"
                            lsErrorMessage += "Error Stack Trace :-  " + Excep.StackTrace + "<BR>"
                            lsErrorMessage += "Error Source :-  " + Excep.Source + "<BR><BR><BR>"
                            Dim lsResolveMessage As String = "Please contact ArchiOffice administrator and refer to installation guide section - Security Permission.<BR>"
                            lsResolveMessage = lsResolveMessage.Replace("ArchiOffice", gs_ProductMode)
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsErrorMessage, lsResolveMessage, ""))
                            HttpContext.Current.Response.End()

                            lb_Ret = False
                            Exit Sub

                        End Try

                        If cn.State = ConnectionState.Open Then
                            cn.Close()
                            cn = Nothing
                            lb_Ret = True
                        End If

                        txtMessage.ForeColor = Drawing.Color.Green
                        txtMessage.Text = "Sample Opened successfully."
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

        End Select

        ' Fallback path for the settings file when no session value exists, so the writes below
        ' always have a target.
        If Session("gs_SettingPath") Is Nothing Then
            Session("gs_SettingPath") = Server.MapPath(".") & "\Setting\AO2016Setting.ini"
        End If

        'Write ini file entries
        If lb_Ret Then
            ' Each entry is written to the APPSETTINGS section. Page_Load reads ServerName,
            ' InitialCatalog, UID, PWD and UseWinAuth back on the next first load.
            ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "ServerName", ls_SQLServerName, Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "InitialCatalog", ls_SQLDatabaseName, Session("gs_SettingPath"))
            ' The product code is stored encrypted with the same DoEncrypt scheme used for the
            ' password.
            ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("AO2016"), Session("gs_SettingPath"))
            If chkAuthenticationMode.Items(0).Selected = False Then
                ' With Windows authentication, CInt(True) writes -1 and no UID or PWD is saved.
                ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkAuthenticationMode.Items(1).Selected), Session("gs_SettingPath"))
            Else
                ' With SQL Server authentication this writes 0, followed by the login and its
                ' encrypted password.
                ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkAuthenticationMode.Items(1).Selected), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UID", ls_SQLUserID, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(ls_SQLPwd), Session("gs_SettingPath"))
            End If

            'Force to SQL since MDB is deprecated
            Session("gs_DataProvider") = "SQL"

            'Refresh ADO connection
            gp_cnGlobal(True)

            ' The typed company name is copied to the session only in create and sample modes.
            ' fp_updateCompanyTable falls back to this value when the stored company name is
            ' empty.
            If (Session("DBMode") = "NEW" Or Session("DBMode") = "OPENSAMPLE") AndAlso txtCompanyName.Text.Trim() <> "" Then
                Session("gs_CoName") = txtCompanyName.Text.Trim()
            End If

            ' The setup steps that follow run as the built-in ADMIN user.
            Session("gs_UserID") = "ADMIN"
            ' Called with True before fp_updateCompanyTable and gp_GetCompanyInfo, which both
            ' query through Session("cnGlobal"); it is called with False afterwards.
            gp_cnGlobal(True)


            ' Must run before gp_GetCompanyInfo, so a newly created database already has an
            ' ol_client row whose name can be read back.
            fp_updateCompanyTable()
            '---- Update gs_CoName variable with company name here. ----
            gp_GetCompanyInfo()

            Session("ID") = Session.SessionID
            Session("gb_SecurityOn") = False

            ' Sample mode keeps the connection available for the preferences query below and
            ' releases it there instead.
            If Session("DBMode") & "".ToUpper <> "OPENSAMPLE" Then
                gp_cnGlobal(False)
            End If

            Select Case Session("DBMode") & "".ToUpper
                Case "NEW"
                    ' The second argument ends the current response after the redirect, so nothing
                    ' later in this handler runs.
                    Response.Redirect("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=new", True)
                Case "OPEN"
                    Response.Redirect("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open", True)
                Case "OPENSAMPLE"
                    Dim lds_SampleDB As DataRowCollection = Nothing

                    ' The sample counts as ready only when a preferences row exists and both
                    ' Windows document paths are non-null and non-empty; otherwise the user is
                    ' sent to finish the settings.
                    lds_SampleDB = mdlGProc.gf_GetDataRows("SELECT doc_storage_path_win, doc_link_path_win FROM preferences;")
                    Dim blnPrefsSet As Boolean = True
                    If Not lds_SampleDB Is Nothing Then
                        If lds_SampleDB.Count > 0 Then
                            If lds_SampleDB(0)("doc_storage_path_win") Is DBNull.Value OrElse lds_SampleDB(0)("doc_storage_path_win") = "" Then
                                blnPrefsSet = False
                            End If

                            If lds_SampleDB(0)("doc_link_path_win") Is DBNull.Value OrElse lds_SampleDB(0)("doc_link_path_win") = "" Then
                                blnPrefsSet = False
                            End If
                        Else
                            blnPrefsSet = False
                        End If
                    Else
                        blnPrefsSet = False
                    End If


                    gp_cnGlobal(False)

                    If Not blnPrefsSet Then
                        Response.Redirect("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=opensample", True)
                    End If
                    Dim lsReturnURL As String = CStr(Session("strRequestReturnURL") & "")

                    ' A non-empty return URL is trimmed back to its last slash, and a client
                    ' startup call to fp_Redirect is registered for when the page renders.
                    If lsReturnURL.Length > 0 Then
                        lsReturnURL = lsReturnURL.Substring(0, lsReturnURL.LastIndexOf("/"))
                        ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "fp_Redirect()", True)
                    End If

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Reads company_name from ol_client over Session("cnGlobal") into Session("gs_CoName"). An
    ''' empty result stores an empty name, and any exception leaves the previous session value
    ''' unchanged.
    ''' </summary>
    Sub gp_GetCompanyInfo()
        Try
            Dim ls_CompanyName As String
            ls_CompanyName = ""

            ls_CompanyName = gf_ExecuteQueryScalar("SELECT company_name FROM ol_client;", CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection))

            If ls_CompanyName = "" Then
                Session.Item("gs_CoName") = ""
            Else
                Session.Item("gs_CoName") = ls_CompanyName
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ensures a new or attached database has its basic rows. If ol_client is empty, it inserts a
    ''' company row with a new GUID id, the cleaned company name, ol_client_id 1 and an eo_version
    ''' of 1 or 0 by product mode. If user_table is empty, it inserts a default active, licensed
    ''' Admin user. Only when neither insert happened is the existing company row updated.
    ''' </summary>
    Sub fp_updateCompanyTable()
        Dim ls_SQLStatement As String = ""
        Dim ls_companyId As String = ""
        Dim ls_companyName As String = ""
        Dim li_olClientID As Integer
        Dim lb_recordInserted As Boolean = False

        ' COUNT returns a number even for an empty table, so Integer.Parse gets a value such as
        ' "0" for a freshly created database.
        If Integer.Parse(gf_ExecuteQueryScalar("SELECT COUNT(id) FROM ol_client;", CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection))) = 0 Then
            ls_SQLStatement = "INSERT INTO ol_client (id, company_name, ol_client_id ,eo_version)"
            ' The company name goes through gf_CleanString before it is placed inside the quoted
            ' SQL literal.
            ls_SQLStatement = ls_SQLStatement & " VALUES('" & System.Guid.NewGuid.ToString & "' , '" & gf_CleanString(txtCompanyName.Text.Trim()) & "', 1 , '" & If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", 1, 0) & "');"
            gf_ExecuteQuery(CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection), ls_SQLStatement)
            lb_recordInserted = True
        End If

        If Integer.Parse(gf_ExecuteQueryScalar("SELECT COUNT(user_id) FROM user_table;", CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection))) = 0 Then
            ls_SQLStatement = "INSERT INTO user_table (user_id, user_logon,user_password,is_active, status, is_licensed, ol_client_id )"
            ls_SQLStatement = ls_SQLStatement & " VALUES('" & System.Guid.NewGuid.ToString & "' , 'Admin','Admin',1, 'Active', 1, 1 );"
            gf_ExecuteQuery(CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection), ls_SQLStatement)
            lb_recordInserted = True
        End If

        ' When either insert ran, the update below is skipped, even if the other table already had
        ' rows.
        If Not lb_recordInserted Then
            Dim lds_CoName As DataRowCollection = Nothing
            lds_CoName = gf_GetDataRows("SELECT id, company_name, ol_client_id FROM ol_client;")
            If Not lds_CoName Is Nothing Then
                If lds_CoName.Count > 0 Then
                    If Not lds_CoName(0)("id") Is DBNull.Value Then
                        ls_companyId = lds_CoName(0)("id").ToString
                    End If

                    ' Keeps a stored non-empty company name; otherwise falls back to
                    ' Session("gs_CoName"), which is empty when the session has no name.
                    If Not lds_CoName(0)("company_name") Is DBNull.Value AndAlso lds_CoName(0)("company_name") <> "" Then
                        ls_companyName = lds_CoName(0)("company_name").ToString
                    Else
                        ls_companyName = Session("gs_CoName") & ""
                    End If

                    ' A null ol_client_id is rewritten as 1, the same value the insert above uses.
                    If Not lds_CoName(0)("ol_client_id") Is DBNull.Value Then
                        li_olClientID = CInt(lds_CoName(0)("ol_client_id"))
                    Else
                        li_olClientID = 1
                    End If


                    ls_SQLStatement = "UPDATE ol_client "
                    ls_SQLStatement = ls_SQLStatement & "SET company_name = '" & gf_CleanString(ls_companyName) & "' ,"
                    ls_SQLStatement = ls_SQLStatement & " ol_client_id = " & li_olClientID & ", "
                    ls_SQLStatement = ls_SQLStatement & " eo_version = " & If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", 1, 0) & " "

                    ' Only the first row returned is used, and the update targets that row by its
                    ' id.
                    ls_SQLStatement = ls_SQLStatement + " WHERE id = '" & ls_companyId & "';"
                    gf_ExecuteQuery(CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection), ls_SQLStatement)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 for time-lock results 0, 999 and 1000 and passes any other time-lock code straight
    ''' through. It sets gb_InEvalMode and may change the product fields held in TimeLockRegLic.
    ''' </summary>
    Public Function gf_LicKeyCheck60(ByRef pCN As SqlClient.SqlConnection) As Integer
        Dim li_SerNum As Integer
        Dim li_TimeLockCheck As Integer
        If CStr(Session.Item("gs_CoName")) <> "" Then
            li_SerNum = TimeLockRegLic.gf_CheckLicensing(pCN, CStr(Session.Item("gs_CoName")), "AO2016", "ArchiOffice2016", "2016V170")
            li_TimeLockCheck = TimeLockRegLic.gf_CheckTimeLock(CStr(Session.Item("gs_CoName")), "AO2016", "ArchiOffice2016", "2016V170")
        Else
            ' With an empty company name, li_TimeLockCheck keeps its default of 0, so the Case 0
            ' branch below still runs.
            gb_InEvalMode = True
            gf_LicKeyCheck60 = 0
        End If


        'if a keycode has been registered now, use the below code to validate it and
        'overwrite the variables above

        Select Case li_TimeLockCheck
            Case 0
                ' A zero time-lock result re-checks licensing with TimeLockRegLic.gs_ProdCode and
                ' leaves evaluation mode.
                li_SerNum = TimeLockRegLic.gf_CheckLicensing(pCN, CStr(Session.Item("gs_CoName")), TimeLockRegLic.gs_ProdCode, "ArchiOffice2016", "2016V170")
                gb_InEvalMode = False
                gf_LicKeyCheck60 = 0
            Case 999 'test version has exceeded date limit
                ' A paid-user count of 0 is raised to 5 before evaluation mode is kept.
                If TimeLockRegLic.gvi_NumOfPaidUsers = 0 Then
                    TimeLockRegLic.gvi_NumOfPaidUsers = 5
                End If

                ' li_SerNum is treated as a Boolean: any non-zero result from gf_CheckLicensing
                ' sets the product flavour, code and name fields.
                If li_SerNum Then
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdCode = "AO2016"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice Enterprise"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice2016"
                End If

                gb_InEvalMode = True
                gf_LicKeyCheck60 = 0
            Case 1000 'test version has exceeded no of users limit
                If TimeLockRegLic.gvi_NumOfPaidUsers = 0 Then
                    TimeLockRegLic.gvi_NumOfPaidUsers = 5
                End If

                If li_SerNum Then
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdCode = "AO2016"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice Enterprise"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice2016"
                End If

                gb_InEvalMode = True
                gf_LicKeyCheck60 = 0
            Case Else
                gb_InEvalMode = True
                gf_LicKeyCheck60 = li_TimeLockCheck
        End Select


    End Function

    ''' <summary>
    ''' Symmetric character cipher. Each output byte is the input code plus the previous output
    ''' byte, taken Mod 255, then XORed with the next key character; the key index cycles 1 to
    ''' Key_len. Encryption starts from a random seed written as the first hex word, and decryption
    ''' reads two hex digits at a time. doReverseCheck is not consulted here.
    ''' </summary>
    Public Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object

        Dim Res As String = String.Empty
        Dim Tmp As String = String.Empty
        Dim i As Short = Nothing
        Dim Asc1 As Short
        Dim Asc2 As Short
        Dim N As Short
        Dim Key_len As Short
        Dim a As Short

        Key_len = CShort(Key.Length) 'Set key length
        If Action = "E" Then 'If you want to encrypt data
            Randomize() 'Randomize string
            ' The random first byte means the same input usually encrypts to a different string
            ' each call; it is also the chaining value for the first character.
            Asc2 = CShort(Rnd() * 10000 Mod 255 + 1)
            Res = Hex(Asc2) 'Write 1st hex word
            For a = 1 To Len(Src)
                ' For example, with a seed of 16 and an input character code of 65, this gives (65
                ' + 16) Mod 255 = 81 before the key XOR; 81 then becomes the chaining value for
                ' the next character.
                Asc1 = (Asc(Mid(Src, a, 1)) + Asc2) Mod 255
                If i < Key_len Then
                    i = CShort(i + 1)
                Else
                    i = 1
                End If
                ' The key index wraps to 1 after reaching Key_len, so a source longer than the key
                ' reuses the key from its start.
                Asc1 = Asc1 Xor Asc(Mid(Key, i, 1))
                ' Hex writes values below 16 as a single digit while decryption reads fixed
                ' two-digit pairs, so the output of one seed may not decode exactly. DoEncrypt
                ' therefore tests each result and retries.
                Res = Res & Hex(Asc1)
                Asc2 = Asc1
            Next a
        Else ' or Decrypt
            ' The first two hex digits restore the seed that encryption wrote first.
            Asc2 = CShort(Val("&H" & Left(Src, 2)))
            For a = 3 To Len(Src) Step 2
                Asc1 = CShort(Val("&H" & Trim(Mid(Src, a, 2))))
                If i < Key_len Then
                    i = CShort(i + 1)
                Else
                    i = 1
                End If
                N = CShort(Asc1 Xor Asc(Mid(Key, i, 1))) 'XOR With Key
                ' Reverses the Mod 255 addition. For example, N = 10 and Asc2 = 20 gives 255 + 10
                ' - 20 = 245, while N = 30 and Asc2 = 20 gives 10.
                If N <= Asc2 Then
                    N = CShort(255 + N - Asc2)
                Else
                    N = CShort(N - Asc2)
                End If
                Res = Res & Chr(N)
                Asc2 = Asc1
            Next a
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Encrypts with a fixed key and a random seed, strips NUL characters, and keeps the first
    ''' result that decrypts back to the input. It makes up to 101 attempts; if none round-trips,
    ''' the last attempt is returned anyway. Nothing is treated as an empty string.
    ''' </summary>
    Function DoEncrypt(ByVal StringPassed As String) As String

        'This is a temp fix to prevent errors in encryption
        If StringPassed Is Nothing Then StringPassed = ""

        Dim lsString As String = ""
        Dim lnCounter As Integer = 0
        Do
            lsString = gf_crypt("E", "BRINOMEX", StringPassed)
            lsString = lsString.Replace(Chr(0), "")

            'Test if the reverse is true
            If CStr(gf_crypt("D", "BRINOMEX", lsString)).Replace(Chr(0), "") = StringPassed Then
                Exit Do
            End If
            lnCounter = lnCounter + 1
        Loop While (lnCounter <= 100)

        Return lsString

    End Function

    ''' <summary>
    ''' Decrypts, then checks that encrypting and decrypting the result gives it back, repeating up
    ''' to 101 times. Because the decrypt step has no randomness, each pass yields the same
    ''' plaintext, and that plaintext is returned either way.
    ''' </summary>
    Function DoDecrypt(ByVal StringPassed As String) As String

        'This is a temp fix to prevent errors in encryption
        If StringPassed Is Nothing Then StringPassed = ""

        Dim strEncString As String = ""
        Dim strDecString As String = ""
        Dim lnCounter As Integer = 0
        Do
            strDecString = gf_crypt("D", "BRINOMEX", StringPassed)
            strDecString = strDecString.Replace(Chr(0), "")

            strEncString = gf_crypt("E", "BRINOMEX", strDecString)
            strEncString = strEncString.Replace(Chr(0), "")

            'Test if the reverse is true
            If strDecString = gf_crypt("D", "BRINOMEX", strEncString) Then
                Exit Do
            End If
            lnCounter = lnCounter + 1
        Loop While (lnCounter <= 100)

        Return strDecString

    End Function

    ''' <summary>
    ''' Copies the form values into a new AONewDB, pointing it at the table-creation script and the
    ''' master template under Database_SQLScripts, and lets gf_CreateDatabase do the work. Its
    ''' success flag is returned, and its error text comes back through pCreateDBErrorMsg. pBlankDB
    ''' is not read here.
    ''' </summary>
    Private Function gf_CreateSQLDatabaseUsingScript(ByVal pBlankDB As Boolean, ByRef pCreateDBErrorMsg As String) As Boolean
        'This function have validation created to handle login which are specific to SQL Server Authentication
        Try
            f_ErrorMessage = ""

            f_ObjDBCreate = New AONewDB()
            f_ObjDBCreate.gs_ServerName = txtSQLServerName.Text.Trim()
            f_ObjDBCreate.gs_UserName = txtSQLUserID.Text.Trim()
            f_ObjDBCreate.gs_Password = txtSQLPassword.Text.Trim()
            f_ObjDBCreate.gs_DatabaseName = txtDatabaseName.Text.Trim()
            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                ' Only the non-default product mode clears gb_IsAppModeAO; otherwise the AONewDB
                ' default is kept.
                f_ObjDBCreate.gb_IsAppModeAO = False
            End If
            f_ObjDBCreate.gs_ScriptPath = Server.MapPath("Database_SQLScripts/AO2016_CreateTables.sql")
            f_ObjDBCreate.gs_MasterDBPath = Server.MapPath("Database_SQLScripts/MasterDB.cdb")
            ' Item 1 is Windows authentication; the typed user name and password are still passed
            ' to AONewDB either way.
            If chkAuthenticationMode.Items(1).Selected Then
                f_ObjDBCreate.gb_WindowsAuthentication = True
            Else
                f_ObjDBCreate.gb_WindowsAuthentication = False
            End If

            If f_ObjDBCreate.gf_CreateDatabase(pCreateDBErrorMsg) Then
                gf_CreateSQLDatabaseUsingScript = True
            Else
                gf_CreateSQLDatabaseUsingScript = False
            End If

        Catch Excep As Exception
            ' An exception becomes a False return, with the message in pCreateDBErrorMsg and the
            ' stack trace kept in f_ErrorMessage.
            f_ErrorMessage = Excep.Message & "<BR>" & Excep.StackTrace
            pCreateDBErrorMsg = Excep.Message
            gf_CreateSQLDatabaseUsingScript = False
        End Try
    End Function

    ''' <summary>
    ''' Places the packaged sample .mdf and its _log.ldf in a product-specific data folder on the
    ''' web application's drive, naming both after pstrSampleDataFileName. An existing .mdf there is
    ''' left as it is and the copy is skipped. Permissions are applied and the .mdf path is stored
    ''' in Session("SampleDBpath") for ff_AttachSQLDatabase. The return value is False only when the
    ''' source file is missing or a copy throws.
    ''' </summary>
    Private Function ff_CopySampleDatafile(ByVal pstrSampleDataFileName As String) As Boolean
        Dim SampleDataFileName As String = String.Empty
        Dim sSampleDataTempFileNamePath As String = String.Empty
        Dim sDestinationFilePath As String = String.Empty
        Dim blnIsSuccess As Boolean = True

        SampleDataFileName = pstrSampleDataFileName
        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            ' The drive is taken from the application path up to and including its colon; for
            ' example, C:\inetpub\wwwroot\app gives C:, so the target becomes C:\<product data
            ' folder>\2016\<name>.mdf.
            sDestinationFilePath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\EngineerOfficeData\2016\" + SampleDataFileName & ".mdf"
        Else
            sDestinationFilePath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\ArchiOfficeData\2016\" + SampleDataFileName & ".mdf"
        End If
        sSampleDataTempFileNamePath = Server.MapPath("Database_SQLScripts/AOEO2016_Sample_Datafile2016.mdf")
        Dim oFileInfo As New System.IO.FileInfo(sDestinationFilePath)

        ' An .mdf already at the target skips all copying, so reopening the same sample version
        ' reuses the existing files.
        If Not oFileInfo.Exists Then
            ' Folder creation and permission errors are swallowed here. The target folder is
            ' checked again below before the copy.
            If Not System.IO.Directory.Exists(oFileInfo.DirectoryName) Then
                Try
                    Directory.CreateDirectory(oFileInfo.DirectoryName)
                    Dim ls_Path As String = oFileInfo.DirectoryName
                    Try
                        gp_ApplyFolderPermission(New DirectoryInfo(ls_Path))
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
            End If

            ' Define the path and file name
            Dim sFileName As String = sSampleDataTempFileNamePath
            Dim sDestinationTargetFolderPath As String

            If System.IO.File.Exists(sFileName) Then

                sDestinationTargetFolderPath = oFileInfo.DirectoryName

                ' Check to see if the target folder exists.
                If Not System.IO.Directory.Exists(sDestinationTargetFolderPath) Then

                    ' If not, create it.
                    Try
                        Directory.CreateDirectory(sDestinationTargetFolderPath)
                    Catch ex As Exception

                    End Try

                End If
                Try
                    gp_ApplyFolderPermission(New DirectoryInfo(sDestinationTargetFolderPath))
                Catch ex As Exception

                End Try

                'Copy MDF file
                Try
                    ' File.Copy does not overwrite. The pause and the FileIsBusy check give the
                    ' copied file time to be released before SQL Server attaches it; a busy file
                    ' only sets a message and does not count as a failure.
                    System.IO.File.Copy(sFileName, sDestinationTargetFolderPath & "\" & SampleDataFileName & ".mdf")
                    'it takes more time to copy the file and wait for release
                    System.Threading.Thread.Sleep(6000)
                    Dim sErrorMessage As String = ""
                    If mdlGProc.FileIsBusy(sDestinationTargetFolderPath & "\" & SampleDataFileName & ".mdf", sErrorMessage) Then
                        txtMessage.ForeColor = System.Drawing.Color.Maroon
                        txtMessage.Text = sErrorMessage
                    End If
                Catch ex As Exception
                    txtMessage.Text = ex.Message
                    blnIsSuccess = False
                End Try

                'Copy LDF file
                Try
                    ' The log file name is derived by replacing .mdf with _log.ldf in the packaged
                    ' path, and the same suffix is used for the target; ff_AttachSQLDatabase
                    ' derives it the same way.
                    System.IO.File.Copy(sFileName.Replace(".mdf", "_log.ldf"), sDestinationTargetFolderPath & "\" & SampleDataFileName & "_log.ldf")
                    System.Threading.Thread.Sleep(6000)
                    Dim sErrorMessage As String = ""
                    If mdlGProc.FileIsBusy(sDestinationTargetFolderPath & "\" & SampleDataFileName & "_log.ldf", sErrorMessage) Then
                        txtMessage.ForeColor = System.Drawing.Color.Maroon
                        txtMessage.Text = sErrorMessage
                    End If
                Catch ex As Exception
                    txtMessage.Text = ex.Message
                    blnIsSuccess = False
                End Try

            Else
                txtMessage.ForeColor = System.Drawing.Color.Maroon
                txtMessage.Text = "Installed Sample Data file could not be located."
                blnIsSuccess = False
            End If
        End If

        ' Runs even when the copy was skipped or failed, so an existing file also gets the
        ' folder's file permissions.
        gp_ApplyFolderFilePermission(sDestinationFilePath)

        ' Set on every path, including failure; cmdOK_Click reads it only after this method
        ' returns True.
        Session("SampleDBpath") = sDestinationFilePath

        Return blnIsSuccess

    End Function

    ''' <summary>
    ''' Connects to the server without a database name, so the login's default database is used. It
    ''' then issues CREATE DATABASE ... FOR ATTACH on the copied .mdf and its _log.ldf. Any failure,
    ''' including an already existing database of that name, is shown in txtMessage and returns
    ''' False.
    ''' </summary>
    Private Function ff_AttachSQLDatabase(ByVal pstrServerName As String, ByVal pstrUserID As String, ByVal pstrUserPWD As String, ByVal pstrSampleDataFilePathAndName As String, ByVal pstrSampleDBName As String) As Boolean
        Dim blnIsSuccess As Boolean = True
        'This function have validation created to handle login which are specific to SQL Server Authentication
        'Setup the CONNECTION string
        Try
            Dim pstrConnection As String = ""
            Dim pstrAttach As String = ""
            If chkAuthenticationMode.Items(0).Selected Then
                ' Persist Security Info is True only for the SQL Server login, so the password
                ' stays readable in the connection string after it is opened.
                pstrConnection = fp_BuildConnectionString(pstrServerName, "", pstrUserID, pstrUserPWD, False, True)
            Else
                pstrConnection = fp_BuildConnectionString(pstrServerName, "", "", "", True, False)
            End If
            ' Closing brackets in the name are doubled for the bracketed identifier; for example,
            ' a]b becomes [a]]b]. Single quotes in the paths are likewise doubled inside the N''
            ' literals.
            pstrAttach = "CREATE DATABASE [" & pstrSampleDBName.Replace("]", "]]") & "] ON "
            pstrAttach = pstrAttach & "( FILENAME = N'" & pstrSampleDataFilePathAndName.Replace("'", "''") & "' ), "
            Dim ls_LogFileName As String = pstrSampleDataFilePathAndName.Replace(".mdf", "_log.ldf")
            pstrAttach = pstrAttach & " ( FILENAME = N'" & ls_LogFileName.Replace("'", "''") & "' )"
            pstrAttach = pstrAttach & "FOR ATTACH;"

            Dim objSqlConnStringBuilder As New SqlConnectionStringBuilder(pstrConnection)

            Using nconn As SqlConnection = New SqlConnection(objSqlConnStringBuilder.ConnectionString)
                nconn.Open()

                Try
                    ' Run on the session's global connection before the attach; any failure here
                    ' is ignored and the attach still goes ahead.
                    gf_CreateSQLAccounts(CType(Session.Item("cnGlobal"), System.Data.SqlClient.SqlConnection))
                Catch ex As Exception

                End Try

                If nconn.State = ConnectionState.Open Then
                    Using nCmd As SqlCommand = New SqlCommand()
                        nCmd.CommandText = pstrAttach
                        nCmd.Connection = nconn
                        ' The Using blocks dispose both the command and the connection whether or
                        ' not the attach throws.
                        nCmd.ExecuteNonQuery()
                    End Using
                End If
            End Using
        Catch ex As Exception
            txtMessage.ForeColor = Drawing.Color.Maroon
            txtMessage.Text = ex.Message & "<br>" & "Error thrown by ff_AttachSQLDatabase()"
            blnIsSuccess = False
        End Try

        Return blnIsSuccess

    End Function

    ''' <summary>
    ''' Builds a SqlClient connection string. An empty database name leaves Initial Catalog unset,
    ''' so the login's default database is used. pUseWinAuth chooses integrated security instead of
    ''' user ID and password, in which case the passed credentials are ignored.
    ''' </summary>
    Private Function fp_BuildConnectionString(ByVal pServerName As String, ByVal pDatabaseName As String, ByVal pUserID As String, ByVal pPassword As String, ByVal pUseWinAuth As Boolean, ByVal pPersistSecurityInfo As Boolean) As String
        Dim lo_Builder As New SqlConnectionStringBuilder()
        lo_Builder.DataSource = pServerName
        If pDatabaseName <> "" Then
            lo_Builder.InitialCatalog = pDatabaseName
        End If
        If pUseWinAuth Then
            lo_Builder.IntegratedSecurity = True
        Else
            lo_Builder.UserID = pUserID
            lo_Builder.Password = pPassword
        End If
        lo_Builder.PersistSecurityInfo = pPersistSecurityInfo
        Return lo_Builder.ConnectionString
    End Function

    ''' <summary>
    ''' Fires when the authentication choice changes. Item 0 (SQL Server login) enables the server,
    ''' user and password fields; item 1 (Windows) disables all three, the same rule Page_Load
    ''' applies.
    ''' </summary>
    Protected Sub chkAuthenticationMode_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles chkAuthenticationMode.SelectedIndexChanged

        If chkAuthenticationMode.Items(0).Selected Then
            txtSQLUserID.Enabled = True
            txtSQLPassword.Enabled = True
            txtSQLServerName.Enabled = True
        Else
            txtSQLUserID.Enabled = False
            txtSQLPassword.Enabled = False
            txtSQLServerName.Enabled = False
        End If

    End Sub

End Class

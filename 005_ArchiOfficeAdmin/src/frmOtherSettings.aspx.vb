Imports ArchiOffice2016NewDB.TimeLockRegLic
Imports System.Security.Permissions
Imports System.Management
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
''' <summary>
''' Page where the stored template folder, project-contact document folder and legacy invoice folder
''' are shown, checked and saved back to the database.
''' </summary>
Public Class frmOtherSettings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Work runs only on the first request. On postback the text boxes keep what the user typed,
    ''' and cmdSave_Click reads those values.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Page_PreRender runs after Load and sets cmdCancel.OnClientClick again to window.close,
        ' so the go-back handler set here is never the one that gets rendered.
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"
        lblVersion.Text = Session("ls_Version")
        Dim lfileToMapTo As String = String.Empty
        Dim lPreview As String = String.Empty
        Dim lMode As String = String.Empty

        If IsPostBack = False Then

            Dim lSetPath As String
            ' A settings path already in the session wins. Otherwise one is taken from the query
            ' string, but only when the caller is the Preferences page.
            If Session("gs_SettingPath") Is Nothing Then
                If Not Request.QueryString("sfromPage") Is Nothing AndAlso Request.QueryString("sfromPage") = "Preferences" Then
                    If Not Request.QueryString("SettingPath") Is Nothing Then
                        ' The INI file name is appended directly to the query value, so the caller
                        ' must end it with a separator. For example "C:\Data\" gives
                        ' "C:\Data\AO2016Setting.ini".
                        lSetPath = Request.QueryString("SettingPath") & "AO2016Setting.ini"
                        Session("gs_SettingPath") = lSetPath
                        Try
                            ' Any exception from applying the permission is caught and ignored, so
                            ' a permission failure does not stop the page from loading.
                            gp_ApplyFolderPermission(New System.IO.DirectoryInfo(lSetPath))
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
            '============================================= checking productmode =============================================
            HttpContext.Current.Session("ProductMode") = ff_GetSettings("APPSETTINGS", "ProductMode", HttpContext.Current.Session("gs_SettingPath"))
            ' Product mode rule: a missing or empty value, or the default name in any letter case,
            ' becomes the default mode. Any other value becomes the alternate mode. Both the
            ' session value and gs_ProductMode are set, and the other methods here read
            ' gs_ProductMode.
            If Not HttpContext.Current.Session("ProductMode") Is Nothing Then
                If HttpContext.Current.Session("ProductMode") = "" OrElse CStr(HttpContext.Current.Session("ProductMode")).ToUpper = "ARCHIOFFICE" Then
                    HttpContext.Current.Session("ProductMode") = "ArchiOffice"
                    gs_ProductMode = "ArchiOffice"
                Else
                    HttpContext.Current.Session("ProductMode") = "EngineerOffice"
                    gs_ProductMode = "EngineerOffice"
                End If
            Else
                HttpContext.Current.Session("ProductMode") = "ArchiOffice"
                gs_ProductMode = "ArchiOffice"
            End If

            '============================================= End checking productmode =============================================
            If Session("cnGlobal") Is Nothing OrElse CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State <> ConnectionState.Open Then
                gp_cnGlobal(True)
            End If
            If Not Request.QueryString("sfromPage") Is Nothing AndAlso Request.QueryString("sfromPage") = "Preferences" Then
                lMode = Request.QueryString("Mode")

                ' Only the SavePrefDocPaths mode from Preferences loads the stored paths, and it
                ' does so by using the "open" branch.
                If lMode = "SavePrefDocPaths" Then
                    fp_GetSetPaths("open")
                End If
            End If

            ' If a request carries both sfromPage and requestfrom, this call runs second and its
            ' text box values replace the earlier ones. Modes other than "new", "open" and
            ' "opensample" leave the boxes as they are.
            If Not Request.QueryString("requestfrom") Is Nothing AndAlso (Request.QueryString("requestfrom").ToLower = "frmnewdatabase") Then
                lMode = If(Not Request.QueryString("mode") Is Nothing, Request.QueryString("mode").ToLower, "")
                fp_GetSetPaths(lMode)
            End If

            fp_AddControlAttributes()

        End If

    End Sub

    Private Sub fp_AddControlAttributes()
        ' The third argument to DisplayHelp is the product mode with a space in front of it,
        ' inside single quotes.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Preferences_-_Document_-_Path_Browse.htm',false,' " + HttpContext.Current.Session("ProductMode") & "".Trim() + "');return false;")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Preferences_-_Document_-_Path_Browse.htm',false,' " + HttpContext.Current.Session("ProductMode") & "".Trim() + "');return false;")
    End Sub
    ''' <summary>
    ''' This runs on every request, postbacks included. Each browse button opens folderlist.aspx,
    ''' and its txtBox parameter names the text box that the chosen folder is written back into.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        cmdBrowseTemplateLocation.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtTemplateLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseDocLocationPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtProjContactLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseLegacyInvoicesLocPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtLegacyInvoicesLoc&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdCancel.OnClientClick = "javascript:window.close(); return false;"
        ' The tip text is written with the default product name, so that name is swapped out only
        ' in the alternate mode.
        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            lblPathTip.Text = lblPathTip.Text.Replace("ArchiOffice", gs_ProductMode)
        End If
    End Sub

    ''' <summary>
    ''' Builds a default root on the drive of the page's physical folder, then fills the three path
    ''' boxes according to pDBMode.
    ''' </summary>
    Private Sub fp_GetSetPaths(ByVal pDBMode As String)
        Dim ls_FilePath As String = ""
        Dim ls_ProjSample As String = ""
        Dim ls_Server As String = ""
        Dim ls_Reg As String = ""
        Dim lsql As String
        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            ' Example: MapPath(".") = "D:\inetpub\site" gives IndexOf(":") = 1, so Substring(0, 2)
            ' = "D:". The path is then "D:/<product>Data/2016", which Replace turns into
            ' backslashes. With no colon in the path, Substring(0, 0) is "", and the path starts
            ' at the drive root.
            ls_ProjSample = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "/EngineerOfficeData/2016"
        Else
            ls_ProjSample = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "/ArchiOfficeData/2016"
        End If
        ls_ProjSample = ls_ProjSample.Replace("/", "\")
        If Not ls_ProjSample = "" Then
            ' Both suffixes end in "2016", so this trailing-backslash trim never triggers for
            ' these values.
            If ls_ProjSample.EndsWith("\") Then
                ls_ProjSample = ls_ProjSample.Substring(0, ls_ProjSample.Length - 1)
            End If
        End If

        ' A new database gets default paths, with templates in a Templates2016 subfolder under the
        ' root.
        If pDBMode.ToLower() = "new" Then
            txtTemplateLocation.Text = ls_ProjSample & "\Templates2016\"
            txtProjContactLocation.Text = ls_ProjSample
            txtLegacyInvoicesLoc.Text = ls_ProjSample
            Dim lsPath As String = ls_ProjSample
            ' Conversion to a UNC path: GetRemoteName is tried first. If that still gives a local
            ' path, ConvertLocalPathToUNCPath is used. If GetRemoteName already gives a UNC path,
            ' a share is made with a name that depends on the product mode.
            If Not lsPath.StartsWith("\\") Then
                lsPath = GetRemoteName(lsPath)
                If Not lsPath.StartsWith("\\") Then
                    lsPath = ConvertLocalPathToUNCPath(lsPath)

                Else
                    If lsPath.EndsWith("\") Then
                        lsPath = lsPath.Substring(0, lsPath.Length - 1)
                    End If
                    If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                        MakeSharedFolder(lsPath, "EO2016_Docs", "")
                    Else
                        MakeSharedFolder(lsPath, "AO2016_Docs", "")
                    End If

                End If
            End If
            ' An empty result from the conversion falls back to the local default root.
            If lsPath = "" Then
                lsPath = ls_ProjSample
            End If
            If Not lsPath.EndsWith("\") Then
                lsPath += "\"
            End If

        ElseIf pDBMode.ToLower() = "open" Then
            ' Starts from the defaults, then replaces each box with its stored database value when
            ' that value is non-empty, dropping one trailing backslash.
            txtTemplateLocation.Text = ls_ProjSample & "\Templates2016\"
            txtProjContactLocation.Text = ls_ProjSample
            txtLegacyInvoicesLoc.Text = ls_ProjSample
            ' The template folder is stored in doc_storage_path_win. cmdSave_Click writes the same
            ' column.
            ls_FilePath = gf_ExecuteQueryScalar("SELECT doc_storage_path_win FROM preferences;", HttpContext.Current.Session("cnGlobal"))

            If Not ls_FilePath = "" Then
                If ls_FilePath.EndsWith("\") Then
                    ls_FilePath = ls_FilePath.Substring(0, ls_FilePath.Length - 1)
                End If
                txtTemplateLocation.Text = ls_FilePath
            End If

            ' doc_link_path_win holds the project-contact folder.
            ls_FilePath = gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM preferences;", HttpContext.Current.Session("cnGlobal"))

            If Not ls_FilePath = "" Then
                If ls_FilePath.EndsWith("\") Then
                    ls_FilePath = ls_FilePath.Substring(0, ls_FilePath.Length - 1)
                End If
                txtProjContactLocation.Text = ls_FilePath
            End If

            ' The legacy invoice folder is read from invoice_defaults, not from preferences.
            ls_FilePath = gf_ExecuteQueryScalar("SELECT invoices_path_pc FROM invoice_defaults;", HttpContext.Current.Session("cnGlobal"))

            If Not ls_FilePath = "" Then
                If ls_FilePath.EndsWith("\") Then
                    ls_FilePath = ls_FilePath.Substring(0, ls_FilePath.Length - 1)
                End If
                txtLegacyInvoicesLoc.Text = ls_FilePath
            End If
        ElseIf pDBMode.ToLower() = "opensample" Then
            ' The sample mode fills only empty boxes, so any values already there are kept.
            If txtTemplateLocation.Text = "" Then
                txtTemplateLocation.Text = ls_ProjSample & "\Templates2016\"
            End If

            If txtProjContactLocation.Text = "" Then
                txtProjContactLocation.Text = ls_ProjSample
            End If

            If txtLegacyInvoicesLoc.Text = "" Then
                txtLegacyInvoicesLoc.Text = ls_ProjSample
            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves the invoice path first, with no checks. It then normalises the template and
    ''' project-contact paths and checks that both folders exist. Only when both exist does it
    ''' rewrite the stored roots and the path prefixes in the tables that depend on them. Last, it
    ''' registers the closing client script.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim lSQl As String

        Dim lPathSql As String = ""
        Dim lMsg As String = String.Empty
        Dim lPathSQlOld As String = String.Empty
        If Session("cnGlobal") Is Nothing OrElse CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State <> ConnectionState.Open Then
            gp_cnGlobal(True)
        End If
        ' The UPDATE has no WHERE clause, so every invoice_defaults row gets the typed text.
        ' Single quotes are doubled to keep the SQL literal intact.
        lSQl = "UPDATE invoice_defaults SET invoices_path_pc = '" & txtLegacyInvoicesLoc.Text.Replace("'", "''") & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQl)

        Dim lOldPaths As String
        Dim ls_ProjSample As String = ""
        Dim lPath As String = ""
        Dim lNewPath As String = ""
        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            ' This root ends with a backslash, unlike the one built in fp_GetSetPaths. Any default
            ' taken from it has that backslash removed by the trims below.
            ls_ProjSample = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\EngineerOfficeData\2016\"
        Else
            ls_ProjSample = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\ArchiOfficeData\2016\"
        End If

        If txtTemplateLocation.Text = "" Then
            txtTemplateLocation.Text = ls_ProjSample & "Templates2016\"
        End If

        If txtProjContactLocation.Text = "" Then
            txtProjContactLocation.Text = ls_ProjSample
        End If

        ' Normalisation: trim, turn "/" into "\", drop one trailing "\", and drop a trailing
        ' "\STORAGE" in any case (8 characters). Example: "\\srv\docs\Storage\" becomes
        ' "\\srv\docs".
        txtTemplateLocation.Text = txtTemplateLocation.Text.Trim()
        txtProjContactLocation.Text = txtProjContactLocation.Text.Trim()

        txtTemplateLocation.Text = txtTemplateLocation.Text.Replace("/", "\")
        txtProjContactLocation.Text = txtProjContactLocation.Text.Replace("/", "\")

        If txtTemplateLocation.Text.EndsWith("\") Then
            txtTemplateLocation.Text = txtTemplateLocation.Text.Substring(0, txtTemplateLocation.Text.Length - 1)
        End If

        If txtProjContactLocation.Text.EndsWith("\") Then
            txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 1)
        End If

        If txtProjContactLocation.Text.ToUpper.EndsWith("\STORAGE") Then
            txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 8)
        End If

        ' GetUNCPath may return a different form or an empty string. So defaults are applied again
        ' and the same normalisation is repeated on its results.
        txtTemplateLocation.Text = GetUNCPath(txtTemplateLocation.Text.Trim())
        txtProjContactLocation.Text = GetUNCPath(txtProjContactLocation.Text.Trim())

        If txtTemplateLocation.Text = "" Then
            txtTemplateLocation.Text = ls_ProjSample & "Templates2016\"
        End If

        If txtProjContactLocation.Text = "" Then
            txtProjContactLocation.Text = ls_ProjSample
        End If

        txtTemplateLocation.Text = txtTemplateLocation.Text.Replace("/", "\")
        txtProjContactLocation.Text = txtProjContactLocation.Text.Replace("/", "\")

        If txtTemplateLocation.Text.EndsWith("\") Then
            txtTemplateLocation.Text = txtTemplateLocation.Text.Substring(0, txtTemplateLocation.Text.Length - 1)
        End If

        If txtProjContactLocation.Text.EndsWith("\") Then
            txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 1)
        End If

        If txtProjContactLocation.Text.ToUpper.EndsWith("\STORAGE") Then
            txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 8)
        End If

        ' Directory.Exists runs on the web server under the process identity, not the browser
        ' user. "\n" is a literal backslash-n here, which becomes a line break once the text is
        ' placed inside the JavaScript alert or fp_Redirect string.
        If Not Directory.Exists(txtTemplateLocation.Text.Trim()) Then
            lMsg = "Unable to locate the Templates folder\n"
        End If
        If Not Directory.Exists(txtProjContactLocation.Text.Trim()) Then
            lMsg &= "Unable to locate the Project Contacts folder\n"
        End If
        ' If either folder is missing, only the invoice path has been written. The template and
        ' document rows and the preferences paths are left unchanged.
        If Not lMsg = "" Then
            lMsg &= "\nEither the UNC folder path do not exist or you do not have proper permissions\n"
            lMsg &= "to access these folder(s)\n"
            lMsg &= "\nFor help with setting the folder paths and permissions, please refer to \n"
            lMsg = lMsg + "the installation guide and help file."
            lMsg = lMsg + "\nYou can specify this path later under \nPreferences -> Documents -> Paths."
            ' Update the template 2016 and the doc link path 2016
        Else


            ' Stored slashes are turned into backslashes first, so the old root read below matches
            ' the stored text in the REPLACE statements that follow.
            lPathSql = "UPDATE pref_document_template SET file_unc_path = REPLACE([file_unc_path],'/','\');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lPathSql)
            lPathSql = "UPDATE preferences SET doc_storage_path_win = REPLACE([doc_storage_path_win],'/','\');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lPathSql)
            lOldPaths = ""

            lPathSql = "SELECT doc_storage_path_win FROM preferences;"
            ' The old template root must be read before the UPDATE near the end of this method
            ' overwrites it. Otherwise the old and new roots would compare equal and no rows would
            ' be rewritten.
            lOldPaths = gf_ExecuteQueryScalar(lPathSql, HttpContext.Current.Session("cnGlobal"))

            Dim lNewDocLinkPath As String = "" 'validation
            lPathSql = "SELECT doc_link_path_win FROM preferences;"
            lNewDocLinkPath = gf_ExecuteQueryScalar(lPathSql, HttpContext.Current.Session("cnGlobal"))

            ' With no previous root and a call from the new-database flow, template paths are
            ' treated as relative and prefixed. Example: root "\\srv\T" and "a.dotx" give
            ' "\\srv\T\a.dotx".
            If lOldPaths = "" Then
                If Not Request.QueryString("requestfrom") Is Nothing AndAlso (Request.QueryString("requestfrom").ToLower = "frmnewdatabase") Then
                    lPathSql = "UPDATE pref_document_template SET file_unc_path = '" & txtTemplateLocation.Text.Replace("'", "''") & "\' + file_unc_path"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), lPathSql)
                End If
            Else
                If (lOldPaths.EndsWith("\")) Then
                    lOldPaths = lOldPaths.Substring(0, lOldPaths.Length - 1)
                End If
                ' The comparison ignores case. REPLACE changes every occurrence of the old root in
                ' each row. Example: old "\\a\T", new "\\b\T": "\\a\T\x.doc" becomes
                ' "\\b\T\x.doc".
                If lOldPaths.ToUpper.Trim <> txtTemplateLocation.Text.ToUpper.Trim Then
                    lPathSql = "UPDATE pref_document_template SET file_unc_path = REPLACE([file_unc_path],'" & lOldPaths.Replace("'", "''") & "','" & txtTemplateLocation.Text.Replace("'", "''") & "');"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lPathSql)
                End If
            End If
            ' Document rows are re-rooted only when the checkbox is ticked and a previous link
            ' path was stored.
            If lNewDocLinkPath <> "" AndAlso chkUpdateProjDocPath.Checked = True Then
                If (lNewDocLinkPath.EndsWith("\")) Then
                    lNewDocLinkPath = lNewDocLinkPath.Substring(0, lNewDocLinkPath.Length - 1)
                End If
                If lNewDocLinkPath.ToUpper.Trim <> txtProjContactLocation.Text.ToUpper.Trim Then
                    lPathSql = "UPDATE [document] SET file_unc_path = REPLACE([file_unc_path],'" & lNewDocLinkPath.Replace("'", "''") & "','" & txtProjContactLocation.Text.Replace("'", "''") & "');"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lPathSql)
                End If
            End If


            ' The new roots are stored without a trailing backslash.
            lPathSql = "UPDATE preferences SET doc_storage_path_win = '" & txtTemplateLocation.Text.Trim().Replace("'", "''") & "', doc_link_path_win = '" & txtProjContactLocation.Text.Replace("'", "''") & "';"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lPathSql)
        End If

        If Not Request.QueryString("requestfrom") Is Nothing AndAlso (Request.QueryString("requestfrom").ToLower = "frmnewdatabase") Then
            Dim lRedirectsQueryString As String
            lRedirectsQueryString = Session("strRequestReturnURL") & ""

            ' The redirect script is registered only when the session holds a non-empty return
            ' URL. The first argument to fp_Redirect is 1 when DBMode is "NEW" and 0 otherwise.
            If lRedirectsQueryString.Length > 0 Then
                lRedirectsQueryString = lRedirectsQueryString.Substring(0, lRedirectsQueryString.LastIndexOf("/"))
                If Session("DBMode") = "NEW" Then
                    ClientScript.RegisterStartupScript(Me.[GetType](), "Close-n-Refresh", "fp_Redirect(1, '" & lMsg & "')", True)
                Else
                    ClientScript.RegisterStartupScript(Me.[GetType](), "Close-n-Refresh", "fp_Redirect(0, '" & lMsg & "')", True)
                End If
            End If
        End If

        ' Every startup script here uses the same type and the key "Close-n-Refresh".
        ' ClientScriptManager keeps only the first script registered under a key, so the redirect
        ' wins over the alert, and the alert wins over the close-and-reload script.
        If Not lMsg = "" Then
            ClientScript.RegisterStartupScript(Me.[GetType](), "Close-n-Refresh", "alert('" & lMsg & "');", True)
        End If
        ' This script is rendered only when neither the redirect nor the alert was registered
        ' earlier.
        ClientScript.RegisterStartupScript(Me.[GetType](), "Close-n-Refresh", "window.close(); parent.window.opener.document.location.reload();", True)

    End Sub

End Class

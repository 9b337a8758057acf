' Adds to the AOAjax handler helpers that check and remove project tasks of a task type, store an
' uploaded email attachment on disk, and build a per-user Java Web Start launch file, plus two
' plain data shapes for tax preferences and bill rates. Everything depends on session state set
' elsewhere: the task helpers use the connection in Session("cnGlobal"), the attachment writer
' reads Session("gs_ol_client"), and the launch file is named from Session("gs_user_id"). The task
' helpers work as a pair, with ff_TaskInUse deciding whether a type has logged time and
' ff_DeleteTasksOfType removing its tasks together with their contact and user links.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Path
Imports System.Web.UI
Imports System.Net.Mail
Imports System.Data.SqlClient.SqlParameter
Imports System.Web.HttpContext
Imports System.Security.Cryptography

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

#Region "ActivityTask New/Modify/Delete"

#Region "Activity/Task Functions"

    ''' <summary>
    ''' Returns True when any task of the given type has at least one time_expense row. The inner
    ''' join counts joined rows, not tasks, so one task with three time entries gives 3. Only zero
    ''' versus non-zero matters here.
    ''' </summary>
    Private Function ff_TaskInUse(ByVal pTaskTypeId As String) As Boolean
        Try
            Dim lsSQLQuery = ""
            Dim lsCount = ""
            Dim lcnTemp As SqlConnection

            lsSQLQuery = "SELECT COUNT(project_task_id) FROM project_task PT " & _
                    "INNER JOIN time_expense TE ON PT.project_task_id = TE.task_id "
            lsSQLQuery = lsSQLQuery & "WHERE PT.project_task_type_id = '" & Replace(pTaskTypeId, "'", "''") & "'"

            lcnTemp = HttpContext.Current.Session("cnGlobal")

            lsCount = gf_ExecuteQueryScalar(lsSQLQuery, lcnTemp).ToString

            ' An empty scalar result is treated like a zero count, so a type with no matching rows
            ' is reported as not in use.
            If lsCount = "" Or lsCount = "0" Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True 'This is to prevent user from deleting an accidentally opened activity type.
        End Try
    End Function

    ''' <summary>
    ''' Returns True when there is nothing to delete or every row was processed, and False as soon
    ''' as any step throws. Deletions already done for earlier rows are not undone here.
    ''' </summary>
    Public Function ff_DeleteTasksOfType(ByVal pTaskTypeId As String) As Boolean
        Dim lData As DataTable = New DataTable
        Dim lTask As project_task = New project_task
        Dim lContact As project_task_contact = New project_task_contact
        Dim lUser As project_task_user = New project_task_user

        Dim lsSQL = "SELECT project_task_id FROM project_task WHERE project_task_type_id = '" & Replace(pTaskTypeId, "'", "''") & "'"

        Try
            lData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

            If lData Is Nothing OrElse lData.Rows.Count = 0 Then Return True

            'Delete related stuff in other tables and then the actual tasks.
            For Each lRow As DataRow In lData.Rows
                lContact.DeletePTCUsingTask(lRow("project_task_id").ToString)
                lUser.DeletePTUUsingTask(lRow("project_task_id").ToString)

                lTask.Delete_project_task(lRow("project_task_id"))
            Next

            Return True 'To indicate success
        Catch ex As Exception
            Return False 'To indicate failure
        End Try
    End Function


#End Region

#End Region

#Region "Email Mail Sender"
    Private Function fp_SaveUploadedEmailAttachment(ByRef pInputStr As Stream, ByVal pFileNamePath As String) As Boolean
        Try
            Dim llLength As Long = pInputStr.Length
            If llLength > 0 Then
                Dim lbyVBInput(llLength - 1) As Byte

                ' The buffer is sized to the stream length, but only the lnRead bytes reported by
                ' fp_ReadStream are written to the file later.
                Dim lnRead As Integer = fp_ReadStream(pInputStr, lbyVBInput)
                pInputStr.Close()

                ' The untouched value is kept so the file on disk keeps the original casing of its
                ' name. For example, "EmailID_42^Report.pdf" becomes "42^REPORT.PDF" for the
                ' lookups, while the file is still saved as "Report.pdf".
                Dim lsFileNamePath As String = pFileNamePath
                pFileNamePath = pFileNamePath.ToUpper().Replace("EmailID_".ToUpper(), "").Trim()
                Dim lsDocLinkPath = ""
                Dim lsProjectType As String = "Project Docs"

                Dim lsFolder = gf_ExecuteQueryScalar("SELECT P.FOLDER FROM EMAIL_ATTACHMENT EA INNER JOIN EMAIL E ON E.EMAIL_ID=EA.EMAIL_ID INNER JOIN DOCUMENT_PROJECT DP ON DP.DOCUMENT_ID=E.DOCUMENT_ID INNER JOIN PROJECT P ON P.PROJECT_ID =DP.PROJECT_ID  WHERE UPPER(EA.FILENAME_ORIGINAL)  ='" + pFileNamePath.Split("^")(1).ToUpper().Replace("'", "''") + "' AND E.EMAIL_ID  ='" + pFileNamePath.Split("^")(0).ToUpper().Replace("'", "''") + "'", New SqlConnection(New SQLNative().ConnectionString))

                Dim lsProjectFolderPrefix As String = String.Empty
                Dim lblnIsContact As Boolean = False
                Dim ldtContacts As DataTable = Nothing
                ' A non-empty project folder places the file under Project Docs. Otherwise the
                ' document must be linked to contacts, listed with the default contact first, or
                ' the upload is abandoned.
                If lsFolder IsNot DBNull.Value AndAlso lsFolder IsNot Nothing AndAlso Not String.IsNullOrEmpty(lsFolder) Then
                    lsProjectFolderPrefix = lsFolder.ToString()
                    lsProjectType = "Project Docs"
                Else
                    ldtContacts = TypeHelper.gf_GetDataTable("SELECT DP.CONTACT_ID,DP.IS_DEFAULT_CONTACT FROM EMAIL_ATTACHMENT EA INNER JOIN EMAIL E ON E.EMAIL_ID=EA.EMAIL_ID INNER JOIN DOCUMENT_CONTACT DP ON DP.DOCUMENT_ID=E.DOCUMENT_ID  WHERE UPPER(EA.FILENAME_ORIGINAL)  ='" + pFileNamePath.Split("^")(1).ToUpper().Replace("'", "''") + "' AND E.EMAIL_ID  ='" + pFileNamePath.Split("^")(0).Replace("'", "''") + "' order by DP.IS_DEFAULT_CONTACT desc ")
                    If ldtContacts Is Nothing OrElse ldtContacts.Rows.Count = 0 Then
                        Return False
                    Else
                        lblnIsContact = True
                        lsProjectType = "Contact Docs"
                    End If

                End If

                Dim lcmdPreferences As New SqlCommand("SELECT doc_link_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac,project_folder_prefix FROM [preferences] WHERE ol_client_id=@ol_client_id;")
                lcmdPreferences.Parameters.AddWithValue("@ol_client_id", CInt(HttpContext.Current.Session("gs_ol_client")))
                Dim dtTemp As DataTable = TypeHelper.gf_GetDataTable(lcmdPreferences)

                If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                    ' Only the Windows link path is used. Backslashes become forward slashes and a
                    ' trailing slash is dropped, so "\\srv\docs\" becomes "//srv/docs".
                    lsDocLinkPath = dtTemp.Rows(0)("doc_link_path_win").ToString().Replace("\", "/")
                    lsDocLinkPath = If(lsDocLinkPath.EndsWith("/"), lsDocLinkPath.Substring(0, lsDocLinkPath.Length - 1), lsDocLinkPath)
                    lsDocLinkPath = If(lsDocLinkPath.EndsWith("\"), lsDocLinkPath.Substring(0, lsDocLinkPath.Length - 1), lsDocLinkPath)
                End If
                Dim strFullpath As String
                If (lblnIsContact) Then
                    ' [DocTypeNO] is a placeholder that is later replaced with "C" followed by a
                    ' contact id, giving for example ".../Contact Docs/C7".
                    strFullpath = lsDocLinkPath & "/Storage/" & lsProjectType + "/[DocTypeNO]"
                Else
                    strFullpath = lsDocLinkPath & "/Storage/" & lsProjectType + "/" + lsProjectFolderPrefix
                End If



                Dim dtEmailAttachment As DataTable = TypeHelper.gf_GetDataTable("SELECT * FROM EMAIL_ATTACHMENT EA INNER JOIN EMAIL E ON E.EMAIL_ID=EA.EMAIL_ID  WHERE UPPER(EA.FILENAME_ORIGINAL)  ='" + pFileNamePath.Split("^")(1).ToUpper().Replace("'", "''") + "' AND E.EMAIL_ID  ='" + pFileNamePath.Split("^")(0).Replace("'", "''") + "'")
                Dim dRow As DataRow = Nothing

                If dtEmailAttachment IsNot Nothing AndAlso dtEmailAttachment.Rows.Count > 0 Then
                    dRow = dtEmailAttachment.AsEnumerable().ElementAtOrDefault(0)
                End If
                Dim emailAttachmetnpath As String = String.Empty
                ' The path is converted back to backslashes with a trailing one, so
                ' "//srv/docs/Storage/Project Docs/P1" becomes "\\srv\docs\Storage\Project
                ' Docs\P1\".
                strFullpath = strFullpath.Replace("/", "\") & "\"
                If (dRow IsNot Nothing) Then
                    ' filepath from the first matching attachment row is a subfolder below the
                    ' storage root. It is normalized to backslashes with exactly one trailing
                    ' separator before it is appended.
                    emailAttachmetnpath = dRow("filepath")
                    If Not String.IsNullOrEmpty(emailAttachmetnpath) Then
                        emailAttachmetnpath = emailAttachmetnpath.Replace("/", "\")
                        emailAttachmetnpath = emailAttachmetnpath & (If(emailAttachmetnpath.Trim().EndsWith("\"), "", "\"))
                        If (lblnIsContact) Then
                            Dim lsContactPathTemplate As String = strFullpath
                            ' Rows are ordered with the default contact first. When the first
                            ' row's flag text is "1", only that contact's folder is created and
                            ' the loop stops. Otherwise a folder is created for each non-default
                            ' contact.
                            For Each row In ldtContacts.Rows
                                strFullpath = lsContactPathTemplate.Replace("[DocTypeNO]", "C" & row("contact_id").ToString())
                                If (row("IS_DEFAULT_CONTACT").ToString() = "1") Then
                                    If Directory.Exists(strFullpath & emailAttachmetnpath) Then
                                        Exit For
                                    End If
                                    Directory.CreateDirectory(strFullpath & emailAttachmetnpath)
                                    Exit For
                                Else
                                    If Not Directory.Exists(strFullpath & emailAttachmetnpath) Then
                                        Directory.CreateDirectory(strFullpath & emailAttachmetnpath)
                                    End If
                                End If
                            Next
                        Else
                            If Not Directory.Exists(strFullpath & emailAttachmetnpath) Then
                                Directory.CreateDirectory(strFullpath & emailAttachmetnpath)
                            End If
                        End If
                    End If
                End If
                ' The file itself always goes under the first contact row. If no attachment row
                ' was found, this is also where the placeholder is first filled in.
                If (lblnIsContact) Then strFullpath = strFullpath.Replace("[DocTypeNO]", "C" & ldtContacts.Rows(0)("contact_id").ToString())
                Dim lsUploadLocation = strFullpath

                ' Both paths are resolved in full. The target file's directory must equal the
                ' attachment folder, so a file name with extra path segments or ".." that would
                ' place it elsewhere, or an empty name, returns False instead of writing.
                Dim lsTargetFolder As String = Path.GetFullPath(lsUploadLocation & emailAttachmetnpath).TrimEnd("\"c)
                Dim lsTargetFile As String = Path.GetFullPath(lsUploadLocation & emailAttachmetnpath & "\" & lsFileNamePath.Split("^")(1))
                Dim lsTargetFileFolder As String = Path.GetDirectoryName(lsTargetFile)
                If lsTargetFileFolder Is Nothing OrElse String.IsNullOrEmpty(Path.GetFileName(lsTargetFile)) OrElse _
                        Not String.Equals(lsTargetFileFolder.TrimEnd("\"c), lsTargetFolder, StringComparison.OrdinalIgnoreCase) Then
                    Return False
                End If

                If Not Directory.Exists(lsUploadLocation & emailAttachmetnpath) Then Directory.CreateDirectory(lsUploadLocation & emailAttachmetnpath)
                ' FileMode.Create overwrites any existing file of the same name.
                Using fls As New FileStream(lsTargetFile, FileMode.Create)
                    fls.Write(lbyVBInput, 0, lnRead)
                    fls.Close()
                End Using


            End If

            Return True
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_SaveUploadedEmailAttachment")
        End Try

    End Function

    ''' <summary>
    ''' Writes ../Sync/JavaWebStart/Temp/SyncHelperApp_&lt;user id&gt;.jnlp from the
    ''' SyncHelperAppMaster.jnlp template. The four placeholders are filled with the argument
    ''' string, the mode, the base URL and the application's JavaWebStart URL. If the template is
    ''' missing, nothing is written, and errors are logged under the label "fp_ModifyJnlp".
    ''' </summary>
    Private Sub fp_GenerateJnlp(pMagicString As String, pMode As String, pBaseURL As String)
        Try
            Dim lsUserId As String = CType(HttpContext.Current.Session("gs_user_id"), String)
            Dim lsJnlpContent = ""
            Dim lsJnlFilePath As String = HttpContext.Current.Server.MapPath("../Sync/JavaWebStart/Temp/SyncHelperApp_" & lsUserId & ".jnlp")
            Dim lsUrlPath As String = ""
            lsUrlPath = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & HttpContext.Current.Request.ApplicationPath & "/Sync/JavaWebStart/"
            ' The argument string is split on "~". In QBSync mode each piece is reduced to the
            ' text after its first "?". Only the first piece starting with AO_ENCRYPTED_CONNECTION
            ' is rewritten: its text after the prefix goes through DoDecryptSafeMode, and the
            ' result is UTF-8 encoded and Base64 encoded in place in pMagicString.
            Dim larrMagicStr As String() = pMagicString.Split("~")
            For Each ContentString As String In larrMagicStr
                If pMode = "QBSync" Then
                    If ContentString.Split("?").Length > 1 Then
                        ContentString = ContentString.Split("?")(1)
                    End If
                End If
                If ContentString.StartsWith("AO_ENCRYPTED_CONNECTION") Then
                    Dim sqlConnectionBytes As Byte()
                    sqlConnectionBytes = System.Text.Encoding.UTF8.GetBytes(DoDecryptSafeMode(ContentString.Replace("AO_ENCRYPTED_CONNECTION_", "")))
                    pMagicString = pMagicString.Replace(ContentString, Convert.ToBase64String(sqlConnectionBytes))
                    Exit For

                End If
            Next


            If Not Directory.Exists(HttpContext.Current.Server.MapPath("../Sync/JavaWebStart/Temp")) Then _
                    Directory.CreateDirectory(HttpContext.Current.Server.MapPath("../Sync/JavaWebStart/Temp"))
            If File.Exists(HttpContext.Current.Server.MapPath("../Sync/JavaWebStart/SyncHelperAppMaster.jnlp")) Then
                lsJnlpContent = File.ReadAllText(HttpContext.Current.Server.MapPath("../Sync/JavaWebStart/SyncHelperAppMaster.jnlp"))
                lsJnlpContent = lsJnlpContent.Replace("SAMPLEARGUMENT1", pMagicString)
                lsJnlpContent = lsJnlpContent.Replace("SAMPLEARGUMENT2", pMode)
                lsJnlpContent = lsJnlpContent.Replace("SAMPLEARGUMENT3", pBaseURL)
                lsJnlpContent = lsJnlpContent.Replace("SAMPLEURL", lsUrlPath)
                ' The old file is deleted first because AppendAllText would otherwise add the new
                ' content after the previous launch file.
                If File.Exists(lsJnlFilePath) Then File.Delete(lsJnlFilePath)
                File.AppendAllText(lsJnlFilePath, lsJnlpContent)
            End If
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_ModifyJnlp")
        End Try

    End Sub

#End Region


#Region "Public Structures"
    ''' <summary>
    ''' Tax preference values, with rates held as strings, alongside the PST/GST check states and a
    ''' slip-specific flag.
    ''' </summary>
    Public Structure stPrefTax
        Public Property taxLabel1 As String
        Public Property taxLabel2 As String
        Public Property chkPSTChecked As Boolean
        Public Property chkGSTChecked As Boolean
        Public Property taxRate1 As String
        Public Property taxRate2 As String
        Public Property isSlipSpecific As Boolean
    End Structure
#End Region
#Region "BillRateCalculation Class"
    ''' <summary>
    ''' Rate, quantity and id values are all carried as strings, with two Boolean flags for mark-up
    ''' and reimbursement.
    ''' </summary>
    Public Class billrate
        Public Property billRate As String

        Public Property costrate As String

        Public Property role As String

        Public Property roleid As String

        Public Property ratetype As String

        Public Property quantity As String

        Public Property mark_up As Boolean

        Public Property emp_reinb As Boolean
    End Class
#End Region


End Class

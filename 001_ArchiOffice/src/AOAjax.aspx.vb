' Finds emails queued for a user's Mac mail-client sync, turns them into a record string through
' fp_MakeMERFileString, and copies their attachments into a Sync\Landings folder beside the site.
' Each method reads the current HttpContext session (user id, client id, connection), which is why
' the handler asks for session state. fp_FindEmailsToSync calls fp_AddToDownloadFolder once per
' attachment row, and that method uses fp_IsInsideFolder to keep both source and target paths
' inside their folders. Failures in any of these go to fp_LogSyncError, which appends to
' Sync\ErrorLog.txt and sets Session("HasErrors"). fp_SetErrorSystem deletes that log and the
' landing folder and resets the flag, so it has to run before a sync pass for that pass's log and
' attachment copies to start empty.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports Jayrock.Json
Imports System.IO

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns a record string for one email. The result is "" when an exception is caught, because
    ''' the return value is set to "" before any query runs. The ByRef parameters are only read,
    ''' never assigned. pTimeDiffInSeconds is passed on to fp_MakeClientSpecficDateTime for every
    ''' date column.
    ''' </summary>
    Private Function fp_FindEmailsToSync(ByRef pMacEmail_Client As String, ByRef pAttachments_Path As String, ByRef pLastSyncDate As String, Optional ByRef pEmailID As String = "", Optional ByRef pAttachmentList As String = "", Optional ByRef pTimeDiffInSeconds As Double = 0) As String
        Try
            Dim ls_Sql, ls_SqlFieldList As String
            Dim lo_Data As DataTable
            Dim pSqlIns As String
            fp_FindEmailsToSync = ""

            ' With an email id, a user_sync_email row is inserted first for the session user and
            ' client. The SELECT below inner-joins user_sync_email, so that row lets the email
            ' match even if it had no sync row before.
            If pEmailID <> "" Then
                pSqlIns = "INSERT INTO user_sync_email ([user_sync_email_id] ,[user_id]  ,[email_id] ,[ol_client_id] ,[sync_id_apple]  ) "
                ' The session user id goes through Guid.Parse, so a missing or malformed id throws
                ' here and the catch block logs it. The email id has its quotes doubled before it
                ' goes into the SQL text.
                pSqlIns = pSqlIns & "Values('" & System.Guid.NewGuid.ToString & "','" & System.Guid.Parse(System.Web.HttpContext.Current.Session("gs_user_id")).ToString & "','" & Replace(pEmailID, "'", "''") & "'," & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ","
                pSqlIns = pSqlIns & "null );"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), pSqlIns)
            End If

            ls_SqlFieldList = ""

            ' Build query to find emails to be sync
            ls_SqlFieldList = ""
            ' The field list holds the placeholders %SyncID%, %SyncIDName% and %APath%. These are
            ' replaced only after the FROM and WHERE clauses are appended, so any of those tokens
            ' inside the added text would be replaced too.
            ls_SqlFieldList &= "SELECT "
            ls_SqlFieldList &= "DISTINCT E.email_id     AS ID, "
            ls_SqlFieldList &= "%SyncID%                AS '%SyncIDName%', "
            ' When modify_date is null, create_date is used in its place. Style 101 turns the date
            ' into mm/dd/yyyy, e.g. 03/07/2021.
            ls_SqlFieldList &= "CASE WHEN E.modify_date IS NULL THEN CONVERT(varchar," & fp_MakeClientSpecficDateTime("E.create_date", pTimeDiffInSeconds) & ",101) "
            ls_SqlFieldList &= "ELSE CONVERT(varchar," & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ",101) END AS Modify_Date,"
            ' Style 9 looks like "Mar  7 2021  1:05:09:123PM". Characters 13 to 20 are the time "
            ' 1:05:09" (LTRIM gives "1:05:09") and characters 25 to 26 are "PM". Together they
            ' make Modify_Time "1:05:09 PM".
            ls_SqlFieldList &= "CASE WHEN E.modify_date IS NULL THEN LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("E.create_date", pTimeDiffInSeconds) & ", 9), 13, 8)) "
            ls_SqlFieldList &= "ELSE LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 13, 8)) END + ' ' "
            ls_SqlFieldList &= "+ CASE WHEN E.modify_date IS NULL THEN substring(convert(varchar(30),  " & fp_MakeClientSpecficDateTime("E.create_date", pTimeDiffInSeconds) & ", 9), 25, 2) "
            ls_SqlFieldList &= "ELSE substring(convert(varchar(30),  " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 25, 2) END  AS Modify_Time,"
            ' PATH, Attachments_Original and Attachments_Path are placeholder columns. They are
            ' filled in later on row 0 only.
            ls_SqlFieldList &= "''" & vbTab & "                AS PATH, "
            ls_SqlFieldList &= "'%APath%'               AS Attachments_Path, "
            ls_SqlFieldList &= "''" & vbTab & "                AS Attachments_Original, "
            ls_SqlFieldList &= "NULL                    AS Attachments_Encoded, "
            ls_SqlFieldList &= "'IPM.Mail'       " & vbTab & vbTab & "AS Message_Class, "
            ls_SqlFieldList &= "NULL                    AS Attachments, "
            ls_SqlFieldList &= "E.email_bcc             AS Email_BCC, "
            ls_SqlFieldList &= "CONVERT(varchar(MAX),E.email_text_body)       AS Email_TextBody, "
            ls_SqlFieldList &= "E.category              AS Category, "
            ls_SqlFieldList &= "CONVERT(varchar(MAX),E.email_html_body)       AS Email_HTMLBody, "
            ls_SqlFieldList &= "E.email_from            AS Email_From, "
            ls_SqlFieldList &= "E.email_sent_on         AS Email_SentOn, "
            ls_SqlFieldList &= "E.email_subject         AS Email_Subject, "
            ls_SqlFieldList &= "E.email_to              AS Email_To, "
            ls_SqlFieldList &= "E.email_cc" & vbTab & vbTab & vbTab & vbTab & "AS Email_CC "

            ' Build Query from and join tables
            '---------------------------------------------------------------------------------------
            ls_Sql = ls_SqlFieldList
            ls_Sql &= "FROM "
            ls_Sql &= "[email] E "
            ls_Sql &= "INNER JOIN [document] D "
            ls_Sql &= "ON E.document_id = D.document_id "
            ' The inner join on user_sync_email keeps only emails that have a sync row. USO is
            ' left-joined, so its columns are null for users without sync options.
            ls_Sql &= "INNER JOIN [user_sync_email] US "
            ls_Sql &= "ON E.email_id = US.email_id "
            ls_Sql &= "LEFT JOIN document_project DP "
            ls_Sql &= "ON D.document_id = DP.document_id "
            ls_Sql &= "LEFT JOIN [project] P "
            ls_Sql &= "ON DP.project_id = P.project_id "
            ' The attachment left join can multiply rows per email. DISTINCT on the selected
            ' columns merges them back.
            ls_Sql &= "LEFT JOIN email_attachment EA "
            ls_Sql &= "ON E.email_id = EA.email_id "
            ls_Sql &= "LEFT JOIN [user_sync_options] USO "
            ls_Sql &= "ON US.user_id = USO.user_id "

            ' Build Where criteria
            '---------------------------------------------------------------------------------------
            ls_Sql &= "WHERE 1=1 "
            ' Ensure that nothing is generated in case function is invoked unexpectedly (EmailID should always have a value)
            If pEmailID Is Nothing Then
                ' With no email id this condition makes the query return no rows, so the result is
                ' built from an empty table.
                ls_Sql &= " AND 1=2 "
            ElseIf pEmailID = "" Then
                ls_Sql &= " AND 1=2 "
            End If

            ' In case EmailID is passed, the query is based on that email ID regardless of any other value
            If pEmailID <> "" Then
                ' With an email id present, only that id filters the rows. The user and last-sync
                ' checks below are not applied.
                ls_Sql &= " AND E.email_id = '" & Replace(pEmailID, "'", "''") & "' "
            Else
                ' Check Last Sync Date only where email id is blank
                If pLastSyncDate <> "" AndAlso IsDate(ConvertToUSDateFormat(pLastSyncDate)) Then
                    ' An email passes if it changed after the user's last email sync, or if either
                    ' date is null.
                    ls_Sql &= "AND ((E.modify_date > USO.last_sync_emails) OR (E.modify_date IS NULL OR USO.last_sync_emails IS NULL)) "
                End If

                ls_Sql += " AND US.User_id='" & System.Web.HttpContext.Current.Session("gs_user_id") & "' "
            End If

            ' Entourage reads the Entourage sync id column; any other client value reads the Apple
            ' column. Either way the column is exposed as SyncID.
            If pMacEmail_Client = "Entourage" Then
                ls_Sql = ls_Sql.Replace("%SyncID%", "US.sync_id_entourage")
            Else
                ls_Sql = ls_Sql.Replace("%SyncID%", "US.sync_id_apple")
            End If
            ls_Sql = ls_Sql.Replace("%SyncIDName%", "SyncID")
            ' The attachment path goes into a quoted SQL literal, so its quotes are doubled here.
            ls_Sql = ls_Sql.Replace("%APath%", Replace(pAttachments_Path, "'", "''"))

            lo_Data = TypeHelper.gf_GetDataTable(ls_Sql)
            ' A null or empty result still goes through fp_MakeMERFileString, so the caller always
            ' gets its output format rather than an error.
            If lo_Data Is Nothing OrElse lo_Data.Rows.Count = 0 Then
                Return fp_MakeMERFileString(lo_Data)
            Else
                Dim lsAttachments As String = ""
                ' A caller-supplied attachment list is used as is, and no attachment query runs.
                ' In that case nothing is copied to the landing folder, because
                ' fp_AddToDownloadFolder is only called from the other branch.
                If pAttachmentList <> "" Then
                    lo_Data(0)("Attachments_Original") = pAttachmentList
                Else
                    ls_SqlFieldList = ""
                    ls_SqlFieldList &= "SELECT "
                    ls_SqlFieldList &= "DISTINCT(EA.filename_used), "
                    ls_SqlFieldList &= "DP.project_id, "
                    ls_SqlFieldList &= "D.doc_path, "
                    ls_SqlFieldList &= "DC.contact_id, "
                    ls_SqlFieldList &= "EA.email_id, "
                    ls_SqlFieldList &= "D.default_contact_id, D.document_id,EA.email_attachment_id,EA.filepath "
                    '---------------------------------------------------------------------------------------
                    ' Build Query from and join tables
                    '---------------------------------------------------------------------------------------
                    ls_Sql = ls_SqlFieldList
                    ls_Sql &= "FROM "
                    ls_Sql &= "[email] E "
                    ls_Sql &= "INNER JOIN [email_attachment] EA "
                    ls_Sql &= "ON E.email_id = EA.email_id "
                    ls_Sql &= "INNER JOIN [document] D "
                    ls_Sql &= "ON E.document_id = D.document_id "
                    ls_Sql &= "LEFT JOIN [document_project] DP "
                    ls_Sql &= "ON D.document_id = DP.document_id "
                    ls_Sql &= "LEFT JOIN [document_contact] DC "
                    ' Only the default contact is joined, so each attachment yields at most one
                    ' contact row.
                    ls_Sql &= "ON D.document_id = DC.document_id AND DC.is_default_contact = 1 "
                    ' Without an email id the WHERE clause is left out, and attachments of every
                    ' email would be listed.
                    If pEmailID <> "" Then
                        ls_Sql &= "WHERE "
                        ls_Sql &= "E.email_id ='" & Replace(pEmailID, "'", "''") & "' "
                    End If
                    Dim lo_DataFilename = TypeHelper.gf_GetDataTable(ls_Sql)

                    If Not lo_DataFilename Is Nothing AndAlso lo_DataFilename.Rows.Count > 0 Then
                        lsAttachments = ""

                        ' Column 0 is filename_used. Each name is followed by ", ", e.g. a.pdf and
                        ' b.doc give "a.pdf, b.doc, ".
                        For il_Row = 0 To lo_DataFilename.Rows.Count - 1
                            lsAttachments += lo_DataFilename(il_Row)(0) & "" & ", "

                            'add filename in download folder for start sync deleted
                            If pEmailID <> "" Then
                                ' Each attachment row is copied to Sync\Landings as it is listed.
                                ' A failed copy is logged inside fp_AddToDownloadFolder and does
                                ' not stop the loop.
                                fp_AddToDownloadFolder(pEmailID, lo_DataFilename(il_Row)("document_id").ToString, lo_DataFilename(il_Row)(0) & "", lo_DataFilename(il_Row)("email_attachment_id").ToString, lo_DataFilename(il_Row)("filepath") & "")
                            End If
                        Next
                        If lsAttachments <> "" AndAlso lsAttachments.IndexOf(", ") > -1 Then
                            ' Cuts from the last ", " to the end, so "a.pdf, b.doc, " becomes
                            ' "a.pdf, b.doc".
                            lsAttachments = lsAttachments.Remove(lsAttachments.LastIndexOf(", "))
                            lo_Data(0)("Attachments_Original") = lsAttachments
                        End If
                    End If
                End If

                ' The mail-client folder path is built only for a single email, and it goes on row
                ' 0.
                If pEmailID <> "" Then
                    Dim ls_ProjectFolder As String = ""
                    ls_SqlFieldList = ""
                    ls_SqlFieldList &= "SELECT "
                    ls_SqlFieldList &= "DP.project_id, "
                    ls_SqlFieldList &= "P.project_number, "
                    ls_SqlFieldList &= "P.project_name, "
                    ls_SqlFieldList &= "DC.contact_id, "
                    ls_SqlFieldList &= "C.last_name, "
                    ls_SqlFieldList &= "C.first_name, "
                    ls_SqlFieldList &= "C.company_name, "

                    ' Both contact and address names come back with the same column names. The
                    ' code below reads them by position: 0 project_id, 1 number, 2 name, 3
                    ' contact_id, 4 to 6 contact last, first and company, 7 to 9 address last,
                    ' first and company.
                    ls_SqlFieldList &= "A.last_name, "
                    ls_SqlFieldList &= "A.first_name, "
                    ls_SqlFieldList &= "A.company_name "

                    '---------------------------------------------------------------------------------------
                    ' Build Query from and join tables
                    '---------------------------------------------------------------------------------------
                    ls_Sql = ls_SqlFieldList
                    ls_Sql &= "FROM "
                    ls_Sql &= "[email] E "
                    ls_Sql &= "INNER JOIN [document] D "
                    ls_Sql &= "ON E.document_id = D.document_id "
                    ls_Sql &= "LEFT JOIN document_project DP "
                    ls_Sql &= "ON E.document_id = DP.document_id "
                    ls_Sql &= "LEFT JOIN [project] P "
                    ls_Sql &= "ON DP.project_id = P.project_id "
                    ls_Sql &= "LEFT JOIN document_contact DC "
                    ls_Sql &= "ON E.document_id = DC.document_id "
                    ls_Sql &= "LEFT JOIN [contact] C "
                    ls_Sql &= "ON DC.contact_id = C.contact_id "
                    ' Only addresses with sync_flag = 1 are joined. This gives the fallback
                    ' company and person names read from columns 7 to 9.
                    ls_Sql &= "LEFT JOIN address A "
                    ls_Sql &= "ON C.contact_id = A.contact_id AND A.sync_flag = 1 "

                    ' Build Where criteria
                    '---------------------------------------------------------------------------------------
                    If pEmailID <> "" Then
                        ls_Sql &= "WHERE "
                        ls_Sql &= "E.email_id = '" & Replace(pEmailID, "'", "''") & "' "
                        ' Filtering on is_default_contact in WHERE drops rows with no default
                        ' contact. In that case the email gets just gs_ProductMode as its PATH.
                        ls_Sql &= "AND DC.is_default_contact = 1 "
                    End If

                    Dim lo_DataProjectFolder As DataTable = TypeHelper.gf_GetDataTable(ls_Sql)
                    If Not lo_DataProjectFolder Is Nothing AndAlso lo_DataProjectFolder.Rows.Count > 0 Then

                        ' The folder is chosen by priority: project first, then company, then
                        ' person name. For example, project number 12 named Villa gives "\Project
                        ' eMails\12: Villa".
                        If lo_DataProjectFolder(0)(0).ToString & "" <> "" AndAlso lo_DataProjectFolder(0)(1) & "" <> "" Then
                            ls_ProjectFolder = "\Project eMails\" & lo_DataProjectFolder(0)(1) & "" & ": " + lo_DataProjectFolder(0)(2) & ""
                        ElseIf lo_DataProjectFolder(0)(6) & "" <> "" OrElse lo_DataProjectFolder(0)(9) & "" <> "" Then
                            ' The contact's company wins over the synced address's company.
                            If lo_DataProjectFolder(0)(6) & "" <> "" Then
                                ls_ProjectFolder = "\Company eMails\" & lo_DataProjectFolder(0)(6) & ""
                            Else
                                ls_ProjectFolder = "\Company eMails\" & lo_DataProjectFolder(0)(9) & ""
                            End If
                        ElseIf (lo_DataProjectFolder(0)(4) & "" <> "" AndAlso lo_DataProjectFolder(0)(5) & "" <> "") OrElse (lo_DataProjectFolder(0)(7) & "" <> "" AndAlso lo_DataProjectFolder(0)(8) & "" <> "") Then
                            ' First and last names are joined with no separator. For example, last
                            ' name Smith and first name Ann give "\Contact eMails\SmithAnn". The
                            ' contact's names win over the address names.
                            If lo_DataProjectFolder(0)(4) & "" <> "" AndAlso lo_DataProjectFolder(0)(5) & "" <> "" Then
                                ls_ProjectFolder = "\Contact eMails\" & lo_DataProjectFolder(0)(4) & "" & lo_DataProjectFolder(0)(5) & ""
                            Else
                                ls_ProjectFolder = "\Contact eMails\" & lo_DataProjectFolder(0)(7) & "" & lo_DataProjectFolder(0)(8) & ""
                            End If
                        Else
                            ' If no rule matched, the folder uses column 4, which is empty
                            ' whenever this branch is reached after the checks above.
                            ls_ProjectFolder = "\Contact eMails\" & lo_DataProjectFolder(0)(4) & ""
                        End If
                        ' The folder is prefixed with gs_ProductMode, so the same email lands
                        ' under a different root for each product mode.
                        lo_Data(0)("PATH") = gs_ProductMode & ls_ProjectFolder
                    Else
                        lo_Data(0)("PATH") = gs_ProductMode
                    End If
                End If
                Return fp_MakeMERFileString(lo_Data)
            End If
        Catch ex As Exception
            ' The catch block logs under this method's name. The function then returns the "" set
            ' at the start.
            fp_LogSyncError(ex, "fp_findEmailsToSync")
        End Try
    End Function

    ''' <summary>
    ''' Copies one stored attachment file into Sync\Landings. The source is the project document
    ''' folder when the attachment's email is linked to a project. Otherwise it is the default
    ''' contact's storage folder. It returns nothing, and every failure is logged rather than thrown
    ''' to the caller.
    ''' </summary>
    Public Shared Function fp_AddToDownloadFolder(ByRef pEmailID As String, ByRef pDocID As String, ByRef pFileName As String, ByRef pAttachmentID As String, ByRef pFilePath As String, Optional ByVal isOutlookMail As Boolean = False)
        Try

            ' The condition holds for every value, so pFilePath always gets one more leading
            ' backslash. It is later inserted between the base folder and the file name.
            If pFilePath.StartsWith("\") = False OrElse pFilePath.StartsWith("\") = True Then
                pFilePath = "\" & pFilePath
            End If
            Dim oPath As String
            Dim ls_ProjectIdSql As String
            Dim lo_ProjectFolder As New DataTable
            Dim ls_Sql As String
            ' This query only tests whether a project link exists. The returned folder value is
            ' not used to build the path.
            ls_Sql = "select p.folder from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_project dp on dp.document_id=e.document_id inner join project p on p.project_id =dp.project_id where ea.email_attachment_id ='" & Replace(pAttachmentID, "'", "''") & "'"
            lo_ProjectFolder = TypeHelper.gf_GetDataTable(ls_Sql)
            If lo_ProjectFolder Is Nothing OrElse lo_ProjectFolder.Rows.Count = 0 Then
                ' The query lists every document contact of the attachment's email together with
                ' its default flag. One row is chosen from them below.
                ls_Sql = "select dp.contact_id ,contact_id,dp.is_default_contact from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_contact dp on dp.document_id=e.document_id where ea.email_attachment_id ='" & Replace(pAttachmentID, "'", "''") & "'"
                Try
                    Dim ContactDT As DataTable = TypeHelper.gf_GetDataTable(ls_Sql)
                    oPath = gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM Preferences", System.Web.HttpContext.Current.Session("cnGlobal"))
                    ' If no row has is_default_contact=1, indexing throws here; the error is
                    ' logged and nothing is copied.
                    Dim contactid As String = ContactDT.Select("is_default_contact=1")(0)(0).ToString
                    ' This string concatenation gives the layout C<contactid> plus pFilePath plus
                    ' the file name.
                    oPath = oPath + "\Storage\Contact Docs\C" & contactid & pFilePath & "\" & pFileName
                Catch ex As Exception
                    fp_LogSyncError(ex, "fp_AddToDownloadFolder")
                    Exit Function
                End Try
            Else
                ls_ProjectIdSql = "SELECT clc_project_id from document WHERE document_id='" & Replace(pDocID, "'", "''") & "';"
                ' The project base path comes from the document's clc_project_id through
                ' Document.gf_GetProjectDocPath.
                oPath = Document.gf_GetProjectDocPath(gf_ExecuteQueryScalar(ls_ProjectIdSql, System.Web.HttpContext.Current.Session("cnGlobal")))
                oPath = oPath & pFilePath & "\" & pFileName
            End If
            ' Forward slashes are turned into backslashes, so the substring below and the folder
            ' check both see one kind of separator.
            oPath = oPath.Replace("/", "\")
            ' The source folder is the path minus the file name's length. It assumes the path ends
            ' with pFileName, which holds for both branches above.
            Dim ls_SourceFolder As String = oPath.Substring(0, oPath.Length - pFileName.Length)
            ' A file name with ".." parts that resolves outside its own folder is rejected. The
            ' IOException falls through to the log.
            If Not fp_IsInsideFolder(ls_SourceFolder, oPath) Then
                Throw New IOException("Attachment file name leaves its folder: " & pFileName)
            End If
            Dim fi As New FileInfo(oPath)

            ' Permissions are applied to the Sync folder before Landings is created inside it.
            gp_ApplyFolderFilePermission(System.Web.HttpContext.Current.Server.MapPath("../Sync"))
            If System.IO.Directory.Exists(System.Web.HttpContext.Current.Server.MapPath("../Sync/Landings")) = False Then
                System.IO.Directory.CreateDirectory(System.Web.HttpContext.Current.Server.MapPath("../Sync/Landings"))

            End If

            Dim ls_Landings As String = System.Web.HttpContext.Current.Server.MapPath("../Sync/Landings")
            Dim ls_Target As String = ls_Landings & "\" & pFileName
            ' The target folder gets the same check, so a file name cannot write outside Landings.
            If Not fp_IsInsideFolder(ls_Landings, ls_Target) Then
                Throw New IOException("Attachment file name leaves the landing folder: " & pFileName)
            End If
            ' The copy does not overwrite. If a file with the same name is already in Landings,
            ' CopyTo throws and the error is logged.
            fi.CopyTo(ls_Target)
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_findEmailsToSync")
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when pPath resolves to something strictly inside pFolder. GetFullPath
    ''' resolves ".." first, so folder C:\a with path C:\a\..\b.txt resolves to C:\b.txt and is
    ''' rejected.
    ''' </summary>
    Private Shared Function fp_IsInsideFolder(ByVal pFolder As String, ByVal pPath As String) As Boolean
        ' The trailing backslash stops a sibling such as C:\Sync\Landings2 from matching the
        ' folder C:\Sync\Landings.
        Dim ls_Folder As String = System.IO.Path.GetFullPath(pFolder).TrimEnd("\"c) & "\"
        Dim ls_Full As String = System.IO.Path.GetFullPath(pPath)
        ' Requiring greater length rejects the folder itself. The comparison ignores case, the way
        ' Windows paths do.
        Return ls_Full.StartsWith(ls_Folder, StringComparison.OrdinalIgnoreCase) AndAlso ls_Full.Length > ls_Folder.Length
    End Function

    ''' <summary>
    ''' Appends one error block to Sync\ErrorLog.txt and marks the session as having errors. Any
    ''' failure while logging is swallowed, so logging never throws back into the sync code.
    ''' </summary>
    Private Shared Function fp_LogSyncError(ByRef pEx As System.Exception, ByRef pProcedureName As String, Optional ByRef pOrginator As String = "", Optional ByVal pErrorLog As String = "", Optional ByVal pMessage As String = "")
        Dim Writer As StreamWriter
        Try
            ' The log lives at a fixed path relative to the request. fp_SetErrorSystem deletes the
            ' same file.
            Dim errLogFile As New FileInfo(System.Web.HttpContext.Current.Server.MapPath("../Sync/ErrorLog.txt"))

            If Not errLogFile.Exists Then
                Writer = errLogFile.CreateText()
            Else
                Writer = errLogFile.AppendText()
            End If
            ' A blank separator comes first, so consecutive blocks stay apart in the appended
            ' file.
            Writer.WriteLine(ControlChars.NewLine)
            ' An empty originator means a server exception, which is logged with its base
            ' exception and stack trace. Otherwise the originator label is logged, and the
            ' supplied pErrorLog and pMessage texts stand in for the exception details.
            If pOrginator = "" Then
                Writer.WriteLine("Server side")
                Writer.WriteLine("----------------------------------------------")
                Writer.WriteLine("Procedure Name: " & pProcedureName)
                Writer.WriteLine("Base error: " & pEx.GetBaseException().ToString())
                Writer.WriteLine("Stack Trace: " & pEx.StackTrace)
                Writer.WriteLine("----------------------------------------------")
                Writer.WriteLine(ControlChars.NewLine)
            Else
                Writer.WriteLine(pOrginator)
                Writer.WriteLine("----------------------------------------------")
                Writer.WriteLine("Procedure Name: " & pProcedureName)
                Writer.WriteLine("Stack Trace: " & pErrorLog)
                Writer.WriteLine("Error Message: " & pMessage)
                Writer.WriteLine("----------------------------------------------")
                Writer.WriteLine(ControlChars.NewLine)
            End If
            Writer.Flush()
            Writer.Close()
            ' The flag is set only after the write succeeded. If logging fails, the session does
            ' not report an error.
            System.Web.HttpContext.Current.Session("HasErrors") = True
        Catch ex As Exception
            ' The writer is still Nothing when the file could not be opened. This check avoids a
            ' second exception inside the catch.
            If Writer IsNot Nothing Then
                Writer.Flush()
                Writer.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Resets the sync state before a run: it deletes the error log, clears Session("HasErrors")
    ''' and removes the Landings folder with its files. Any error is swallowed silently.
    ''' </summary>
    Private Function fp_SetErrorSystem()
        Try
            Dim errLogFile As New FileInfo(System.Web.HttpContext.Current.Server.MapPath("../Sync/ErrorLog.txt"))
            If errLogFile.Exists Then
                errLogFile.Delete()
            End If
            ' The flag is cleared even when no log file existed, so every run starts as
            ' error-free.
            System.Web.HttpContext.Current.Session("HasErrors") = False
            ' Files are deleted one by one first, because Directory.Delete without the recursive
            ' flag fails on a folder that is not empty. fp_AddToDownloadFolder recreates the
            ' folder on its next copy.
            If System.IO.Directory.Exists(System.Web.HttpContext.Current.Server.MapPath("../Sync/Landings")) Then
                Dim allFiles As String() = System.IO.Directory.GetFiles(System.Web.HttpContext.Current.Server.MapPath("../Sync/Landings"))
                For Each item In allFiles
                    System.IO.File.Delete(item)
                Next
                ' A subfolder inside Landings would make this call throw. The empty catch then
                ' leaves the folder in place without any log entry.
                System.IO.Directory.Delete(System.Web.HttpContext.Current.Server.MapPath("../Sync/Landings"))
            End If
        Catch ex As Exception

        End Try
    End Function

End Class

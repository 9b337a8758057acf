Imports Microsoft.VisualBasic
Imports Jayrock.Json
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Math
Imports System.IO
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Rectangle
Imports System.Random
Imports System.AppDomain
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.IO.StringReader
Imports System.Web.UI

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' IsReusable is False, so ASP.NET creates a new handler for each request. Fields such as
    ''' SnName, m_dt and m_DV, which LOOKUP fills, therefore last for one request only.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Routes a request by its query-string item "action" to the helper that serves it; the
    ''' other query-string items are the helper's arguments. An unknown action is answered with 400.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        ' The type, syncApp, lastSyncDate, path and id items are copied first with & "". A missing
        ' item becomes "" instead of Nothing, so the sync helpers always get a string.
        Dim q As System.Collections.Specialized.NameValueCollection = context.Request.QueryString
        Dim lsType As String = q("type") & ""
        Dim lsApp As String = q("syncApp") & ""
        Dim lsLastSync As String = q("lastSyncDate") & ""
        Dim lsPath As String = q("path") & ""
        Dim lsId As String = q("id") & ""
        Dim lnDiff As Double = 0
        ' The session check runs before any action. Without a cnGlobal connection every action,
        ' even an unknown one, is answered with 403 and nothing is written.
        If context.Session("cnGlobal") Is Nothing Then
            context.Response.StatusCode = 403
            Exit Sub
        End If
        ' The client clock offset in seconds, worked out by fp_SetDifferenceVariable. It is
        ' computed before dispatch because several sync actions take it as lnDiff; without
        ' clientTime it stays 0.
        If q("clientTime") IsNot Nothing Then lnDiff = fp_SetDifferenceVariable(q("clientTime"))
        ' Every action answers as plain text unless it sets its own type, as GETDASHBOARDFILTERS
        ' does for JSON.
        context.Response.ContentType = "text/plain"
        ' The action is upper-cased, so "lookup" and "LookUp" both match. A missing action becomes
        ' "" and falls to Case Else.
        Select Case (q("action") & "").ToUpper
            Case "LOOKUP"
                ' Autocomplete from a lookup table that a page left in Session: sn is the key the
                ' page's GetItems(this,event,'<key>',...) names (e.g. user_ajax); the "text |. id"
                ' entries that begin with the typed text, one a line.
                SnName = q("sn") & ""
                m_InputDataString = q("q") & ""
                ' A non-numeric or missing max gives 20 entries. For example, max=5 limits the
                ' answer to 5 lines.
                m_MaxRecords = If(IsNumeric(q("max")), CInt(q("max")), 20)
                m_dt = TryCast(context.Session(SnName), DataTable)
                ' When the session holds no DataTable under that key, the response is left empty
                ' with status 200.
                If m_dt Is Nothing Then Exit Sub
                m_DV = New DataView(m_dt)
                ' The typed text is escaped for a DataView LIKE. The quote is doubled and [, * and
                ' % are wrapped in brackets so they match literally, then a trailing * makes a
                ' prefix match. For example, O'[a becomes LIKE 'O''[[]a*'.
                m_DV.RowFilter = m_dt.Columns(0).ColumnName & " LIKE '" & m_InputDataString.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]") & "*'"
                ' The loop stops at whichever is smaller, the matches or the limit. With 3 matches
                ' and max 20 it writes 3 lines; with 50 matches it writes 20.
                For i As Integer = 0 To Math.Min(m_DV.Count, m_MaxRecords) - 1
                    context.Response.Write(m_DV(i)(0).ToString & vbLf)
                Next
            Case "TABLELOOKUP"
                Dim oNative As New SQLNative
                ' The trailing % makes @q a prefix match. For example, q=Ar becomes 'Ar%'.
                oNative.AddParameter("@q", SqlDbType.NVarChar, (q("q") & "") & "%")
                Dim lsSql As String = lf_buildSQL(context)
                ' lf_buildSQL returns "" for a table/column set it does not allow, and then
                ' nothing is written.
                If lsSql = "" Then Exit Sub
                If q("projectId") IsNot Nothing Then
                    Dim lProjectId As Guid
                    ' A projectId that is not a valid GUID leaves lProjectId as Guid.Empty. The
                    ' filter still runs, on that value.
                    Guid.TryParse(q("projectId"), lProjectId)
                    oNative.AddParameter("@project_id", SqlDbType.UniqueIdentifier, lProjectId)
                End If
                ' The WHERE clause is appended after the statement from lf_buildSQL. When
                ' projectId is given, it therefore applies to the derived table t.
                Dim ldt As DataTable = oNative.ExecuteSqlDatatable(lsSql & " WHERE " & q("textFld") & " LIKE @q")
                If ldt Is Nothing Then Exit Sub
                For Each lRow As DataRow In ldt.Rows
                    context.Response.Write(lRow("text").ToString & " |. " & lRow("value").ToString & vbLf)
                Next
            Case "NEWPROJECTNUMBER"
                context.Response.Write(fp_GetNewProjectNumber(q("projectNumber") & ""))
            Case "SAVEDASHBOARDSTATE"
                SaveDashboardState(q("value") & "")
            Case "SAVEDASHBOARDSETTINGS"
                ' Only "1" or "true", in any case, count as checked. Any other value, or none,
                ' stores 0.
                SaveDashboardSettings(q("chk_id") & "", If(q("checked") = "1" OrElse LCase(q("checked")) = "true", 1, 0))
            Case "GETDASHBOARDFILTERS"
                context.Response.ContentType = "application/json"
                GetDashboardFilters(context, q("chart_id") & "", q("form_name") & "")
            Case "RATETAX"
                lf_getRateTax(context)
            Case "TAXPREF"
                ' Val reads the leading number of from. "3x" gives 3, and a missing or non-numeric
                ' value gives 0.
                ff_GetTaxPref(context, Val(q("from")))
            Case "TAXPBILL"
                ff_GetTaxPBill(context, Val(q("from")))
            Case "TASKINUSE"
                context.Response.Write(ff_TaskInUse(q("taskTypeId") & "").ToString)
            Case "DELETETASKTYPE"
                context.Response.Write(ff_DeleteTasksOfType(q("taskTypeId") & "").ToString)
            Case "UPLOADFILE"
                fp_SaveUploadedFile(context.Request.InputStream, lsPath)
            Case "UPLOADEMAILATTACHMENT"
                context.Response.Write(fp_SaveUploadedEmailAttachment(context.Request.InputStream, q("fileName") & "").ToString)
            Case "ADDTODOWNLOADFOLDER"
                fp_AddToDownloadFolder(q("emailId") & "", q("docId") & "", q("fileName") & "", q("attachmentId") & "", lsPath)
            Case "DOWNLOADATTACHMENTS"
                context.Response.Write(fp_DownloadAttachmentsToClient())
            Case "CHECKSYNC"
                context.Response.Write(fp_CheckSyncRequirements())
            Case "CONTROLFILE"
                context.Response.Write(PrepAppleScriptControlFile(lsType, lsLastSync, q("exportFolder") & "", q("attachmentFolder") & "", q("contactApp") & "", q("eventApp") & "", q("emailApp") & "", lnDiff))
            Case "FINDCONTACTS"
                context.Response.Write(fp_FindContactsToSync(lsApp, lsPath, lsLastSync, lsId, lnDiff))
            Case "FINDEVENTS"
                context.Response.Write(fp_FindEventsToSync(lsApp, lsPath, lsLastSync, lsId, lnDiff))
            Case "FINDEMAILS"
                context.Response.Write(fp_FindEmailsToSync(lsApp, lsPath, lsLastSync, lsId, q("attachments") & "", lnDiff))
            Case "UPDATECONTACTS"
                ' The request body is read whole as text and passed on. UPDATECONTACTS and
                ' FINALIZESYNC take their data from the body, not from the query string.
                context.Response.Write(fp_UpdateContactTable(New StreamReader(context.Request.InputStream).ReadToEnd()))
            Case "FINALIZESYNC"
                context.Response.Write(fp_FinalizeSync(lsType, New StreamReader(context.Request.InputStream).ReadToEnd(), lsApp, q("moreEmailInfo") & ""))
            Case "DELETEDITEMS"
                context.Response.Write(fp_PrepDeletedItemsMERFileString(lsType, q("contactSyncId") & "", q("eventSyncId") & "", q("emailSyncId") & "", lsApp))
            Case "CLEARDELETEDITEMS"
                fp_Delete_DeletedItems(lsType, lsApp)
            Case "UPDATELASTSYNCDATE"
                fp_UpdateLastSyncDate(lsType)
            Case "JNLP"
                fp_GenerateJnlp(q("magicString") & "", q("mode") & "", q("baseURL") & "")
            Case Else
                ' Any action not listed, including an empty one, gets 400 with an empty body.
                context.Response.StatusCode = 400
        End Select
    End Sub
    Private Function fp_GetNewProjectNumber(ByRef pProjectNumber As String) As String
        Dim lsSql As String
        Dim lrs As DataTable
        Dim lsProjectNumber As String
        Dim lnPrefId As Guid

        Try

            lsSql = ""
            ' A project marked internal (flag_internal = 1) gets no number, and the caller
            ' receives "".
            If mdlData.gf_ExecuteQueryScalar(
                "SELECT ISNULL(flag_internal,0) FROM Project WHERE Project_Number='" & Replace(pProjectNumber, "'", "''") & "';",
                HttpContext.Current.Session("cnGlobal")) = "1" Then
                fp_GetNewProjectNumber = ""
                Exit Function
            End If

            ' flag_rfp picks the counter. For 0 the preferences column project_number is read;
            ' otherwise rfp_number is read and aliased to project_number, so the later lines read
            ' either one the same way.
            If CInt(mdlData.gf_ExecuteQueryScalar("SELECT ISNULL(flag_rfp,0) FROM Project WHERE Project_Number='" & Replace(pProjectNumber, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                lsSql = "SELECT pref_id,project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
            Else
                lsSql = "SELECT pref_id,rfp_number as project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
            End If

            lsProjectNumber = String.Empty
            lrs = New DataTable
            lrs = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSql)
            ' Only the first preferences row for the session's ol_client is used. Its value is
            ' returned as it is stored, with no increment here.
            lsProjectNumber = lrs.Rows(0).Item("project_number").ToString()
            lnPrefId = lrs.Rows(0).Item("pref_id")

            fp_GetNewProjectNumber = lsProjectNumber

        Catch ex As Exception
            ' On any error, including no preferences row, the error is logged and the function
            ' returns Nothing.
            fp_LogSyncError(ex, "fp_GetNewProjectNumber", "", "", "")
        End Try
    End Function
    Private Sub SaveDashboardState(ByVal paramValue As String)
        Dim lsUserId As String = HttpContext.Current.Session("gs_user_id")
        Dim lsSettingType As String = "DashboardState"
        ' The current DashboardState setting is read before the new value is written for the
        ' session user.
        gf_GetSettings(lsUserId, lsSettingType, "", "String")
        gf_WriteSettings(lsUserId, "DashboardState", paramValue)
    End Sub
    Private Function fp_DownloadAttachmentsToClient() As String
        Try

            Dim lsFiles As String
            fp_DownloadAttachmentsToClient = ""
            ' The Landings folder is resolved relative to the request path. When it does not
            ' exist, "" is returned.
            If Not (System.IO.Directory.Exists(HttpContext.Current.Server.MapPath("../Sync/Landings"))) Then
                fp_DownloadAttachmentsToClient = ""
                Exit Function
            End If
            Dim folder As String = HttpContext.Current.Server.MapPath("../Sync/Landings")

            Dim fname As String
            For Each fname In System.IO.Directory.GetFiles(folder)
                ' Only the file name after the last backslash is kept, each followed by a comma.
                ' For example, files a.pdf and b.doc give "a.pdf,b.doc," before trimming.
                lsFiles = lsFiles & fname.Substring(fname.LastIndexOf("\") + 1) & ","
            Next
            ' The last comma is cut off, so the client gets "a.pdf,b.doc".
            If lsFiles <> "" Then
                If lsFiles.IndexOf(",") > -1 Then
                    lsFiles = lsFiles.Remove(lsFiles.LastIndexOf(","))
                End If
            End If
            fp_DownloadAttachmentsToClient = lsFiles
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_DownloadAttachmentsToClient", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Reads the stream into pBuffer until it is full or the stream ends; returns the number of bytes read.
    ''' </summary>
    Private Shared Function fp_ReadStream(ByVal pInputStr As Stream, ByVal pBuffer() As Byte) As Integer
        Dim lnRead As Integer = 0
        Dim lnCount As Integer
        ' Stream.Read may return fewer bytes than asked for. The loop keeps reading at offset
        ' lnRead until the buffer is full or Read returns 0 at the end of the stream.
        Do While lnRead < pBuffer.Length
            lnCount = pInputStr.Read(pBuffer, lnRead, pBuffer.Length - lnRead)
            If lnCount <= 0 Then Exit Do
            lnRead += lnCount
        Loop
        Return lnRead
    End Function
    Private Function fp_SaveUploadedFile(ByRef pInputStr As Stream, pFileNamePath As String) As String
        Dim lnFileSize As Long
        Dim lbFileData() As Byte
        Dim lsFileNamePath As String
        Try


            ' The upload size comes from the stream's Length. An empty body writes no file at all.
            lnFileSize = pInputStr.Length
            If lnFileSize > 0 Then
                ' ReDim takes the upper bound, so size - 1 gives exactly lnFileSize bytes.
                ReDim lbFileData(lnFileSize - 1)
                Dim lnRead As Integer = fp_ReadStream(pInputStr, lbFileData)
                pInputStr.Close()
                ' Slashes are turned into backslashes so the path splits into folder parts on "\".
                pFileNamePath = pFileNamePath.Replace("/", "\")

                lsFileNamePath = ""
                ' Every part but the last (the file name) is a folder. For C:/a/b/f.txt the parts
                ' are C:, a, b and f.txt; layer 0 keeps C: and is not created, and layers 1 and 2
                ' create C:\a and C:\a\b when they are missing.
                For lnFolderLayer = 0 To pFileNamePath.Split("\").Length - 2
                    If lnFolderLayer = 0 Then
                        lsFileNamePath = pFileNamePath.Split("\")(0)
                        Continue For
                    End If
                    lsFileNamePath = lsFileNamePath & "\" & pFileNamePath.Split("\")(lnFolderLayer)
                    Try
                        If Not System.IO.Directory.Exists(lsFileNamePath) Then
                            ' A failure to create one folder is ignored here. The failure then
                            ' shows up when the FileStream is opened and is logged by the outer
                            ' Catch.
                            MkDir(lsFileNamePath)
                        End If
                    Catch ex As Exception

                    End Try

                Next
                ' FileMode.Create overwrites an existing file. Only lnRead bytes are written, so a
                ' short read does not add trailing zeros.
                Using MyFileStream As System.IO.FileStream = New System.IO.FileStream(pFileNamePath, System.IO.FileMode.Create)
                    MyFileStream.Write(lbFileData, 0, lnRead)
                    MyFileStream.Close()
                End Using

            End If


        Catch ex As Exception
            fp_LogSyncError(ex, "fp_SaveUploadedFile", "", "", "")
        End Try

    End Function
    Private Function fp_SetDifferenceVariable(ByRef pClientCurrentTime As String) As Double
        Dim pClientTime As DateTime
        Dim lnHoursDiff As Double

        Try


            ' The result starts at 0, so an unparsable time or any exception gives no offset.
            fp_SetDifferenceVariable = 0
            pClientTime = Nothing
            If IsDate(pClientCurrentTime) Then
                pClientTime = CDate(pClientCurrentTime)
                ' The difference is in seconds despite the name lnHoursDiff. DateDiff gives server
                ' minus client, and negating it gives client minus server: a client at 10:00:30
                ' with the server at 10:00:00 gives -30, and the function returns 30.
                lnHoursDiff = DateDiff(DateInterval.Second, pClientTime, System.DateTime.Now)
                fp_SetDifferenceVariable = -lnHoursDiff
            End If


        Catch ex As Exception

        End Try

    End Function
    Private Function fp_MakeClientSpecficDateTime(ByRef pDateTimeField As String, ByRef pDateDiffInSec As Double) As String
        Try


        ' Returns SQL text, not a date. For an offset of 30 and field e.start it builds
        ' DateAdd("S",30,e.start), which shifts the column by that many seconds.
        fp_MakeClientSpecficDateTime = "DateAdd(""S""," & pDateDiffInSec & "," & pDateTimeField & ")"

    Catch ex As Exception

    End Try
    End Function

    Private Function fp_CheckSyncRequirements() As String
        Try
            ' Sync options are read for the session user. When there is no row, no check runs and
            ' the function returns Nothing.
            Dim lrsSyncSystem As DataTable = TypeHelper.gf_GetDataTable("SELECT * " & " FROM [user_sync_options] WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Trim & "';")
            If Not (lrsSyncSystem Is Nothing) Then
                If lrsSyncSystem.Rows.Count > 0 Then

                    ' The checks run in a fixed order and the first one that fails returns its
                    ' message. Sync must be on, then the contacts, events and mail apps must each
                    ' be set.
                    If (lrsSyncSystem.Rows(0).Item("use_sync_flag") & "") <> "1" Then
                        Return "You have turned off Sync for the current User in Preferences.""Sync cannot continue."
                    End If

                    If (lrsSyncSystem.Rows(0).Item("sync_folder") & "") = "" Then
                    End If

                    If (lrsSyncSystem.Rows(0).Item("mac_contacts_client") & "") = "" Then
                        Return "You have not specified what Mac App to use for Contact Sync in Preferences. " & vbCrLf & "Sync cannot continue."
                    End If

                    If (lrsSyncSystem.Rows(0).Item("mac_events_client") & "") = "" Then
                        Return "You have not specified what Mac App to use for Event Sync in Preferences. " & vbCrLf & "Sync cannot continue."
                    End If

                    If (lrsSyncSystem.Rows(0).Item("mac_email_client") & "") = "" Then
                        Return "You have not specified what Mac App to use for Mail Sync in Preferences. " & vbCrLf & "Sync cannot continue."
                    End If

                End If
            End If
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_CheckSyncRequirements", "", "", "")
        End Try
    End Function
    Private Sub SaveDashboardSettings(ByVal chk_id As String, ByVal flag_checked As Integer)
        Dim lsHomeValue As String = ""

        Dim lsSql2 As String
        ' Maps the dashboard checkbox id to the home_name stored in the home table. The strings
        ' must match the stored names exactly, spelling included; an unknown id leaves "", which
        ' matches no named row.
        Select Case chk_id
            Case "chkTE"
                lsHomeValue = "TimeExpense"
            Case "chkAandM"
                lsHomeValue = "Appointments"
            Case "chkToDo"
                lsHomeValue = "ToDo"
            Case "chkNews"
                lsHomeValue = "News"
            Case "chkContacts"
                lsHomeValue = "Contacts"
            Case "chkProjects"
                lsHomeValue = "Projects"
            Case "chkInvoicing"
                lsHomeValue = "Invoicing"
            Case "chkProfitability"
                lsHomeValue = "Profitability"
            Case "chkAR"
                lsHomeValue = "AccountsRecievable"
            Case "chkRealization"
                lsHomeValue = "Realization"
            Case "chkTEChart"
                lsHomeValue = "TEChart"
            Case "chkHours"
                lsHomeValue = "Hours"
            Case "chkProjectsPerformance"
                lsHomeValue = "ProjecctPerformance"
            Case "chkConnectedUsers"
                lsHomeValue = "Connected Users"
            Case "chkPayments"
                lsHomeValue = "Payments"
        End Select
        ' Sets flag_system to 1 or 0 for this user's row of that panel. ol_client_id is fixed to 1
        ' in the statement.
        lsSql2 = "UPDATE home set flag_system=" & flag_checked & " WHERE user_id='" &
          HttpContext.Current.Session("gs_user_id") & "'" &
          " AND ol_client_id=1 AND home_name='" & lsHomeValue & "';"

        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql2)
    End Sub

    Private Sub GetDashboardFilters(ByVal context As System.Web.HttpContext, ByVal pChart_id As String, ByVal pForm_name As String)
        Dim lsSql As Object
        Dim lrs As Object
        Dim currGuid As Guid

        ' Guid.Parse throws on an empty or malformed chart_id. No Catch is present, so the request
        ' fails instead of answering "0".
        currGuid = Guid.Parse(pChart_id)
        ' The query always filters on form_name 'Dashboard'. ChargeStatus and reimbStatus default
        ' to 2 when they are NULL.
        lsSql = "SELECT dateFrom, dateTo, userfilter, flagExcludeCurMonth, departmentfilter,flagActiveProjects,filter_range, isnull(ChargeStatus,2) as ChargeStatus,isnull(reimbStatus,2) as reimbStatus, leaderFilter " & " FROM ChartFilters" &
        " WHERE chart_id = '" & currGuid.ToString & "'" &
        " AND user_id = '" & HttpContext.Current.Session("gs_user_id") & "'" &
        " AND form_name = 'Dashboard'"

        lrs = TypeHelper.gf_GetDataTable(lsSql)


        If Not lrs Is Nothing Then
            If lrs.Rows.Count > 0 Then
                ' Only a named range (not empty, not Custom, not -None-) is re-evaluated. Custom
                ' and -None- keep the stored dateFrom and dateTo.
                If lrs.Rows(0).Item("filter_range") & "" <> "" Then
                    If lrs.Rows(0).Item("filter_range") & "" <> "Custom" Then
                        If lrs.Rows(0).Item("filter_range") & "" <> "-None-" Then

                            Dim lsBegDate As Date
                            Dim lsEndDate As Date

                            ' gp_selStaticDate turns the range name into begin and end dates as of
                            ' now. Those overwrite the stored dates in the row before it is sent,
                            ' so a saved range such as a month moves with the calendar.
                            mdlGlobalProcs.gp_selStaticDate(lrs.Rows(0).Item("filter_range") & "", lsBegDate, lsEndDate)
                            lrs.Rows(0).Item("dateFrom") = lsBegDate
                            lrs.Rows(0).Item("dateTo") = lsEndDate

                        End If
                    End If
                End If

                ' The first row, with any recomputed dates, goes out as JSON through
                ' JSONHelper.DataTableToJson and JavaScriptSerializer.
                lrs.TableName = "DashboardChartFilters"
                Dim js As New JavaScriptSerializer
                Dim rows As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(lrs)
                context.Response.Write(js.Serialize(rows))
                Exit Sub
            End If
        End If

        ' "0" signals the client that no filters are saved for this chart and user.
        context.Response.Write("0")

    End Sub
    Private Function lf_buildSQL(ByVal context As System.Web.HttpContext) As String
        ' All three items must be present. Calling ToString on a missing one throws before the
        ' list check is reached.
        Dim tableName As String = context.Request.QueryString("tableName").ToString
        Dim textFld As String = context.Request.QueryString("textFld").ToString
        Dim valueFld As String = context.Request.QueryString("valueFld").ToString
        ' Only the tables and columns the slip boxes look up (fp_SlipLookup); anything else gives "".
        Select Case tableName & "|" & textFld & "|" & valueFld
            ' A listed combination falls through to build the query. Each allowed set names a
            ' table with its display and key columns.
            Case "user_table|clc_user_name|user_id", "project|project_name|project_id", "project_phase|phase_name|project_phase_id", "project_job_code|job_code_name|project_job_code_id"
            Case Else
                Return ""
        End Select
        Dim maxRowDisplayCount As String
        If Not context.Request.QueryString("maxRowDisplayCount") Is Nothing Then
            ' Val then CInt keeps only a leading number: "25abc" gives TOP 25. Without the item
            ' the variable stays Nothing and adds nothing to the statement.
            maxRowDisplayCount = "TOP " & CInt(Val(context.Request.QueryString("maxRowDisplayCount"))) & " "
        End If
        ' With a projectId, the rows of that project alone (@project_id, which the caller adds).
        If Not context.Request.QueryString("projectId") Is Nothing Then
            ' The table is wrapped in a derived table filtered by project. The caller's WHERE on
            ' textFld then applies inside that project only.
            tableName = "(SELECT * FROM " & tableName & " WHERE project_id = @project_id) t"
        End If
        ' For project|project_name|project_id with maxRowDisplayCount=10 and no projectId, this
        ' gives "SELECT distinct TOP 10 project_name as text ,project_id as value From project".
        ' The text and value aliases are the names TABLELOOKUP reads.
        Return "SELECT distinct " & maxRowDisplayCount & textFld & " as text ," & valueFld & "  as value From " & tableName

    End Function

End Class

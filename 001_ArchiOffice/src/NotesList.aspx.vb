Imports System.Data
Imports System.Web.UI.WebControls
Partial Public Class NotesList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared select list that ends in "from ", so callers must append the " Note " alias,
    ''' gs_JoinClaus and any WHERE text. create_Time keeps the rightmost seven characters of the
    ''' style-100 conversion, which ends with the hh:miAM time part. The field is Shared, so every
    ''' request and user reads the same string.
    ''' </summary>
    Public Shared gs_SQL As String = "select distinct note.created_by_id,note.note_id,note.create_date,right(convert(varchar,note.create_date,100),7) as create_Time,value_lists_values.description, project.project_number, project.project_name,convert(nvarchar(MAX),note_comment) as note_comment, [user_table].clc_user_Name,note.clc_contact_name, project.project_id from "
    ''' <summary>
    ''' Every join is a LEFT join, so notes with no project link, contact link, creator or note type
    ''' still appear with NULL columns. No note_contact column is selected, so a note linked to
    ''' several contacts collapses to one row under DISTINCT. A note linked to several projects
    ''' still gives one row per project.
    ''' </summary>
    Public Shared gs_JoinClaus = " Left join note_project on note_project.note_id=note.note_id Left join note_contact on note_contact.note_id=note.note_id " & _
        "Left join project on note_project.project_id=project.project_id Left Outer Join [user_table] on [user_table].user_id=note.created_by_id  " & _
        "Left Outer Join value_lists_values on value_lists_values.vl_values_id=note.pref_note_type_id "
#Region "Page_Load"
    ''' <summary>
    ''' If the session's stored ID no longer matches the current SessionID, the timeout message is
    ''' written and Response.End stops the request, so nothing below runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on every request, postbacks included, so the client
        ' script can always read them.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not Page.IsPostBack Then
            ' The notes security string is fetched once per session and cached.
            ' GrdNotesList_RowDataBound reads its characters 10 and 11.
            If Session("NotesSec") Is Nothing Then
                Session("NotesSec") = Security.gf_getSecurity(Security.SecModules.Notes)
            End If
            ' The grid is bound here only on first load. Postbacks rebind through the paging,
            ' sorting, find and find-all handlers.
            lf_BindGrid()
        End If
    End Sub
#End Region
#Region "Build Grid"
    ''' <summary>
    ''' Picks one of four data sources. _findAll lists every note unfiltered. With no
    ''' requestFromSearch query value and no pFind, notes are filtered by pid or Contact_Id. pFind
    ''' runs a quick search on txtFind. Otherwise the search module binds without SQL.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False) 'BindGrid
        ' lTotalRecords starts as Nothing, which for Single is 0. That is the total sent to the
        ' client when no data source gets set.
        Dim lTotalRecords As Single = Nothing, lsWWhere As String = ""
        Dim dtTable As New DataTable
        If Not Request.QueryString("pid") Is Nothing Then
            ' Single quotes are doubled so the id stays inside the SQL string literal.
            If Not Request.QueryString("pid").ToString = "" Then lsWWhere = " WHERE note_project.project_id='" & Request.QueryString("pid").Replace("'", "''") & "'"
        End If
        If Not Request.QueryString("Contact_Id") Is Nothing Then
            ' Runs after the pid check and replaces lsWWhere outright. When both pid and
            ' Contact_Id are given, only the contact filter applies.
            If Not Request.QueryString("Contact_Id").ToString = "" Then lsWWhere = " WHERE note_contact.contact_id='" & Request.QueryString("Contact_Id").Replace("'", "''") & "'"
        End If
        If _findAll Then
            Search.gf_BindGrid(Me, GrdNotesList, "Note", True, gs_SQL + " Note " + gs_JoinClaus, 15)
        ElseIf Page.Request.QueryString("requestFromSearch") Is Nothing And Not pFind Then
            Search.gf_BindGrid(Me, GrdNotesList, "Note", True, gs_SQL + " Note " + gs_JoinClaus + lsWWhere, 15)
        ElseIf pFind Then
            ' The find box text is matched against these five joined columns: note type, project
            ' number and name, creator name and contact name.
            Dim columnNames() As String = {"value_lists_values.description", "project.project_number", "project.project_name", "[user_table].clc_user_Name", "note.clc_contact_name"}
            GrdNotesList.DataSource = gf_QuickSearchTable(gs_SQL + " Note " + gs_JoinClaus, " Note", columnNames, txtFind.Text.Trim)
            GrdNotesList.DataBind()
        Else
            Search.gf_BindGrid(Me, GrdNotesList, "Note", False, String.Empty, 15)
        End If
        ' Applies the user's saved header sort style after each bind.
        fp_getGridSortOrder()

        ' Counts rows only when a data source was set. The count goes to gf_SetGridTotalRecords
        ' together with the fixed value 25.
        If Not GrdNotesList.DataSource Is Nothing Then
            dtTable = GrdNotesList.DataSource
            lTotalRecords = dtTable.Rows.Count
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('GrdNotesList', " & lTotalRecords & ", 25)", True)
    End Sub
    Private Sub GrdNotesList_DataBinding(sender As Object, e As System.EventArgs) Handles GrdNotesList.DataBinding
        ' Runs on every DataBind, including the DataView bind in sorting. It stores the bound
        ' note_id values as one comma-separated session string, which the print handler reads
        ' back.
        TypeHelper.gf_SetSessionListID(GrdNotesList.DataSource, "note_id", "NotelistIDs", ",")
    End Sub
    Private Sub GrdNotesList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GrdNotesList.PageIndexChanging
        GrdNotesList.PageIndex = e.NewPageIndex
        ' Rebinds in the same mode that produced the current list. A missing ViewState flag
        ' compares as False, so the filtered or search mode is used.
        lf_BindGrid(Me.ViewState("FindAll") = True, Me.ViewState("QuickFind") = True)
    End Sub
    
    ''' <summary>
    ''' Character 10 of the security string governs the user's own notes and character 11 governs
    ''' other users' notes. A "0" blocks editing. Example: the row creator equals gs_user_id and
    ''' character 10 is "0", so the button shows the security message and returns false, which
    ''' cancels the postback.
    ''' </summary>
    Private Sub GrdNotesList_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GrdNotesList.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim _noteID As String = CType(e.Row.FindControl("hdnnoteid"), HiddenField).Value
            Dim _ProjectID As String = CType(e.Row.FindControl("hdnProjectID"), HiddenField).Value
            ' Edit Notes
            If (Session("NotesSec")(10) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) _
                Or (Session("NotesSec")(11) = "0" And Not Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Then
                CType(e.Row.FindControl("btnEditNote"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Notes ','Notes');return false;")
            Else
                ' Otherwise the button opens the note detail page in a fixed-size window, passing
                ' the note id, the creator id and the row's project id.
                CType(e.Row.FindControl("btnEditNote"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectNotesDetailview.aspx?LogPage=Project&FromList=true&noteID=" & _noteID & "&createUserID=" & CType(e.Row.FindControl("hdnuserid"), HiddenField).Value & "&Project_ID=" & _ProjectID & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sorts and rebind the grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub GrdNotesList_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GrdNotesList.Sorting
        ' Rebinds first in the current mode, so DataSource holds a fresh DataTable for the
        ' in-memory sort below.
        If Me.ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            lf_BindGrid(False, Me.ViewState("QuickFind") = True)
        End If
        ' This toggle is a fallback. When the clicked expression matches a grid column, the loop
        ' below overwrites sSortDir from that column's header class.
        If Me.ViewState("sSortDir") IsNot Nothing AndAlso Me.ViewState("sSortDir").ToString() = "Asc" Then
            Me.ViewState("sSortDir") = "Desc"
        Else
            Me.ViewState("sSortDir") = "Asc"
        End If
        Me.ViewState("sortBy") = e.SortExpression
        'This code is to write sorting in setting from here
        Dim sColNo As String
        Dim sSettingName As String
        Dim sSortSettings As String
        Dim dView As DataView
        ' Column 0 is skipped. For the clicked column, gridHeaderNoSort and gridHeaderSortASC both
        ' become DESC, and DESC becomes ASC. Every other sortable column is reset to
        ' gridHeaderNoSort. Example: a column showing gridHeaderSortASC is clicked, so it switches
        ' to DESC and sSortDir becomes "Desc".
        For cnt As Integer = 1 To GrdNotesList.Columns.Count - 1
            If GrdNotesList.Columns(cnt).SortExpression <> "" Then
                If e.SortExpression = GrdNotesList.Columns(cnt).SortExpression Then
                    If GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sColNo = cnt & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sColNo = cnt & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sColNo = cnt & "|" & "gridHeaderSortASC"
                        Me.ViewState("sSortDir") = "Asc"
                    Else
                        GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    GrdNotesList.Columns(cnt).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' One setting per user. Its value has the form "columnIndex|cssClass|sortExpression",
        ' which fp_getGridSortOrder splits back into parts 0, 1 and 2.
        sSettingName = "ListNotesListSortOrder|" & Session("gs_user_Id").ToString
        sSortSettings = sColNo & "|" & Me.ViewState("sortBy")
        'Call global function and write settings in global config table
        gf_WriteSettings("", sSettingName, sSortSettings)

        'Binding the grid
        dView = New DataView(TryCast(GrdNotesList.DataSource, DataTable))
        ' Produces a sort string such as "project_name Desc". The DataView then orders the
        ' already-loaded rows without querying again.
        dView.Sort = e.SortExpression & " " & Me.ViewState("sSortDir").ToString

        GrdNotesList.DataSource = dView
        GrdNotesList.DataBind()
    End Sub
#End Region
    ' Clickable link for Find All
    Private Sub lnkbtnFindAll_Click(sender As Object, e As EventArgs) Handles lnkbtnFindAll.Click
        ' lf_BindGrid receives the flag directly, so the ViewState flag only steers later paging
        ' and sorting. QuickFind is left as is, but GrdNotesList_Sorting checks FindAll first.
        lf_BindGrid(True)
        Me.ViewState("FindAll") = True
    End Sub
    ' Go back to the calling log form
    Private Sub lnk_return_Click(sender As Object, e As EventArgs) Handles lnk_return.Click
        ' Return targets are checked in order: contact log, then notes search, then project log.
        ' When none of those query values is present, no redirect happens.
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" + Request.QueryString("Contact_id") + "&Page=Contact" & "&PanelToShow=Contact_Log.aspx" & "&InnerLink=pnlNotes")
        ElseIf Not Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/NotesSearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/NotesSearch.aspx?Page=Project")
            End If
        ElseIf Not Request.QueryString("pid") Is Nothing Then
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" + Request.QueryString("pid") + "&Page=Project" & "&PanelToShow=ProjectLogs.aspx" & "&InnerLink=pnlNotes")
        End If

    End Sub

#Region "Pre-Render"
    ''' <summary>
    ''' Prerender function is executed before the page is displayed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub NotesList_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim _currentPageURL As String = "page" & "=" & Server.UrlEncode(Request.QueryString("page"))
        'Sets returnpage querystring to the anchor tags for preserving the paging information
        If Not Request.QueryString("page") Is Nothing Then
            ' Appends the page value to each link only if it is not already there. It uses "?" or
            ' "&" depending on whether the link already has a query string.
            If notesListFindLink.HRef.IndexOf(_currentPageURL) = -1 Then
                If notesListFindLink.HRef.IndexOf("?") = -1 Then
                    notesListFindLink.HRef = notesListFindLink.HRef & "?page" & "=" & Server.UrlEncode(Request.QueryString("page"))
                Else
                    notesListFindLink.HRef = notesListFindLink.HRef & "&page" & "=" & Server.UrlEncode(Request.QueryString("page"))
                End If
            End If
            If notesListReFindLink.HRef.IndexOf(_currentPageURL) = -1 Then
                If notesListReFindLink.HRef.IndexOf("?") = -1 Then
                    notesListReFindLink.HRef = notesListReFindLink.HRef & "?page" & "=" & Server.UrlEncode(Request.QueryString("page"))
                Else
                    notesListReFindLink.HRef = notesListReFindLink.HRef & "&page" & "=" & Server.UrlEncode(Request.QueryString("page"))
                End If
            End If
        End If
    End Sub

#End Region

#Region "Grid Sort Order"
    Private Sub fp_getGridSortOrder()
        Try
            Dim sSortSetting As String
            Dim sSortSettingName As String
            Dim sDefaultSort As String = ""
            Dim iSortCol As Integer
            ' Reads the setting written by GrdNotesList_Sorting. With no setting, the sort falls
            ' back to the note_comment column.
            sSortSettingName = "ListNotesListSortOrder|" + Session("gs_user_Id")
            sSortSetting = gf_GetSettings(sDefaultSort, sSortSettingName)
            If sSortSetting = "" Then
                'No settings found.  Setting default sort col name
                Me.ViewState("sortBy") = "note_comment"
            Else
                'Settings found.  Splitting Sort Order and Sort Col Name
                Me.ViewState("sortBy") = sSortSetting.Split("|")(2)
                ' Part 0 is the grid column index and part 1 is that column's header CSS class. A
                ' malformed setting or an out-of-range index throws, and the empty Catch swallows
                ' it.
                iSortCol = CInt(sSortSetting.Split("|")(0))
                GrdNotesList.Columns(iSortCol).HeaderStyle.CssClass = sSortSetting.Split("|")(1)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' The ViewState flags are set after binding, so later paging and sorting repeat the quick
        ' search instead of the find-all list.
        lf_BindGrid(, True)
        Me.ViewState("FindAll") = False
        Me.ViewState("QuickFind") = True
    End Sub

#Region "Print Note list"
    ''' <summary>
    ''' Print Note List
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub lnkPrintNotelist_Click(sender As Object, e As EventArgs) Handles lnkPrintNotelist.Click
        Dim lsOriginalClause As String
        Dim strReportName As String, strWhere As String
        Try
            strReportName = "Note List"
            ' Session keys ignore case, so this reads the comma-separated id list stored under
            ' NotelistIDs when the grid was last bound.
            lsOriginalClause = "NOTEID IN (" & Session("NoteListIDs") & ")"

            Dim lsReportCriteriaString As String = "ReportDocument_" & strReportName
            ' An empty message from PrintReport means the report was prepared. Any exception in
            ' this handler is silently swallowed.
            Dim lsErrMessage As String = report.PrintReport(strReportName, 0, strWhere, Nothing, Nothing, Nothing, False, lsOriginalClause)
            If lsErrMessage = String.Empty Then
                ' The report window opens only when the session holds criteria under
                ' "ReportDocument_Note List". ReportCenter reads them by that session name.
                If Not Session(lsReportCriteriaString) Is Nothing Then
                    'Used for one time clientscript registration to avoid duplication
                    Page.ClientScript.RegisterClientScriptBlock(Me.[GetType](), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(lsReportCriteriaString) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class

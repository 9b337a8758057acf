' Runs a notes search page that hands each search to a shared Search helper and keeps results
' across requests. Page_Load ends the response if the session ID no longer matches, tags lookup
' textboxes with table names, and on first load caches project security and restores earlier
' control values. Each button calls fp_SearchNotes with NEW, REDUCE or EXTEND. NEW replaces the
' result. EXTEND merges it with the session's previous table, and REDUCE takes a set difference
' against it. The query, table and control values go back to session, then the page either reports
' a row count to the report center or transfers to the notes list.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting


Public Class NotesSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set during Page_Load, which runs before the click handlers, so fp_SearchNotes can read it to
    ''' choose between returning a count and transferring.
    ''' </summary>
    Dim bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch means the stored session ID no longer matches this request, so the timeout
        ' message is written and processing stops.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Dim tbl As String = "note_contact"
        ' Each lookup textbox carries the name of the table it belongs to as an HTML attribute.
        txtcontact_id_ft.Attributes.Add("tablename", tbl)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")

        tbl = "project"
        txtproject_number_ft.Attributes.Add("tablename", tbl)
        txtproject_name_ft.Attributes.Add("tablename", tbl)

        tbl = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", tbl)

        Try
            If Not IsPostBack Then
                If Session("ProjectSec") Is Nothing Then
                    ' Cached once per session, and fp_SearchNotes reads position 38 of this value
                    ' on every search.
                    Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
                End If
                ' Restores the search controls from the same session key that fp_SearchNotes fills
                ' after each search.
                Search.gf_InitilizeControlsValues(Me, "NotesSearchFindControl")
            End If

            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                ' Dynamic controls are not kept across postbacks, so this hidden marker is added
                ' on every request from the report center.
                Dim request As New HiddenField
                request.ID = "requestFrom"
                request.Value = "report"
                pnlmain.Controls.Add(request)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Event to hide checkbox from encroaching on values
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        chkbx_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_ModifiedBy_ActiveOnly.Attributes.Add("ignore", "true")
    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        ' The match relies on the ClientID equalling the plain ID. For example, btnReduce gives
        ' BTNREDUCE, but a container-prefixed ID would match no case and no search would run.
        Select Case DirectCast(sender, Button).ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchNotes("NEW")
            Case "BTNREDUCE"
                fp_SearchNotes("REDUCE")
            Case "BTNEXTEND"
                fp_SearchNotes("EXTEND")
        End Select
    End Sub

    Protected Sub fp_SearchNotes(ByVal pSearchType As String)
        Try
            Dim lsfilenm As String = "../ListForms/NotesList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter Then
                lsfilenm = Search.ReportCenterURL
            End If
            'related table list will be used foorming where condition of sql
            Dim lo_searchnotes As New Search

            'adding tables into related table list
            lo_searchnotes.ListOfRelation.Add("user_table")
            lo_searchnotes.ListOfRelation.Add("note_project")
            lo_searchnotes.ListOfRelation.Add("project")
            lo_searchnotes.ListOfRelation.Add("pref_note_type")

            Dim lsTempSQL As String = String.Empty
            Dim lDs As DataTable = Nothing
            Dim lsAddwhereclaus As String

            lsAddwhereclaus = String.Empty

            ' A "0" at position 38 limits results to notes the current user created. Quotes are
            ' doubled, so a user ID of O'Neil becomes O''Neil and stays inside the literal.
            If Session("ProjectSec")(38) = "0" Then
                lsAddwhereclaus = " Where Notes.created_by_id='" + Session("gs_user_id").ToString.Replace("'", "''") + "'"
            End If

            ' Force new if no search has been done before.
            If Session("PreviousSearchQueryNotes") = Nothing Then
                ' EXTEND and REDUCE need the stored query to rebuild the earlier result, so
                ' without one the search falls back to a new search.
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim lo_dt As DataTable = Nothing
                'getting previous search table in lo_dt 
                If Session("dtPreviousSearchTableNotes") Is Nothing Then
                    ' When no table is cached, the previous result is rebuilt by re-running the
                    ' saved SQL.
                    lo_dt = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryNotes").ToString)
                Else
                    lo_dt = Session("dtPreviousSearchTableNotes")
                End If
                lDs = lo_searchnotes.SearchResultSet(Me, NotesList.gs_SQL, "note", NotesList.gs_JoinClaus, lsAddwhereclaus, lsTempSQL, "EXTEND", "")

                'Save the previous search
                If lDs IsNot Nothing Then
                    Session("PreviousSearchQueryNotes") = lsTempSQL
                    ' Merge adds the earlier rows and ToTable(True) removes duplicates, so a note
                    ' matched by both searches appears once.
                    lDs.Merge(lo_dt)
                    Session("dtPreviousSearchTableNotes") = lDs.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableNotes")
                Else
                    Search.SearchedDataTable = lo_dt
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim lo_dt As DataTable = Nothing
                'getting previous search table in lo_dt 
                If Session("dtPreviousSearchTableNotes") Is Nothing Then
                    lo_dt = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryNotes").ToString)
                Else
                    lo_dt = Session("dtPreviousSearchTableNotes")
                End If
                lDs = lo_searchnotes.SearchResultSet(Me, NotesList.gs_SQL, "note", NotesList.gs_JoinClaus, lsAddwhereclaus, lsTempSQL, "", "")
                Session("PreviousSearchQueryNotes") = lsTempSQL

                'Save the previous search
                If lDs IsNot Nothing Then

                    Session("PreviousSearchQueryNotes") = lsTempSQL
                    Dim dtReduced As DataTable = Nothing
                    ' Except compares every column value and keeps earlier rows absent from the
                    ' new result. For example, 10 earlier rows with 3 matched now leaves 7.
                    Dim result As IEnumerable(Of DataRow) = lo_dt.AsEnumerable.[Except](lDs.AsEnumerable, DataRowComparer.Default)
                    If result IsNot Nothing Then
                        If result.Count > 0 Then
                            dtReduced = result.CopyToDataTable
                        Else
                            ' Clone keeps the columns with no rows, so an empty reduction still
                            ' has a usable schema.
                            dtReduced = lo_dt.Clone()
                        End If
                    End If
                    Session("dtPreviousSearchTableNotes") = dtReduced
                    If dtReduced IsNot Nothing Then
                        Search.SearchedDataTable = dtReduced
                    Else
                        Search.SearchedDataTable = lo_dt
                    End If
                    ' Only the REDUCE path calls FillSearchedResultSet.
                    SearchedResultSet.FillSearchedResultSet(Me, "note", Search.SearchedDataTable)
                End If

            ElseIf pSearchType = "NEW" Then
                'When append is false
                Session("PreviousSearchQueryNotes") = Nothing
                lo_searchnotes.ListOfRelation.AddRange(New String() {"note_project", "note_contact", "project", "user_table", "value_lists_values", "note"})
                lDs = lo_searchnotes.SearchResultSet(Me, NotesList.gs_SQL, "note", NotesList.gs_JoinClaus, lsAddwhereclaus, lsTempSQL, "", "")
                Session("PreviousSearchQueryNotes") = lsTempSQL
                ' Clearing the cache makes the next EXTEND or REDUCE rebuild its base table from
                ' the query just saved.
                Session("dtPreviousSearchTableNotes") = Nothing
                Search.SearchedDataTable = lDs
            End If
            Session("NotesSearchFindControl") = lo_searchnotes.PageControlsWithValues
            Session("NotesSearchFindControlHidden") = lo_searchnotes.PageControlsWithHiddenFields
            If bRequestFromReport Then
                Dim iCount As Integer = 0
                ' When the new search returns nothing, the count stays 0 even if a previous table
                ' exists.
                If Not IsNothing(lDs) AndAlso Not IsNothing(Search.SearchedDataTable) Then
                    iCount = Search.SearchedDataTable.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Page.GetType, "close", "<script>fp_SetRecordCount(" & iCount & ");</script>")
                ' The flag is reset so that later searches go back to the list page.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer runs the list page within this same request, so the browser
                ' keeps the search page URL.
                Server.Transfer(lsfilenm)
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class

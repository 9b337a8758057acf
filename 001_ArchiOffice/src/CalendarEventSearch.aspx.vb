' A calendar event search page that layers search conditions over EventList's SQL and runs a new,
' extended or reduced search through Search. It keeps the query text and the result table in
' session so the next search can combine with them. Page_Load restores earlier control values and
' marks report-center requests, and PreRender tags filter controls with their table names. One
' click handler maps the three buttons to a search mode. fp_SearchCalendarEvents puts the outcome
' in Search.SearchedDataTable, then either sends a record count back to the report center or
' transfers to the event list.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Linq
Imports System.Data

Public Class CalendarEventSearch
    Inherits System.Web.UI.Page
    Dim gs_SQL
    Private bRequestFromReport As Boolean
    Public Sub New()
        ' Wraps EventList's query as a derived table aliased E, so the conditions
        ' Search.SearchResultSet adds filter over that query's columns.
        gs_SQL = " Select * From (" + EventList.gs_SQL + " ) E "
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not IsPostBack Then
                ' Only on first load, refills controls from the values saved under this session
                ' key at the end of the previous search.
                Search.gf_InitilizeControlsValues(Me, "CalendarSearchFindControl")
            End If

            ' The hidden field requestFrom=report is rendered inside pnlmain, and
            ' bRequestFromReport later chooses between sending a record count and transferring.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hdnRequestFromReportCenter As New System.Web.UI.WebControls.HiddenField
                hdnRequestFromReportCenter.ID = "requestFrom"
                hdnRequestFromReportCenter.Value = "report"
                Me.pnlmain.Controls.Add(hdnRequestFromReportCenter)
            End If

            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Catch ex As Exception

        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim strTableName As String

        strTableName = "event_attendee"
        ' strTableName is reassigned before each group, so both project fields are tagged with
        ' project and the user-name field with event_attendee.
        txtclc_user_name_ft.Attributes.Add("tablename", strTableName)

        strTableName = "user_sync_event"
        chkflag_for_search_ft.Attributes.Add("tablename", strTableName)

        strTableName = "project"
        Me.txtproject_name_fm.Attributes.Add("tablename", strTableName)
        Me.txtproject_number_fm.Attributes.Add("tablename", strTableName)

        strTableName = "event_type"
        Me.txtname_fm.Attributes.Add("tablename", strTableName)

        txtcreated_by_id.Attributes.Add("HiddenField", "hdncreated_by_id")

        chkbx_ActiveOnly.Attributes.Add("ignore", "true")

    End Sub
    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        ' Dispatches on the upper-cased ClientID, so a button whose ClientID is none of these
        ' three values runs no search.
        Select Case CType(sender, WebControls.Button).ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchCalendarEvents("NEW")
            Case "BTNREDUCE"
                fp_SearchCalendarEvents("REDUCE")
            Case "BTNEXTEND"
                fp_SearchCalendarEvents("EXTEND")
        End Select
    End Sub
    Private Sub fp_SearchCalendarEvents(pSearchType As String)
        Try
            Dim lsRedirectPage As String = "../cal/EventList.aspx?Page=Calendar&requestFromSearch=true"
            Session("CalFilterBY") = Nothing
            If Search.gb_RequestFromReportCenter = True Then
                lsRedirectPage = Search.ReportCenterURL
            End If
            Dim objSearch As New Search
            Dim strSQLQuery As String = String.Empty
            Dim dtSearchedResult As DataTable = Nothing

            ' With no saved query there is nothing to extend or reduce, so any mode falls back to
            ' a new search.
            If Session("PreviousSearchQueryCal") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtPrevResult As DataTable = Nothing
                ' Previous rows come from the cached table when present, otherwise the saved query
                ' is run again.
                If Session("dtPreviousSearchTableCal") Is Nothing Then
                    dtPrevResult = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryCal").ToString)
                Else
                    dtPrevResult = CType(Session("dtPreviousSearchTableCal"), DataTable)
                End If
                dtSearchedResult = objSearch.SearchResultSet(Me, gs_SQL, "event", "", "", strSQLQuery, "EXTEND")
                If dtSearchedResult IsNot Nothing Then
                    Session("PreviousSearchQueryCal") = strSQLQuery
                    dtSearchedResult.Merge(dtPrevResult)
                    ' Merge appends the previous rows and ToTable(True) keeps distinct rows, so
                    ' previous {A,B} extended by {B,C} gives {A,B,C}.
                    Session("dtPreviousSearchTableCal") = dtSearchedResult.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableCal"), DataTable)
                Else
                    ' When the search returns Nothing, the previous rows stay the result and the
                    ' saved query is left unchanged.
                    Search.SearchedDataTable = dtPrevResult
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtSearchedOnPrevResult As DataTable = Nothing
                If Session("dtPreviousSearchTableCal") Is Nothing Then
                    dtSearchedOnPrevResult = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryCal").ToString)
                Else
                    dtSearchedOnPrevResult = CType(Session("dtPreviousSearchTableCal"), DataTable).DefaultView.ToTable(True)

                End If
                dtSearchedResult = objSearch.SearchResultSet(Me, gs_SQL, "event", "", "", strSQLQuery, "REDUCE")
                If dtSearchedResult IsNot Nothing Then
                    Session("PreviousSearchQueryCal") = strSQLQuery
                    Dim dtReducedSearch As DataTable = Nothing
                    ' Except with DataRowComparer matches rows by column values, removing every
                    ' previous row the new search found: previous {A,B,C} reduced by {B} gives
                    ' {A,C}.
                    Dim results = dtSearchedOnPrevResult.AsEnumerable.Except(dtSearchedResult.AsEnumerable, DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so the reduced table is an
                    ' empty copy of the previous one when every row is removed.
                    If Not results Is Nothing AndAlso results.Count > 0 Then
                        dtReducedSearch = results.CopyToDataTable
                    Else
                        dtReducedSearch = dtSearchedOnPrevResult.Clone()
                    End If
                    Session("dtPreviousSearchTableCal") = dtReducedSearch
                    If Not dtReducedSearch Is Nothing Then
                        Search.SearchedDataTable = dtReducedSearch
                    Else
                        Search.SearchedDataTable = dtSearchedOnPrevResult
                    End If
                    ' Only the reduce path fills the result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "event", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' The saved query is replaced by the text SearchResultSet returns through
                ' strSQLQuery, and the cached table is dropped so the next extend or reduce
                ' re-runs that query.
                Session("PreviousSearchQueryCal") = Nothing
                dtSearchedResult = objSearch.SearchResultSet(Me, gs_SQL, "event", "", "", strSQLQuery, "")
                Session("PreviousSearchQueryCal") = strSQLQuery
                Session("dtPreviousSearchTableCal") = Nothing
                Search.SearchedDataTable = dtSearchedResult
            End If
            ' These saved values are what Page_Load restores on the next first load.
            Session("CalendarSearchFindControl") = objSearch.PageControlsWithValues
            If bRequestFromReport Then
                Dim recCount As Integer = 0
                ' For extend and reduce this counts only the rows of this search, not the combined
                ' table.
                If Not IsNothing(dtSearchedResult) Then
                    recCount = dtSearchedResult.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType, "close", "<script>fp_SetRecordCount(" & recCount & ");</script>")
                ' Reset so that a later search not started from the report center transfers
                ' normally.
                Search.gb_RequestFromReportCenter = False
            Else
                Server.Transfer(lsRedirectPage)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

' Drives a time-entry search page. On first load it restores saved control values and the
' department label. Each search button builds a filter scoped to the client, and to the current
' user when full view rights are missing, then runs it through Search and combines the rows with
' the previous result. Session key "PreviousSearchQueryTime" holds the last query text and
' "dtPreviousSearchTableTime" the last combined table, which EXTEND merges with and REDUCE
' subtracts from. The outcome is published via Search.SearchedDataTable, then either sent to the
' report-center opener as a record count or followed by a redirect to the time list.
Imports System.Data.SqlClient
Imports System.Web
Public Class TimeSearch
    Inherits System.Web.UI.Page
    Private bRequestFromReport As Boolean ' flag for if request from report center

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored "ID" and the live session id writes the expiry message and
        ' ends the response, so nothing after this block runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Restoring saved values only on first load keeps them from overwriting what the user
            ' posted back.
            If Not IsPostBack Then
                Search.gf_InitilizeControlsValues(Me, "TimeSearchFindControl")
                fp_getDepartmentCustomLabel()
            End If
            ' The hidden field is added again on every request because dynamically added controls
            ' are not recreated on postback.
            If Search.gb_RequestFromReportCenter Then  ' if request from report center, register a hidden fiedl
                bRequestFromReport = True
                Dim hdn As New HiddenField
                hdn.ID = "requestFrom"
                hdn.Value = "report"
                pnlmain.Controls.Add(hdn)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub fp_getDepartmentCustomLabel()
        ' The client's custom department label replaces the default text only when the query
        ' returns a non-empty value.
        Dim sSQL As String = "Select department FROM preferences WHERE ol_client_id = " & Session("gs_ol_client") & ";"
        Dim sReturnedValue As String = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        If sReturnedValue IsNot Nothing Then
            If sReturnedValue <> "" Then
                lblProjDepartment.Text = sReturnedValue
            End If
        End If
    End Sub
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Dim sTableName As String = "project"
        ' Each control gets a tablename attribute naming the table its value belongs to; each
        ' reassignment of sTableName applies only to the controls after it.
        txtstatus_fm.Attributes.Add("tablename", sTableName)
        rdoproject_type_display_ft.Attributes.Add("tablename", sTableName)
        txtproject_name_fm.Attributes.Add("tablename", sTableName)
        txtproject_number_fm.Attributes.Add("tablename", sTableName)
        txtclc_project_type_name_fm.Attributes.Add("tablename", sTableName)
        txtdepartment_fm.Attributes.Add("tablename", sTableName)
        sTableName = "value_lists_values"
        sTableName = "Project"
        txtprinciple_id_fm.Attributes.Add("tablename", sTableName)
        sTableName = "project_job_code"
        rdoflag_cap_ft.Attributes.Add("tablename", sTableName)
        sTableName = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", sTableName)

        txthours.Attributes.Add("MatchType", "exect")
        txtproject_number_fm.Attributes.Add("MatchType", "exect")
        txtstatus_fm.Attributes.Add("MatchType", "exect")
        txtdepartment_fm.Attributes.Add("MatchType", "exect")

        chkbx_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Approver_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Leader_ActiveOnly.Attributes.Add("ignore", "true")
        chkPriciple_id.Attributes.Add("ignore", "true")

    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As System.EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        ' Dispatch compares the upper-cased ClientID, so a button whose client id differs from
        ' these three strings matches no case and runs no search.
        Select Case DirectCast(sender, Button).ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchTime("NEW")  'first search
            Case "BTNREDUCE"
                fp_SearchTime("REDUCE")  'second search to reduce
            Case "BTNEXTEND"
                fp_SearchTime("EXTEND") 'second search to extend
        End Select
    End Sub
    Private Sub fp_SearchTime(pSearchType As String)
        Try
            Dim sRedirectPage As String = "../TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true"
            Dim EditSearch As New Search
            EditSearch.ListOfRelation.Add("user_table")
            EditSearch.ListOfRelation.Add("project_job_code")
            EditSearch.ListOfRelation.Add("project")
            Dim sSearchQuery As String = String.Empty   'replacment for lastcommand in the original code
            Dim dt As DataTable = Nothing
            ' Every search is limited to the current client's rows.
            Dim sAddWhere As String = "WHERE time_expense.ol_client_id = " & Session("gs_ol_client") & " "
            ' A user needs both view_all and view_hours_all to see other users' entries; lacking
            ' either one limits results to their own user_id.
            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                sAddWhere = sAddWhere & "AND time_expense.user_id='" & Session("gs_user_id").ToString & "' "
            End If
            ' With no previous query in session, EXTEND and REDUCE both fall back to a NEW search.
            If Session("PreviousSearchQueryTime") = Nothing Then pSearchType = "NEW"
            If pSearchType = "EXTEND" Then 'second search and add to the first searc
                Dim dtPrev As DataTable = Nothing
                ' The cached combined table is preferred; without it the previous rows are rebuilt
                ' by running the stored query text.
                If Session("dtPreviousSearchTableTime") Is Nothing Then
                    dtPrev = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTime").ToString)
                Else
                    dtPrev = Session("dtPreviousSearchTableTime")
                End If
                dt = EditSearch.SearchResultSet(Me, TEList.gs_SQL, "time_expense", TEList.gs_JoinSQL, sAddWhere, sSearchQuery, "EXTEND", "")
                If dt IsNot Nothing Then
                    Session("PreviousSearchQueryTime") = sSearchQuery
                    ' Keying both tables on time_expense_id makes Merge match rows by id, so rows
                    ' found by both searches appear once: previous ids 1,2 plus new ids 2,3 give
                    ' 1,2,3.
                    dt.PrimaryKey = New DataColumn() {dt.Columns("time_expense_id")}
                    dtPrev.PrimaryKey = New DataColumn() {dtPrev.Columns("time_expense_id")}
                    dt.Merge(dtPrev)
                    ' A copy of the merged view is cached so the next EXTEND or REDUCE builds on
                    ' this combined set.
                    Session("dtPreviousSearchTableTime") = dt.DefaultView.ToTable
                    Search.SearchedDataTable = Session("dtPreviousSearchTableTime")
                Else
                    ' When the new search returns Nothing, the previous rows are shown and the
                    ' session cache is left as it was.
                    Search.SearchedDataTable = dtPrev
                End If
            ElseIf pSearchType = "REDUCE" Then  'second search AND then retrieve what is not in the first one
                Dim dtPrev As DataTable = Nothing
                If Session("dtPreviousSearchTableTime") Is Nothing Then
                    dtPrev = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTime").ToString)
                Else
                    dtPrev = Session("dtPreviousSearchTableTime")
                End If
                dt = EditSearch.SearchResultSet(Me, TEList.gs_SQL, "time_expense", TEList.gs_JoinSQL, sAddWhere, sSearchQuery, "", "")
                If dt IsNot Nothing Then
                    Session("PreviousSearchQueryTime") = sSearchQuery
                    Dim dtNew As DataTable = Nothing
                    ' Except with DataRowComparer compares every column value, keeping previous
                    ' rows the new search did not return: previous ids 1,2,3 and new id 2 leave
                    ' 1,3.
                    Dim query = dtPrev.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so an empty difference gives
                    ' an empty copy of the previous table.
                    If query IsNot Nothing AndAlso query.Count > 0 Then
                        dtNew = query.CopyToDataTable
                    Else
                        dtNew = dtPrev.Clone()
                    End If
                    ' An empty reduction stores an empty table, so the next EXTEND or REDUCE starts
                    ' from no rows.
                    Session("dtPreviousSearchTableTime") = dtNew
                    If dtNew IsNot Nothing Then 'fill searched result set with reduce result of this search
                        Search.SearchedDataTable = dtNew
                    Else  ' fill the result set table with previous search since reduced search returns empty result set
                        Search.SearchedDataTable = dtPrev
                    End If
                    ' REDUCE pushes its reduced table to the shared result set here, and the next
                    ' line makes the record count reflect the reduced rows.
                    SearchedResultSet.FillSearchedResultSet(Me, "time_expense", Search.SearchedDataTable)
                    dt = Search.SearchedDataTable
                End If
            ElseIf pSearchType = "NEW" Then
                ' The previous query is cleared before searching, so a NEW search never builds on
                ' an earlier one.
                Session("PreviousSearchQueryTime") = Nothing
                dt = EditSearch.SearchResultSet(Me, TEList.gs_SQL, "time_expense", TEList.gs_JoinSQL, sAddWhere, sSearchQuery, "", "")
                Session("PreviousSearchQueryTime") = sSearchQuery
                ' Dropping the cached table makes a later EXTEND or REDUCE rebuild previous rows
                ' from the query just stored.
                Session("dtPreviousSearchTableTime") = Nothing
                Search.SearchedDataTable = dt
            End If
            ' Saved control values are what the first-load restore in Page_Load reads back.
            Session("TimeSearchFindControl") = EditSearch.PageControlsWithValues
            If bRequestFromReport Then    ' if request from report center, try to close the search window and update the result list (searched datatable)
                Dim iRecord As Integer = 0
                ' The record count stays 0 when the search returned no table.
                If Not IsNothing(dt) Then iRecord = dt.Rows.Count
                ClientScript.RegisterStartupScript(Page.GetType, "close", "<script>fp_SetRecordCount(" & iRecord & ");</script>")
                Search.gb_RequestFromReportCenter = False  ' reset the request from report center to false so that redirect to list page can occur if search again
            Else
                If Not Search.gb_RequestFromReportCenter Then  ' only redirect if request is not from report center
                    ' Response.Redirect ends the response by default, raising
                    ' ThreadAbortException, which the catch below passes on unchanged.
                    Response.Redirect(sRedirectPage)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class

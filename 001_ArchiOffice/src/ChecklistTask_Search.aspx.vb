''' <summary>
''' Runs the checklist task search page and hands its results to the task list or to the report
''' center. Page_Load checks the session, restores the last criteria on first load, and marks
''' report-center requests. PreRender tags each criteria control with the table and match rules the
''' shared Search class reads. The three buttons all call fp_SearchTask. It runs a new search, or
''' widens or narrows the previous one, using the query and result table kept in session under
''' PreviousSearchQueryTask and dtPreviousSearchTableTask.
''' </summary>
Public Class ChecklistTaskSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load and read later in the same request by fp_SearchTask, so it reflects only
    ''' the current request.
    ''' </summary>
    Dim bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored "ID" that differs from the current session ID means the session was replaced,
        ' so a timeout message is written and Response.End stops the rest of the page.
        If Me.Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Always register Flavor & Mode- necessary for the proper funcionality of menu. 
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' Only the first load restores criteria, from the values fp_SearchTask saved under
            ' "TaskSearchFindControl"; on postbacks the controls keep their own posted values.
            If Page.IsPostBack = False Then
                Search.gf_InitilizeControlsValues(Me, "TaskSearchFindControl")
            End If

            ' The hidden field is added on every load because dynamically added controls are not
            ' rebuilt on postback, and client script needs it on each response.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                'LOGIC TO BUILD A HIDDEN FIELD TO IDENTY IF 'Task SEARCH' REQUEST IS FROM 'REPORT CENTER'
                Dim txthidden As New HiddenField()
                txthidden.ID = "requestFrom"
                txthidden.Value = "report"
                pnlmain.Controls.Add(txthidden)
            End If
        Catch ex As Exception
            'Responding to a Browser Back Error on Search
        End Try

        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Implement AO Text box based search
        Dim sTableName As String
        sTableName = "project"
        ' The "tablename" attribute ties each criteria control to the table its column lives in;
        ' the project-type box, flags, number, name and status all point at "project".
        txtproject_type_id_ft.Attributes.Add("tablename", sTableName)
        txtproject_type_id_ft.Attributes.Add("HiddenField", "hdnproject_type_id") 'used on Grid
        chkflag_billable_ft.Attributes.Add("tablename", sTableName)
        chkflag_rfp_ft.Attributes.Add("tablename", sTableName)
        chkflag_internal_ft.Attributes.Add("tablename", sTableName)

        txtproject_number_ft.Attributes.Add("tablename", sTableName)
        txtproject_Name_ft.Attributes.Add("tablename", sTableName)
        ' Number and name get the "exect" match type, used as it stands, instead of the default
        ' matching.
        txtproject_number_ft.Attributes.Add("MatchType", "exect")
        txtproject_Name_ft.Attributes.Add("MatchType", "exect")

        sTableName = "project_phase"
        txtphase_name_ft.Attributes.Add("tablename", sTableName)

        sTableName = "project_task_type"
        txtdescription_ft.Attributes.Add("tablename", sTableName)

        sTableName = "project_task_user"
        txtuser_id_ft.Attributes.Add("tablename", sTableName)
        txtuser_id_ft.Attributes.Add("HiddenField", "hdnuser_id_ft") 'used on Grid

        sTableName = "project_task_contact"
        txtcontact_id_ft.Attributes.Add("tablename", sTableName)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft") 'used on Grid

        txtcompleted_by_id.Attributes.Add("HiddenField", "hdncompleted_by_id") 'used on Grid

        sTableName = "project"
        txtStatus_ft.Attributes.Add("tablename", sTableName)
        txtStatus_ft.Attributes.Add("MatchType", "exect")

        ' These two checkboxes carry an "ignore" marker instead of a table name.
        chkbx_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Responsible_ActiveOnly.Attributes.Add("ignore", "true")
    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        ' Dispatch relies on each button's ClientID equalling its plain ID; a prefixed ClientID
        ' would match no case and nothing would run.
        Select Case CType(sender, Button).ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchTask("NEW")
            Case "BTNREDUCE"
                fp_SearchTask("REDUCE")
            Case "BTNEXTEND"
                fp_SearchTask("EXTEND")
        End Select

    End Sub
    Private Sub fp_SearchTask(ByVal pSearchType As String)
        Try
            Dim URLSearchQuery As String = "../ListForms/TaskList.aspx?requestFromSearch=true"

            If Search.gb_RequestFromReportCenter = True Then
                URLSearchQuery = Search.ReportCenterURL
            End If

            'Current Active Search
            Dim oSearch As New Search
            oSearch.ListOfRelation.Add("project_phase")
            oSearch.ListOfRelation.Add("project")
            Dim strSearchResult As String = String.Empty
            Dim dtTaskShow As DataTable = Nothing

            ' With no saved query there is nothing to extend or reduce, so any button behaves as a
            ' new search.
            If Session("PreviousSearchQueryTask") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim dtPreviousSearchTableTask As DataTable = Nothing

                ' The cached result table is preferred; otherwise the saved SQL is run again to
                ' rebuild it.
                If Session("dtPreviousSearchTableTask") Is Nothing Then
                    dtPreviousSearchTableTask = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTask").ToString)
                Else
                    dtPreviousSearchTableTask = Session("dtPreviousSearchTableTask")
                End If

                dtTaskShow = oSearch.SearchResultSet(Me, TaskList.gs_SQL, "project_task", TaskList.gs_JoinClaus, String.Empty, strSearchResult, "EXTEND", "")

                If Not dtTaskShow Is Nothing Then
                    Session("PreviousSearchQueryTask") = strSearchResult
                    ' New rows are merged into the old ones and ToTable(True) keeps distinct rows.
                    ' For example, 10 previous rows plus 4 new ones, 2 of them shared, give 12
                    ' rows.
                    dtTaskShow.Merge(dtPreviousSearchTableTask)
                    dtTaskShow = dtTaskShow.DefaultView.ToTable(True)
                    Session("dtPreviousSearchTableTask") = dtTaskShow
                    Search.SearchedDataTable = Session("dtPreviousSearchTableTask")
                Else
                    ' When the search yields no table, the previous results are shown and session
                    ' state is left untouched.
                    Search.SearchedDataTable = dtPreviousSearchTableTask
                End If

            ElseIf pSearchType = "REDUCE" Then

                Dim dtPreviousSearchTableTask As DataTable = Nothing

                If Session("dtPreviousSearchTableTask") Is Nothing Then
                    dtPreviousSearchTableTask = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTask").ToString)
                Else
                    dtPreviousSearchTableTask = Session("dtPreviousSearchTableTask")
                End If

                dtTaskShow = oSearch.SearchResultSet(Me, TaskList.gs_SQL, "project_task", TaskList.gs_JoinClaus, String.Empty, strSearchResult, "", "")

                If Not dtTaskShow Is Nothing Then
                    Session("PreviousSearchQueryTask") = strSearchResult
                    Dim dtResult As DataTable = Nothing

                    ' Except compares every column value, so previous rows that also match the new
                    ' criteria are dropped. For example, 10 previous rows with 3 matched leave 7.
                    Dim result As IEnumerable(Of DataRow) = dtPreviousSearchTableTask.AsEnumerable().Except(dtTaskShow.AsEnumerable, DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so the empty case is handled
                    ' separately.
                    If Not result Is Nothing AndAlso result.Count > 0 Then
                        dtResult = result.CopyToDataTable
                    Else
                        dtResult = dtPreviousSearchTableTask.Clone()
                    End If
                    ' When every previous row matched, an empty table with the previous columns is
                    ' stored and shown.
                    Session("dtPreviousSearchTableTask") = dtResult

                    If Not dtResult Is Nothing Then
                        Search.SearchedDataTable = dtResult
                    Else
                        Search.SearchedDataTable = dtPreviousSearchTableTask.Clone()
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "project_task", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' The old query is cleared first, then replaced. Dropping the cached table makes
                ' the next extend or reduce rebuild it from this query.
                Session("PreviousSearchQueryTask") = Nothing
                dtTaskShow = oSearch.SearchResultSet(Me, TaskList.gs_SQL, "project_task", TaskList.gs_JoinClaus, String.Empty, strSearchResult, "", "")
                Session("PreviousSearchQueryTask") = strSearchResult
                Session("dtPreviousSearchTableTask") = Nothing
                Search.SearchedDataTable = dtTaskShow
            End If

            ' Saved so Page_Load can refill the criteria when the page is next opened.
            Session("TaskSearchFindControl") = oSearch.PageControlsWithValues

            If bRequestFromReport = True Then
                Dim iTotalRowCount As Integer = 0
                If Not IsNothing(dtTaskShow) Then
                    iTotalRowCount = dtTaskShow.Rows.Count
                End If
                ' The row count comes from dtTaskShow, the table from the latest query, or 0 when
                ' it is Nothing, and is passed to the client function fp_SetRecordCount.
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iTotalRowCount & ");</script>")

                ' Resetting the flag sends later searches to the task list.
                Search.gb_RequestFromReportCenter = False
            Else

                ' Server.Transfer ends this request and hands it to the task list, or to the
                ' report center URL when the search began there.
                Server.Transfer(URLSearchQuery)
            End If
        Catch ex As Exception
            'Responding to a Browser Back Error on Search
        End Try

    End Sub

End Class

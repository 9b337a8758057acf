' Runs the submittal search form, turning the entered criteria into a result table that is either
' shown in the submittals list or counted for the report center. Page_Load checks the session,
' tags the lookup boxes and, on first load, restores the criteria saved by the previous search.
' The three search buttons share one handler, which calls fp_SearchSubmittals with NEW, REDUCE or
' EXTEND. Across requests, three session keys carry the previous query text, the previous result
' table and the control values. Search.SearchedDataTable hands the final table on to the next
' page.
Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Public Class SubmittalsSearch
    Inherits System.Web.UI.Page

    'page property and declaration starts here
    Dim bRequestFromReport As Boolean
    'page property and declaration stops here

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the session does not hold its own ID, the session has ended, so a timeout message
        ' is written and the response stops before any control is set up.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)

        ' Each lookup box gets the name of the table it looks up in, and some get the hidden field
        ' paired with them; the status box uses V1 rather than sHelpTable.
        Dim sHelpTable As String
        sHelpTable = "submittal_contact"
        txtcontact_id_ft.Attributes.Add("tablename", sHelpTable)
        txtcontact_id_ft.Attributes.Add("tablename", sHelpTable)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        sHelpTable = "project"
        txtproject_number_ft.Attributes.Add("tablename", sHelpTable)
        txtproject_name_ft.Attributes.Add("tablename", sHelpTable)
        sHelpTable = "value_lists_values"
        txtstatus_id_ft.Attributes.Add("tablename", "V1")
        txtsubmittal_type_id_ft.Attributes.Add("tablename", sHelpTable)
        txtcreated_by_id.Attributes.Add("HiddenField", "hdncreated_by_id")
        txtresponsible_user_id.Attributes.Add("HiddenField", "hdnresponsible_user_id")
        txtsubmitted_by.Attributes.Add("HiddenField", "hdnsubmitted_by")

        Try
            ' Page level security
            If Not IsPostBack Then
                ' The project security value is read once and cached in the session, and later
                ' requests reuse it.
                If Session("ProjectSec") Is Nothing Then
                    Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
                End If
                ' This restores the control values that fp_SearchSubmittals saved under the same
                ' session key, so the form comes back with the last criteria.
                Search.gf_InitilizeControlsValues(Me, "SubmittalsSearchFindControl")
            End If

            ' Report center requests add a requestFrom hidden field set to report, and set
            ' bRequestFromReport, which fp_SearchSubmittals later reads.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hf As New HiddenField
                hf.ID = "requestFrom"
                hf.Value = "report"
                pnlmain.Controls.Add(hf)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' All three active-only checkboxes are marked ignore on every render.
        chkbx_ActiveOnly.Attributes.Add("ignore", "true")

        chkbx_ModifiedBy_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Responsible_ActiveOnly.Attributes.Add("ignore", "true")
    End Sub

    ''' <summary>
    ''' Search, Reduce and Extend share this handler, and the upper-cased ClientID picks the mode;
    ''' for example, the Reduce button yields BTNREDUCE and runs REDUCE.
    ''' </summary>
    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim sBtnID As String = CType(sender, Button).ClientID.ToUpper
        Select Case sBtnID
            Case "BTNSEARCH"
                fp_SearchSubmittals("NEW")
            Case "BTNREDUCE"
                fp_SearchSubmittals("REDUCE")
            Case "BTNEXTEND"
                fp_SearchSubmittals("EXTEND")
        End Select
    End Sub

    ''' <summary>
    ''' This runs the search in the requested mode, stores the query, result table and control
    ''' values in the session, then sends the table on to the list page or returns a count to the
    ''' report center.
    ''' </summary>
    Private Sub fp_SearchSubmittals(pSearchType As String)
        Try
            ' The list page gets the current page query value; report center requests go to the
            ' report center URL instead.
            Dim sURL As String = "../ListForms/SubmittalsList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter Then
                sURL = Search.ReportCenterURL
            End If

            Dim objSearch As New Search
            objSearch.ListOfRelation.Add("user_table")
            objSearch.ListOfRelation.Add("submittal_project")
            objSearch.ListOfRelation.Add("project")
            objSearch.ListOfRelation.Add("value_lists_values")
            objSearch.ListOfRelation.Add("V1")

            Dim sQuery As String = String.Empty
            Dim dtCurrentTable As DataTable = Nothing
            Dim sJoinCondition As String = String.Empty
            ' When the character at position 50 of the project security value is "0", results are
            ' limited to submittals created by the current user, with quotes doubled in the user
            ' id.
            If Session("ProjectSec")(50) = "0" Then
                sJoinCondition = " Where Submittal.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If

            ' Reduce and Extend need an earlier query, so without one the search falls back to
            ' NEW.
            If Session("PreviousSearchQuerySubmittal") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim dtPrevious As DataTable = Nothing
                ' The earlier results come from the stored table when there is one, or otherwise
                ' from running the stored query again.
                If Session("dtPreviousSearchTableSubmittal") Is Nothing Then
                    dtPrevious = TypeHelper.gf_GetDataTable(Session("PreviousSearchQuerySubmittal").ToString)
                Else
                    dtPrevious = CType(Session("dtPreviousSearchTableSubmittal"), DataTable)
                End If
                ' The query text left in sQuery by this call becomes the new previous query.
                dtCurrentTable = objSearch.SearchResultSet(Me, SubmittalsList.gs_SQL, "submittal", SubmittalsList.gs_JoinClaus, sJoinCondition, sQuery, "EXTEND")
                If dtCurrentTable IsNot Nothing Then
                    Session("PreviousSearchQuerySubmittal") = sQuery
                    ' The new rows are merged with the earlier rows, and ToTable(True) drops
                    ' duplicate rows. For example, 5 new rows plus 8 earlier rows with 2 in common
                    ' give 11.
                    dtCurrentTable.Merge(dtPrevious)
                    Session("dtPreviousSearchTableSubmittal") = dtCurrentTable.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableSubmittal"), DataTable)
                Else
                    ' When the search returns no table, the earlier results are shown unchanged
                    ' and the session is left as it was.
                    Search.SearchedDataTable = dtPrevious
                End If

            ElseIf pSearchType = "REDUCE" Then
                Dim dtPrevious As DataTable = Nothing
                If Session("dtPreviousSearchTableSubmittal") Is Nothing Then
                    dtPrevious = TypeHelper.gf_GetDataTable(Session("PreviousSearchQuerySubmittal").ToString)
                Else
                    dtPrevious = CType(Session("dtPreviousSearchTableSubmittal"), DataTable)
                End If
                dtCurrentTable = objSearch.SearchResultSet(Me, SubmittalsList.gs_SQL, "submittal", SubmittalsList.gs_JoinClaus, sJoinCondition, sQuery)
                If dtCurrentTable IsNot Nothing Then
                    Session("PreviousSearchQuerySubmittal") = sQuery
                    Dim dtNewTable As DataTable = Nothing
                    ' REDUCE keeps the earlier rows that the new criteria do not match, comparing
                    ' every column value. For example, 10 earlier rows with 3 of them matched
                    ' leaves 7. When none remain, an empty table with the earlier columns is stored
                    ' and shown.
                    Dim result As IEnumerable(Of DataRow) = dtPrevious.AsEnumerable().Except(dtCurrentTable.AsEnumerable(), DataRowComparer.Default)
                    If result IsNot Nothing AndAlso result.Count > 0 Then
                        dtNewTable = result.CopyToDataTable
                    Else
                        dtNewTable = dtPrevious.Clone()
                    End If
                    Session("dtPreviousSearchTableSubmittal") = dtNewTable
                    If dtNewTable IsNot Nothing Then
                        Search.SearchedDataTable = dtNewTable
                    Else
                        Search.SearchedDataTable = dtPrevious.Clone()
                    End If
                    ' The reduced table is also passed to SearchedResultSet.
                    SearchedResultSet.FillSearchedResultSet(Me, "submittal", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' A new search clears the stored table, so a later Extend or Reduce starts from
                ' this query's results.
                Session("PreviousSearchQuerySubmittal") = Nothing
                dtCurrentTable = objSearch.SearchResultSet(Me, SubmittalsList.gs_SQL, "submittal", SubmittalsList.gs_JoinClaus, sJoinCondition, sQuery)
                Session("PreviousSearchQuerySubmittal") = sQuery
                Session("dtPreviousSearchTableSubmittal") = Nothing
                Search.SearchedDataTable = dtCurrentTable
            End If

            ' NOTE: THIS CALL MUST BE INBETWEEN SESSION VARIALBE CONTROL PREVIOUS - TREATMENT OF SEARCH STRING
            Session("SubmittalsSearchFindControl") = objSearch.PageControlsWithValues
            Session("SubmittalsSearchFindControlHidden") = objSearch.PageControlsWithHiddenFields

            If bRequestFromReport = True Then
                Dim iRecordCount As Integer = 0
                If Not IsNothing(Search.SearchedDataTable) Then
                    ' The count comes from the rows shown, including merged or reduced results.
                    iRecordCount = Search.SearchedDataTable.Rows.Count
                End If
                ' The report center gets the row count through a startup script that calls
                ' fp_SetRecordCount. The flag is cleared so later searches go to the list page.
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer hands the request to the list page on the server, and
                ' Search.SearchedDataTable carries the results there.
                Server.Transfer(sURL)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class

Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Public Class Search
    ''' <summary>
    ''' Controls collected by lf_GetControls accumulate here for the life of the instance.
    ''' lf_GetControls both fills and returns this same list and skips controls already in it, so a
    ''' second call on the same Search instance also returns the controls found earlier.
    ''' </summary>
    Private searchcontrols As New List(Of Object)()
    ' Kept in the user's session, so one user's search can't overwrite another's results or mode.
    Public Shared Property SearchedDataTable As Data.DataTable
        Get
            Return HttpContext.Current.Session("Search_SearchedDataTable")
        End Get
        Set(value As Data.DataTable)
            HttpContext.Current.Session("Search_SearchedDataTable") = value
        End Set
    End Property
    Public Shared Property currentTable As String
        Get
            ' Appending "" turns a missing session entry into an empty string instead of Nothing.
            ' Callers comparing table names can therefore rely on getting a string back.
            Return HttpContext.Current.Session("Search_currentTable") & ""
        End Get
        Set(value As String)
            HttpContext.Current.Session("Search_currentTable") = value
        End Set
    End Property
    ''' <summary>
    ''' Names the tables already joined into JoinString during one search. lf_GetControlValue and
    ''' lf_GetWhareClausValue check it before calling lf_GenerateRelation, so a table used by
    ''' several form fields is joined once. gp_SearchToList pre-fills it with the relations the
    ''' caller already put in joinstmt, so those tables are not joined a second time.
    ''' </summary>
    Public ListOfRelation As New List(Of String)()
    'Used When Generate Report through Report Center '
    Public Shared Property gb_RequestFromReportCenter As Boolean
        Get
            ' CBool of a missing session entry (Nothing) is False, so a session that never set the
            ' flag behaves as an ordinary search.
            Return CBool(HttpContext.Current.Session("Search_RequestFromReportCenter"))
        End Get
        Set(value As Boolean)
            HttpContext.Current.Session("Search_RequestFromReportCenter") = value
        End Set
    End Property
    Public Shared ReportCenterURL As String = "../reportCenter/reports.aspx"
    ''' <summary>
    ''' Accumulates the INNER JOIN clauses for one search. The query builders put it in place of the
    ''' [RELATION] placeholder only after every control has been read, because reading a control can
    ''' append further joins through lf_GenerateRelation.
    ''' </summary>
    Public JoinString As String
    Public Shared Property CurrentSession_Search As String
        Get
            ' As with currentTable, appending "" makes a missing entry read back as an empty
            ' string.
            Return HttpContext.Current.Session("Search_CurrentSession") & ""
        End Get
        Set(value As String)
            HttpContext.Current.Session("Search_CurrentSession") = value
        End Set
    End Property
    ''' <summary>
    ''' Maps a control ID to the value the user entered, recorded while conditions are built. Date
    ''' ranges are recorded as "FromDate:x;ToDate:y", "FromDate:x" or "ToDate:y". gp_SearchToList
    ''' stores this dictionary in the session, gf_InitilizeControlsValues reads it back to refill
    ''' the form, and gf_GetSearchControlCaption turns it into caption text.
    ''' </summary>
    Public PageControlsWithValues As New Dictionary(Of String, String)

    ''' <summary>
    ''' Maps the ID of each text box backed by a hidden field to the text it showed. On refill,
    ''' gf_InitilizeControlsValues puts this text back into the box, because the other dictionary
    ''' may hold the hidden value instead.
    ''' </summary>
    Public PageControlsWithHiddenFields As New Dictionary(Of String, String)

    ''' <summary>
    ''' Builds the search SQL as query &amp; tablename &amp; " [RELATION] [WHERE]" and appends one
    ''' condition per filled control inside the page's pnlmain panel. It then swaps in the joins and
    ''' the where clause, trims trailing connectors, runs the query and keeps the rows in the
    ''' session. The caller's whereclaus, if any, must already start with WHERE, since " WHERE " is
    ''' added only when it is empty.
    ''' </summary>
    Public Function SearchResultSet(ByRef searchform As System.Web.UI.Page, ByVal query As String, ByVal tablename As String, ByVal joinstmt As String, ByVal whereclaus As String, Optional ByRef pFinalQueryString As String = "", Optional ByVal pSearchType As String = "", Optional ByVal pGroupby As String = "") As Data.DataTable
        Try

            ' The two placeholders are replaced only at the end, because the conditions built in
            ' the loop can still add joins to JoinString before [RELATION] is filled.
            Dim sqlquery As New Text.StringBuilder(query & tablename & " [RELATION] [WHERE]")

            ' For events the caller's query is expected to already select from an alias e. The
            ' table name is not appended; instead the event table is joined as Event on
            ' e.event_id. The comparison ignores case.
            If tablename.ToUpper = "EVENT" Then
                sqlquery = New Text.StringBuilder(query & " INNER  JOIN (select * from event) Event on event.event_id=e.event_id  [RELATION] [WHERE]")
            End If

            Dim controlsList As New List(Of Object)
            ' Only controls inside the panel with ID pnlmain take part. A page without it
            ' contributes no form conditions, only the caller's joinstmt and whereclaus.
            Dim mainpanel As Web.UI.WebControls.Panel = searchform.FindControl("pnlmain")
            If Not mainpanel Is Nothing Then
                controlsList = lf_GetControls(mainpanel)
            End If

            ' A caller-supplied clause is given a trailing " And" so the first form condition can
            ' be appended directly. If no form condition follows, the trimming steps below remove
            ' it again.
            If Not String.IsNullOrEmpty(whereclaus) AndAlso Not whereclaus.EndsWith(" And") Then
                whereclaus &= " And"
            End If

            ' Passing extra join for Invoice
            If tablename = "Invoice" Then
                ' user_table is joined on any of the project's three user roles. A project can
                ' therefore match through more than one user row, and the user-name condition for
                ' invoices is joined with OR below.
                joinstmt &= " Left Outer join user_table on user_table.user_id=project.originator_id  OR user_table.user_id=project.principle_id  OR user_table.user_id=project.project_leader_id "
            End If

            ' Must be assigned before the loop: lf_GetControlValue appends joins to JoinString
            ' while it runs, and setting it afterwards would discard them.
            JoinString = joinstmt
            Dim controlValue As String
            Dim condition As String

            For Each itm In controlsList
                ' Hidden fields are skipped here because a text box that names one in its
                ' HiddenField attribute already reads its value through GetHiddenFieldValue. The
                ' second SearchResultSet overload does not skip them.
                If Not TypeOf itm Is Web.UI.WebControls.HiddenField Then
                    ' Check if Control has hidden field then querying by hidden field rather then display text Field

                    Dim scontrol As Web.UI.Control = itm
                    ' Returns a complete SQL condition such as "project.project_name like
                    ' N'%abc%'", or an empty string for an empty or unchecked control. As side
                    ' effects it records the control's value and may add joins.
                    controlValue = lf_GetControlValue(scontrol, tablename, controlsList)
                    itm = scontrol
                    condition = controlValue

                    If Not String.IsNullOrEmpty(condition) Then
                        ' A " WHERE " keyword is added only when the caller supplied no clause at
                        ' all. Each condition is then appended with a trailing connector that the
                        ' trimming below strips from the last one.
                        If String.IsNullOrEmpty(whereclaus) Then whereclaus = " WHERE "
                        ' On invoices the user-name condition is followed by OR instead of And,
                        ' because the user_table join above can match the originator, the
                        ' principal or the project leader.
                        If tablename = "Invoice" AndAlso condition.Contains("user_table.clc_user_name") Then
                            whereclaus &= " " & condition & " OR "
                        Else
                            whereclaus &= " " & condition & " And "
                        End If
                    End If
                End If

            Next

            If pGroupby <> "" Then
                ' Before GROUP BY is appended, the clause is cut from its last "And" to the end,
                ' so "... x like N'%a%' And " becomes "... x like N'%a%' " followed by the
                ' group-by text.
                If whereclaus.EndsWith(" And ") Or whereclaus.EndsWith(" And") Then

                    whereclaus = whereclaus.Remove(whereclaus.LastIndexOf("And"))
                    whereclaus &= " " & pGroupby
                Else
                    whereclaus &= " " & pGroupby
                End If
            End If

            Dim SQLQUERYSTR As String = sqlquery.ToString
            SQLQUERYSTR = SQLQUERYSTR.Replace("[RELATION]", JoinString)
            SQLQUERYSTR = SQLQUERYSTR.Replace("[WHERE]", whereclaus)
            ' EndsWith and Replace here are case-sensitive, so only a lowercase "where " left with
            ' nothing after it is removed. The " WHERE " added in the loop is uppercase and only
            ' appears when a condition follows it.
            SQLQUERYSTR = If(SQLQUERYSTR.EndsWith("where "), SQLQUERYSTR.Replace("where ", " "), SQLQUERYSTR)
            ' Drops the connector left after the last condition. For example, "... like N'%abc%'
            ' And " loses its last four characters, "And ". The next line does the same with three
            ' characters for a trailing "OR ".
            SQLQUERYSTR = If(SQLQUERYSTR.EndsWith("And "), SQLQUERYSTR.Substring(0, SQLQUERYSTR.Length - 4), SQLQUERYSTR)
            SQLQUERYSTR = If(SQLQUERYSTR.EndsWith("OR "), SQLQUERYSTR.Substring(0, SQLQUERYSTR.Length - 3), SQLQUERYSTR)
            SQLQUERYSTR = If(SQLQUERYSTR.Trim.EndsWith(" And"), SQLQUERYSTR.Trim.Substring(0, SQLQUERYSTR.Length - 4), SQLQUERYSTR)
            ' For Time Expense
            If tablename = "time_expense" Then
                ' For time slips the form's invoice-status value is not a real column. The exact
                ' text produced by lf_GetWhareClausValue's default like form (value lowercased) is
                ' rewritten: "current" becomes complete or approved slips by completion_image, and
                ' "billed" becomes billed slips.
                SQLQUERYSTR = SQLQUERYSTR.Replace("time_expense._Invoice_Status like N'%current%'", "(time_expense.completion_image like N'%slip_complete%' OR time_expense.completion_image like N'%slip_approved%')")
                SQLQUERYSTR = SQLQUERYSTR.Replace("time_expense._Invoice_Status like N'%billed%'", "time_expense.completion_image like N'%slip_billed%'")
                If SQLQUERYSTR.Contains("time_expense.clc_invoice_number like") Then
                    ' The invoice-number filter is turned into a subquery over invoice. The
                    ' closing parenthesis is appended at the very end of the query string, after
                    ' everything built so far.
                    SQLQUERYSTR = SQLQUERYSTR.Replace("time_expense.clc_invoice_number like", "time_expense.invoice_id IN( SELECT invoice_id FROM invoice WHERE invoice_number like") & ")"
                End If


                ' Users without the view_hours_all right on time and expense see only their own
                ' slips. The filter is appended after the trimming steps, so it always starts with
                ' its own " And".
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                    SQLQUERYSTR += " And time_expense.user_id='" & System.Web.HttpContext.Current.Session("gs_user_id") & "'"
                End If

            End If
            ' The caller gets the final SQL through this ByRef argument before the query runs, so
            ' it is filled even if loading the rows then fails.
            pFinalQueryString = SQLQUERYSTR
            ' Both branches run the same query and store the rows and table name in the session.
            ' The report-centre branch also stores an ArrayList in the session, in the order
            ' session id, data table, table name, and writes the found set for the report.
            If gb_RequestFromReportCenter = False Then
                SearchedDataTable = TypeHelper.gf_GetDataTable(SQLQUERYSTR)
                currentTable = tablename
                SearchedResultSet.FillSearchedResultSet(searchform, tablename, SearchedDataTable)
                Return SearchedDataTable
            Else
                ' Code for Report Center 
                CurrentSession_Search = System.Web.HttpContext.Current.Session.SessionID
                SearchedDataTable = TypeHelper.gf_GetDataTable(SQLQUERYSTR)
                currentTable = tablename
                Dim arlySessions As New ArrayList
                arlySessions.Add(CurrentSession_Search)
                arlySessions.Add(SearchedDataTable)
                arlySessions.Add(tablename)
                System.Web.HttpContext.Current.Session("CurrentReportCenterSession") = arlySessions
                SearchedResultSet.FillSearchedResultSet(searchform, tablename, SearchedDataTable)
                lf_SaveReportFoundSet(searchform, SQLQUERYSTR, SearchedDataTable.Rows.Count)
                Return SearchedDataTable
            End If
        Catch ex As Exception
            ' Any exception, including a failed query or a control of an unexpected type, ends in
            ' Nothing rather than an error. gp_SearchToList treats Nothing as a count of zero.
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' The report centre is a web application of its own, with its own session: a search it opens
    ''' (with its report's id as ReportID) leaves its query and count as the user's found set of
    ''' that report, which the report centre reads when it shows and runs the report.
    ''' </summary>
    Private Shared Sub lf_SaveReportFoundSet(ByVal searchform As System.Web.UI.Page, ByVal pQuery As String, ByVal pCount As Integer)
        Dim reportId, userId As Guid
        ' Both the ReportID query value and the session's user id must parse as GUIDs; otherwise
        ' nothing is written and the search goes on as normal. Appending "" turns a missing user
        ' id into an empty string, which fails to parse.
        If Not Guid.TryParse(searchform.Request.QueryString("ReportID"), reportId) OrElse Not Guid.TryParse(searchform.Session("gs_user_id") & "", userId) Then Exit Sub
        ' The found set is stored as the final SQL text together with its row count, and only for
        ' the row matching this report and user. If no such row exists, the update changes
        ' nothing.
        Dim cmd As New SqlCommand("UPDATE report_filters SET foundset_pks = @pks, foundset_size = @size WHERE report_id = @report AND user_id = @user")
        cmd.Parameters.AddWithValue("@pks", pQuery)
        cmd.Parameters.AddWithValue("@size", pCount)
        cmd.Parameters.AddWithValue("@report", reportId)
        cmd.Parameters.AddWithValue("@user", userId)
        ' The Using block closes the connection after the single update, even if ExecuteNonQuery
        ' throws. Such an exception is not caught here and reaches SearchResultSet's handler.
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            cn.Open()
            cmd.Connection = cn
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Opens a search page with no extend or reduce (projects, contacts, RFIs): the session check
    ''' every page makes and, on the first request, the criteria of the last search (Refind).
    ''' </summary>
    Public Shared Sub gp_OpenSearchPage(ByVal searchform As System.Web.UI.Page, ByVal pName As String)
        ' The session's stored ID must equal the current SessionID. When they differ, the timeout
        ' message is written and Response.End stops the request, so neither the hidden fields nor
        ' the form refill below run.
        If searchform.Session("ID") <> searchform.Session.SessionID Then
            searchform.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            searchform.Response.Write(gs_SessionExpireMessageRoot)
            searchform.Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Criteria are restored only on the first request. On postbacks the controls keep their
        ' own posted values, which this would otherwise overwrite.
        If Not searchform.IsPostBack Then gf_InitilizeControlsValues(searchform, pName & "SearchFindControl")
    End Sub

    ''' <summary>
    ''' A new search of the form's fields for the search pages with no extend or reduce (projects,
    ''' contacts, RFIs): keeps its query as Session("PreviousSearchQuery" &amp; pName), which the
    ''' report centre saves as a report's found set, and its criteria as pName &amp;
    ''' "SearchFindControl", which Refind puts back in the form; then hands the rows to the list
    ''' page (listUrl, with requestFromSearch) or, opened from the report centre, their count to it.
    ''' </summary>
    Public Shared Sub gp_SearchToList(ByVal searchform As System.Web.UI.Page, ByVal pName As String, ByVal query As String, ByVal tablename As String, ByVal joinstmt As String, ByVal whereclaus As String, ByVal relations As String(), ByVal listUrl As String)
        Dim lo_search As New Search
        lo_search.ListOfRelation.AddRange(relations)
        ' The flag is captured before the search so the branch at the end uses the value the
        ' search ran with. It is then cleared only on the report-centre path.
        Dim bRequestFromReport As Boolean = gb_RequestFromReportCenter
        Dim lsFinalSQL As String = String.Empty
        ' lsFinalSQL is filled by reference even when the rows fail to load, so the previous-query
        ' session entry is still updated.
        Dim ldt As Data.DataTable = lo_search.SearchResultSet(searchform, query, tablename, joinstmt, whereclaus, lsFinalSQL)
        searchform.Session("PreviousSearchQuery" & pName) = lsFinalSQL
        ' These two dictionaries are what gf_InitilizeControlsValues reads back under pName &
        ' "SearchFindControl" and the same key plus "Hidden" when the page is opened with Refined.
        searchform.Session(pName & "SearchFindControl") = lo_search.PageControlsWithValues
        searchform.Session(pName & "SearchFindControlHidden") = lo_search.PageControlsWithHiddenFields
        If bRequestFromReport Then
            ' The row count is written into a startup script that calls fp_SetRecordCount on the
            ' page; a failed search reports 0. Clearing the flag makes the next search in this
            ' session go to the list page.
            searchform.ClientScript.RegisterStartupScript(searchform.GetType, "close", "<script>fp_SetRecordCount(" & If(ldt Is Nothing, 0, ldt.Rows.Count) & ");</script>")
            gb_RequestFromReportCenter = False
        Else
            ' Server.Transfer runs the list page within the same request and ends the current one,
            ' so nothing after this call executes.
            searchform.Server.Transfer(listUrl)
        End If
    End Sub

    ''' <summary>
    ''' For a TextBox whose HiddenField attribute names another control, this returns that control's
    ''' value, found among searchControls by case-insensitive ID, or an empty string when it is
    ''' absent. It also records the box's visible text. Add throws if the same text box ID is
    ''' recorded twice in one search. For any other control type the function ends without a Return
    ''' and yields Nothing.
    ''' </summary>
    Public Shared Function GetHiddenFieldValue(control As System.Web.UI.Control, searchControls As List(Of Object), ByRef PageControlsWithHiddenFields As System.Collections.Generic.Dictionary(Of String, String)) As String
        Select Case control.[GetType]().Name
            Case "TextBox"
                Dim textbox As Web.UI.WebControls.TextBox = DirectCast(control, Web.UI.WebControls.TextBox)

                Dim hdnControlId As String = textbox.Attributes("HiddenField")

                If String.IsNullOrEmpty(hdnControlId) Then
                    Return String.Empty
                Else
                    If Not PageControlsWithHiddenFields Is Nothing Then
                        PageControlsWithHiddenFields.Add(control.ID, textbox.Text)
                    End If
                    hdnControlId = hdnControlId.ToUpper()
                    ' FirstOrDefault gives Nothing when no collected control has the named ID,
                    ' which leads to the empty-string return below.
                    Dim obj = searchControls.Where(Function(list) list.ID.ToUpper() = hdnControlId).[Select](Function(list) list).FirstOrDefault()
                    If obj IsNot Nothing Then
                        ' The named control must be a HiddenField; DirectCast throws for any other
                        ' type.
                        Dim hiddenField As Web.UI.WebControls.HiddenField = DirectCast(obj, Web.UI.WebControls.HiddenField)
                        Return hiddenField.Value
                    End If
                    Return String.Empty
                End If
            Case Else
                Exit Select
        End Select
    End Function

    ' 'Create Sql Query From contro Values
    ' 'This Function is used for general Search
    Public Function SearchResultSet(ByRef searchform As Web.UI.Page, ByVal tablename As String, Optional ByRef pFinalQueryString As String = "", Optional ByVal pSearchType As String = "") As Data.DataTable
        Try

            Dim sqlquery As New Text.StringBuilder()
            sqlquery.Append("select " & tablename & ".* from " & tablename & " [RELATION]  where ")

            Dim controlsList As New List(Of Object)
            JoinString = String.Empty
            ListOfRelation = New List(Of String)()
            ' If the page has no pnlmain, lf_GetControls is passed Nothing and throws. The catch
            ' below then returns Nothing.
            Dim mainpanel As Web.UI.WebControls.Panel = searchform.FindControl("pnlmain")
            controlsList.Clear()
            controlsList = lf_GetControls(mainpanel)
            Dim controlValue As String
            Dim condition As String

            ' Unlike the other overload, hidden fields are read here too, so each one adds its own
            ' condition on the column named by its ID.
            For Each itm As Web.UI.Control In controlsList
                controlValue = lf_GetControlValue(itm, tablename, controlsList)
                condition = controlValue
                If Not String.IsNullOrEmpty(condition) Then
                    sqlquery.Append(" " & condition & " And ")
                End If
            Next
            Dim SQLQUERYSTR As String = sqlquery.ToString
            SQLQUERYSTR = If(SQLQUERYSTR.EndsWith("where "), SQLQUERYSTR.Replace("where ", " "), SQLQUERYSTR)
            ' Remove Last And Condition
            SQLQUERYSTR = If(SQLQUERYSTR.EndsWith("And "), SQLQUERYSTR.Substring(0, SQLQUERYSTR.Length - 4), SQLQUERYSTR)
            ' [RELATION] is filled only after all conditions exist, because building them is what
            ' adds the joins.
            SQLQUERYSTR = SQLQUERYSTR.Replace("[RELATION]", JoinString)
            pFinalQueryString = SQLQUERYSTR
            ' For an EXTEND search that would repeat the query in Session("PreviousSearchQuery")
            ' exactly, nothing is run and Nothing is returned. pFinalQueryString has already been
            ' set.
            If System.Web.HttpContext.Current.Session("PreviousSearchQuery") = pFinalQueryString And pSearchType = "EXTEND" Then
                Return Nothing
            End If

            If gb_RequestFromReportCenter = False Then
                SearchedDataTable = TypeHelper.gf_GetDataTable(SQLQUERYSTR)
                currentTable = tablename
                Return SearchedDataTable
            Else
                ' Code for Report Center 
                CurrentSession_Search = System.Web.HttpContext.Current.Session.SessionID
                SearchedDataTable = TypeHelper.gf_GetDataTable(SQLQUERYSTR)
                currentTable = tablename
                Dim arlySessions As New ArrayList
                arlySessions.Add(CurrentSession_Search)
                arlySessions.Add(SearchedDataTable)
                arlySessions.Add(tablename)
                System.Web.HttpContext.Current.Session("CurrentReportCenterSession") = arlySessions
                Return SearchedDataTable

            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns one control into a SQL condition by dispatching on its exact runtime type name, so
    ''' subclasses of these controls fall to Case Else and contribute nothing. IDs follow a pattern:
    ''' a three-character prefix (txt, hdn, drs and so on) that is cut off with Substring(3), then a
    ''' column name, optionally ending in _ft or _fm, which tells lf_GetWhareClausValue to join
    ''' another table.
    ''' </summary>
    Public Function lf_GetControlValue(ByRef scontrol As Web.UI.Control, ByVal tablename As String, ByVal searchControls As List(Of Object)) As String
        Dim fildVal As String = String.Empty
        Dim fldid As String = String.Empty
        Dim dispVal As String = String.Empty
        Dim finalExp As String = String.Empty
        Select Case scontrol.GetType.Name
            Case "TextBox"

                Dim textbox As Web.UI.WebControls.TextBox = scontrol
                fldid = textbox.ID
                ' These three boxes filter on the joined table's description column instead of a
                ' column of their own name. Their values are still recorded under their real IDs,
                ' because the control ID is passed on separately.
                If textbox.ID = "txtstatus_id_ft" OrElse textbox.ID = "txtsubmittal_type_ft" OrElse textbox.ID = "txtsubmittal_type_id_ft" Then
                    fldid = "txtdescription_ft"
                End If

                ' Check if Control has hidden field then querying by hidden field rather then display text Field
                fildVal = [GetHiddenFieldValue](textbox, searchControls, PageControlsWithHiddenFields)
                ' When a hidden field supplies a value, that value is searched and the box's text
                ' becomes only the display value that gets recorded.
                If String.IsNullOrEmpty(fildVal) Then
                    fildVal = gf_CleanString(textbox.Text)
                Else
                    dispVal = gf_CleanString(textbox.Text)
                End If
                finalExp = CType(lf_GetWhareClausValue(fldid.Substring(3), fildVal, tablename, textbox.Attributes("tablename"), textbox.Attributes("MatchType"), textbox.ID, dispVal), String)
            Case "HiddenField"
                Dim sHiddenControl As Web.UI.WebControls.HiddenField = scontrol
                ' A hidden field gets no foreign table and no match type, so its value is matched
                ' with the default like '%value%' on the base table's column.
                finalExp = CType(lf_GetWhareClausValue(sHiddenControl.ID.Substring(3), sHiddenControl.Value, tablename, "", "", sHiddenControl.ID), String)
            Case "CheckBox"
                Dim checkbox As Web.UI.WebControls.CheckBox = scontrol
                ' Convert.ToBoolean returns False for a missing attribute and throws for text
                ' other than true or false. A throw reaches the callers' catch blocks.
                If Convert.ToBoolean(checkbox.Attributes("ignore")) Then GoTo LoopFinish
                If checkbox.Checked Then
                    fldid = checkbox.ID.Substring(3)
                    If fldid.EndsWith("_ft") Then
                        ' An _ft checkbox passes 1, which becomes the text "1". Without an exact
                        ' match type this yields a like N'%1%' condition on the joined column.
                        finalExp = CType(lf_GetWhareClausValue(fldid, 1, tablename, checkbox.Attributes("tablename"), checkbox.Attributes("MatchType"), checkbox.ID), String)
                    Else
                        ' A plain checked checkbox yields "T.col = 1 " directly, and its value is
                        ' not recorded, so it is not restored on refill. An unchecked box adds
                        ' nothing, so a search can never require the column to be 0.
                        fldid = tablename & "." & fldid & " = 1 "
                        Return fldid
                    End If
                Else
                    Return ""
                End If

            ' With nothing selected, SelectedValue is empty and lf_GetWhareClausValue returns no
            ' condition.
            Case "RadioButtonList"
                Dim radiobutton As Web.UI.WebControls.RadioButtonList = scontrol
                finalExp = CType(lf_GetWhareClausValue(radiobutton.ID.Substring(3), radiobutton.SelectedValue, tablename, radiobutton.Attributes("tablename"), radiobutton.Attributes("MatchType"), radiobutton.ID), String)
            ' A control declared in an .ascx file has a runtime class name ending in _ascx, which
            ' is what this case matches.
            Case "datetimerangeselector_ascx"
                Dim datetimerange As DateTimeRangeSelector = scontrol
                Dim fromdate As String = String.Empty
                Dim todate As String = String.Empty
                Dim special As Boolean = False
                Dim Both As Boolean = False
                fldid = datetimerange.ID.Substring(3)
                ' An ID ending in _ft (for example drscreate_date_ft) becomes the column
                ' create_date, qualified by the control's tablename attribute and joined later.
                ' Any other ID is qualified by the base table and wrapped in CONVERT(date, ...) so
                ' the time of day is ignored in comparisons.
                If fldid.EndsWith("ft") Then
                    fldid = fldid.Substring(0, fldid.Length - 3)
                    If Not String.IsNullOrEmpty(datetimerange.Attributes("tablename")) Then
                        fldid = datetimerange.Attributes("tablename") & "." & fldid
                    End If
                    special = True
                Else
                    fldid = tablename & "." & fldid
                    fldid = " CONVERT(date," & fldid & ") "
                End If


                ' Each branch stores the chosen range in the session under the control's ID as
                ' "kind^range text^date[^date]", with kind Both, From or To.
                ' gf_InitilizeControlsValues splits it on ^ to refill the control. Nothing is
                ' stored when neither date is set, so an earlier entry stays in the session.
                If datetimerange.FromDate.HasValue Then
                    If datetimerange.ToDate.HasValue Then
                        ' todate starts as a copy of the column expression so the upper bound can
                        ' be built on it and then appended.
                        todate = fldid
                        HttpContext.Current.Session(datetimerange.ID) = "Both^" & CType(datetimerange.FindControl("ddlrange"), 
                            DropDownList).SelectedItem.Text & "^" & datetimerange.FromDate.Value.ToShortDateString & "^" & datetimerange.ToDate.Value.ToShortDateString

                        fromdate &= "FromDate:" & datetimerange.FromDate.Value.ToShortDateString
                        fromdate &= ";ToDate:" & datetimerange.ToDate.Value.ToShortDateString

                        ' With both dates the condition reads "col >= 'from' And col <= 'to' ".
                        ' The variable named fromdate holds the "FromDate:x;ToDate:y" summary that
                        ' gf_GetSearchControlCaption later splits at the semicolon.
                        fldid &= " >= '" & gf_GetMeDate(datetimerange.FromDate.Value.Date) & "' And "
                        todate &= " <= '" & gf_GetMeDate(datetimerange.ToDate.Value.Date) & "' "
                        fldid &= todate
                        Both = True
                    Else
                        HttpContext.Current.Session(datetimerange.ID) = "From^" & CType(datetimerange.FindControl("ddlrange"), DropDownList).SelectedItem.Text & "^" & datetimerange.FromDate.Value.ToShortDateString
                        fromdate &= "FromDate:" & datetimerange.FromDate.Value.ToShortDateString
                        fldid &= " >= '" & gf_GetMeDate(datetimerange.FromDate.Value.Date) & "'  "
                        Both = True
                    End If
                ElseIf datetimerange.ToDate.HasValue Then
                    HttpContext.Current.Session(datetimerange.ID) = "To^" & CType(datetimerange.FindControl("ddlrange"), DropDownList).SelectedItem.Text & "^" & datetimerange.ToDate.Value.ToShortDateString
                    fromdate &= "ToDate:" & datetimerange.ToDate.Value.ToShortDateString
                    fldid &= " <= '" & gf_GetMeDate(datetimerange.ToDate.Value.Date) & "' "
                    Both = True
                Else
                    special = False
                    ' Neither date set means no condition and nothing recorded for this control.
                    Return String.Empty
                End If

                Dim finalfield As String
                ' For an _ft range with a date set, the foreign table is joined on tablename_id on
                ' both sides, once per table. For example, base table document and attribute
                ' project give " INNER JOIN project ON document.document_id =
                ' project.document_id".
                If special Then
                    If Both Then

                        todate = tablename & "_id"
                        finalfield = tablename & "_id"
                        If Not ListOfRelation.Contains(datetimerange.Attributes("tablename")) Then
                            ListOfRelation.Add(datetimerange.Attributes("tablename"))
                            lf_GenerateRelation(tablename & "," & todate, datetimerange.Attributes("tablename") & "," & finalfield)
                        End If
                    End If
                End If
                ' The Keys.Contains check prevents Add from throwing when the same range control
                ' is read twice in one search.
                If Both AndAlso Not PageControlsWithValues.Keys.Contains(datetimerange.ID) Then
                    PageControlsWithValues.Add(datetimerange.ID, fromdate)
                End If
                ' Date ranges return here directly; their conditions never pass through the like
                ' or equals forms used for other controls.
                Return fldid
            Case Else
                Exit Select
        End Select
' Reached by falling through the Select or by the jump for an ignored checkbox, whose finalExp is
' still empty.
LoopFinish:
        Return finalExp
    End Function

    ''' <summary>
    ''' Builds one condition from a column id, its value and the base table, returning it as Object,
    ''' which callers cast to String. The id suffix decides the column: _ft joins the foreign table
    ''' on the base table's _id column, _fm joins through a set of fixed relations, and no suffix
    ''' uses the base table. Listed columns then get special SQL; all others become like '%value%',
    ''' or equals with the "exect" match type. The value is lowercased in both.
    ''' </summary>
    Public Function lf_GetWhareClausValue(ByVal fildid As String, ByVal fldvalue As String, ByVal tablename As String, ByVal forigntable As String, ByVal matchtype As String, ByVal controlid As String, Optional ByVal displayVal As String = "")
        Dim sForignTablePK As String
        Dim sSearchedFieldPK As String

        ' An empty value means the control was left blank: no condition and nothing recorded.
        If String.IsNullOrEmpty(fldvalue) Then Return String.Empty
        ' Quotes are normalised once here, so a value typed as O'Brien and one already doubled
        ' both reach the SQL as O''Brien.
        fldvalue = lf_EscapeQuotes(fldvalue)
        If Not String.IsNullOrEmpty(displayVal) Then
            displayVal = lf_EscapeQuotes(displayVal)
        End If
        Dim displaytextdifferent As Boolean = False
        ' The display text differs from the searched value only for text boxes backed by a hidden
        ' field whose value is not the text shown.
        If Not String.IsNullOrEmpty(displayVal) AndAlso displayVal <> fldvalue Then
            displaytextdifferent = True
        End If
        If String.IsNullOrEmpty(displayVal) Then
            displayVal = fldvalue
        End If
        ' Only the first value seen for a control is kept. Quotes are undoubled again so refill
        ' shows what the user typed. A differing hidden value is also recorded under the control
        ' ID with txt replaced by hdn, so the hidden field can be refilled too.
        If Not PageControlsWithValues.Keys.Contains(controlid) Then
            PageControlsWithValues.Add(controlid, displayVal.Replace("''", "'"))
            If displaytextdifferent Then
                PageControlsWithValues.Add(controlid.Replace("txt", "hdn"), fldvalue.Replace("''", "'"))
            End If

        End If
        ' EndsWith checks "ft" but three characters are removed, assuming "_ft". For example,
        ' project_name_ft with foreign table project and base table invoice gives
        ' project.project_name and " INNER JOIN project ON invoice.invoice_id =
        ' project.invoice_id".
        If fildid.EndsWith("ft") Then
            fildid = fildid.Substring(0, fildid.Length - 3)

            If Not String.IsNullOrEmpty(forigntable) Then
                fildid = forigntable & "." & fildid
            End If

            sForignTablePK = tablename & "_id"
            sSearchedFieldPK = tablename & "_id"
            ' Task assignment tables are keyed by task rather than by the base table, so the
            ' join's right side uses task_id.
            If forigntable = "project_task_user" OrElse forigntable = "project_task_contact" Then
                sSearchedFieldPK = "task_id"
            End If

            If Not ListOfRelation.Contains(forigntable) Then
                ListOfRelation.Add(forigntable)
                lf_GenerateRelation(tablename & "," & sForignTablePK, forigntable & "," & sSearchedFieldPK)
            End If
        ElseIf fildid.EndsWith("fm") Then
            sForignTablePK = fildid
            fildid = fildid.Substring(0, fildid.Length - 3)
            If Not String.IsNullOrEmpty(forigntable) Then
                fildid = forigntable & "." & fildid
            End If

            Dim blcontinue As Boolean = False
            ' When the foreign table has already been joined, only the column qualification above
            ' applies and no join is added.
            If Not ListOfRelation.Contains(forigntable.ToLower) Then
                ListOfRelation.Add(forigntable)

                Select Case sForignTablePK
                    ' Function codes need two joins. The first, project_function_codes on
                    ' project_id, is added here; the variables are then reassigned so the generic
                    ' step at the end adds " INNER JOIN value_lists_values ON
                    ' project_function_codes.function_code_id = value_lists_values.vl_values_id".
                    ' The searched column becomes the value list's code or description.
                    Case "projectfunctioncode_fm", "projectfunctiondesc_fm"
                        If sForignTablePK = "projectfunctioncode_fm" Then
                            fildid = " value_lists_values.code"
                        ElseIf sForignTablePK = "projectfunctiondesc_fm" Then
                            fildid = " value_lists_values.description"
                        End If
                        lf_GenerateRelation("project,project_id", "project_function_codes,project_id")

                        tablename = "project_function_codes"
                        sForignTablePK = "function_code_id"
                        forigntable = "value_lists_values"
                        sSearchedFieldPK = "vl_values_id"
                    ' Same two-join path as function codes, through project_profile_code and its
                    ' profile_code_id.
                    Case "projectprofilecode_fm", "projectprofiledesc_fm"
                        If sForignTablePK.Contains("projectprofilecode_fm") Then
                            fildid = " value_lists_values.code"
                        End If
                        If sForignTablePK.Contains("projectprofiledesc_fm") Then

                            fildid = " value_lists_values.description"

                        End If
                        lf_GenerateRelation("project,project_id", "project_profile_code,project_id")

                        tablename = "project_profile_code"
                        sForignTablePK = "profile_code_id"
                        forigntable = "value_lists_values"
                        sSearchedFieldPK = "vl_values_id"
                    ' The column text carries its own prefix, so the final condition reads
                    ' "contact_checkbox.is_selected=1 and value_lists_values.description like
                    ' N'%x%'". Only selected checkbox entries match.
                    Case "contactdescription_fm"
                        lf_GenerateRelation("contact,contact_id", "contact_checkbox,contact_id")
                        tablename = "contact_checkbox"
                        sForignTablePK = "vl_values_id"
                        forigntable = "value_lists_values"
                        sSearchedFieldPK = "vl_values_id"
                        fildid = "contact_checkbox.is_selected=1 and value_lists_values.description"
                    ' Status descriptions join the foreign table on base.status_id =
                    ' foreign.vl_values_id.
                    Case "description_fm"
                        sForignTablePK = "status_id"
                        sSearchedFieldPK = "vl_values_id"

                    ' Project type joins the base table to project on project_id here, then the
                    ' generic step joins project.project_type_id to the value list's vl_values_id.
                    Case "tedescription_fm" 'project_type from project fm type 
                        sForignTablePK = "project_id"
                        sSearchedFieldPK = "vl_values_id"
                        fildid = "value_lists_values.description"
                        lf_GenerateRelation(tablename & "," & sForignTablePK, "project,project_id")
                        tablename = "Project"
                        sForignTablePK = "project_type_id"
                        sSearchedFieldPK = "vl_values_id"

                    Case "txttxprinciple_id_fm"
                        sForignTablePK = "project_id"
                        sSearchedFieldPK = "vl_values_id"
                        fildid = "value_lists_values.description"
                        lf_GenerateRelation(tablename & "," & sForignTablePK, "project,project_id")
                        tablename = "Project"
                        sForignTablePK = "project_type_id"

                        sSearchedFieldPK = "vl_values_id"
                    ' From a contact search, project fields are reached through project_contact,
                    ' and both joins are added here. blcontinue then skips the generic join. A
                    ' project type search additionally joins the value list and matches its
                    ' description.
                    Case "Project_number_fm", "Project_name_fm", "project_type_id_fm"
                        If tablename = "contact" Then
                            blcontinue = True
                            lf_GenerateRelation(tablename & ",contact_id", "project_contact,contact_id")
                            lf_GenerateRelation("project_contact,project_id", forigntable & ",project_id")
                            If sForignTablePK = "project_type_id_fm" Then
                                fildid = "value_lists_values.description"
                                ListOfRelation.Add("value_lists_values")
                                lf_GenerateRelation("project,project_id", "value_lists_values,vl_values_id")
                            Else
                                fildid = "project." & sForignTablePK.Substring(0, sForignTablePK.Length - 3)
                            End If
                            ListOfRelation.Add("project_contact")
                        End If

                    Case "name_fm"
                        sForignTablePK = "event_type_id"
                        sSearchedFieldPK = "event_type_id"

                    ' User-name searches on contacts join user_table by creator or modifier id.
                    ' blcontinue stops a second, generic join.
                    Case "clc_user_name_fm"
                        lf_GenerateRelation("contact,created_by_id", "user_table,user_id")
                        blcontinue = True

                    Case "contact_clc_user_name_fm"
                        lf_GenerateRelation("contact,modified_by_id", "user_table,user_id")
                        blcontinue = True
                        fildid = forigntable & ".clc_user_name"
                    ' Contact searches from projects go through project_contact and compare its
                    ' contact_id; the project_contact.contact_id case below turns this into a
                    ' lookup by contact name.
                    Case "contact_id_fm"
                        lf_GenerateRelation("project,project_id", "project_contact,project_id")
                        blcontinue = True
                        fildid = forigntable & ".contact_id"
                    ' Default _fm relation. For example, contact_name_fm with foreign table
                    ' contact and base table invoice gives contact.contact_name and " INNER JOIN
                    ' contact ON invoice.contact_id = contact.contact_id".
                    Case Else
                        sForignTablePK = forigntable & "_id"
                        sSearchedFieldPK = forigntable & "_id"
                End Select
                If blcontinue = False Then
                    lf_GenerateRelation(tablename & "," & sForignTablePK, forigntable & "," & sSearchedFieldPK)
                End If
            End If
        Else
            ' A plain id, without _ft or _fm, is a column of the base table itself.
            fildid = tablename & "." & fildid
        End If

        ' Special cases match the fully qualified column text produced above, so a column only
        ' gets this handling when it is reached through the table named here.
        Select Case fildid
            ' Dates are converted to mm/dd/yyyy text (style 101) so the like comparison at the end
            ' matches part of the date.
            Case "Document.create_date"
                fildid = "convert(varchar(10),Document.create_date,101)"
            Case "Document.modify_date"
                fildid = "convert(varchar(10),Document.modify_date,101)"
            Case "user_table.txprinciple_id"
                fildid = "user_table.clc_user_name"
            ' The approval flag value picks the rows: "0" means not approved (null included), "1"
            ' means approved, "01" means either.
            Case "time_expense.flag_approved"
                If fldvalue = "0" Then
                    fildid = "(" & fildid & "=0 or flag_approved is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "(" & fildid & "=1 )"
                ElseIf fldvalue = "01" Then
                    fildid = "(" & fildid & "=0 or flag_approved=1 or flag_approved is null)"
                End If
                Return fildid
            ' Expense flags also limit rows to slip_type_id=2. "0" means flag off or null, "1"
            ' means on, "-1" means any of these. The next three cases use the same scheme for
            ' their own flags.
            Case "time_expense.flag_reimbursable"

                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_reimbursable is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"
                ElseIf fldvalue = "-1" Then

                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_reimbursable=1 or flag_reimbursable is null)"
                End If
                Return fildid
            Case "time_expense.flag_employee_paid_out"

                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_paid_out is null)"

                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"

                ElseIf fldvalue = "-1" Then

                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_paid_out=1 or flag_employee_paid_out is null)"
                End If

                Return fildid
            Case "time_expense.flag_markup"

                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_markup is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"

                ElseIf fldvalue = "-1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_markup=1 or flag_markup is null)"

                End If

                Return fildid
            Case "time_expense.flag_employee_reimbursable"
                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_reimbursable is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"
                ElseIf fldvalue = "-1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_reimbursable=1 or flag_employee_reimbursable is null)"
                End If
                Return fildid

            ' Name fields are matched by looking up user, contact or value-list ids in subqueries
            ' on the typed text rather than by comparing the stored id column.
            Case "time_expense.approved_by_id"
                Return fildid & "=(SELECT [user_id] from user_table where clc_user_name like '%" & fldvalue.ToLower & "%') "

            Case "time_expense.project_id"
                Return (fildid & " IN (select [project_id] from project where project.project_leader_id=(select user_id from user_table where [clc_user_name] = '" & fldvalue.ToLower & "'))")

            Case "Project.project_leader_id"
                Return fildid & " in (Select user_id from user_table where clc_user_name like '%" & fldvalue.ToLower & "%')"

            Case "Project.originator_id"
                Return fildid & " in (Select user_id from user_table where clc_user_name like '%" & fldvalue.ToLower & "%')"
            Case "Project.contact_id"
                Return fildid & "=(select top(1) contact_id from contact where contact_name like '%" & fldvalue.ToLower & "%')"

            Case "project_member.project_team_id"
                Return " project_member.user_id=" & "(Select user_id from user_table where clc_user_name like '%" & fldvalue.ToLower & "%')"

            ' The visible contact name is preferred over a differing hidden value when looking up
            ' matching contact ids.
            Case "project_contact.contact_id"
                If Not String.IsNullOrEmpty(displayVal) AndAlso displayVal <> fldvalue Then
                    Return fildid & " IN (Select contact_id from contact where contact_name like '%" & displayVal.ToLower & "%')"
                Else
                    Return fildid & " IN (Select contact_id from contact where contact_name like '%" & fldvalue.ToLower & "%')"
                End If

            Case "Project.principle_id"
                Return fildid & " in (Select user_id from user_table where clc_user_name like '%" & fldvalue.ToLower & "%')"
            ' The term description must match exactly, lowercased, within the value list with
            ' vl_id 6. contact.terms below uses a like match in the same list.
            Case "project_bill.payment_terms"
                Return fildid & " IN (Select [vl_values_id] FROM [value_lists_values] WHERE vl_id=6 AND description='" & fldvalue.ToLower & "')"
            Case "project_bill.interest_terms"
                Return fildid & " IN (Select [vl_values_id] FROM [value_lists_values] WHERE vl_id=6 AND description='" & fldvalue.ToLower & "')"
            Case "contact.terms"
                Return fildid & " IN (Select [vl_values_id] FROM [value_lists_values] where description like '%" & fldvalue.ToLower & "%' AND vl_id=6)"
            ' "charge" maps to 1 and "no charge" to 0; any other text gives -1.
            Case "time_expense.charge_status_id"
                If fldvalue.ToLower = "charge" Then
                    Return fildid & "=1"
                ElseIf fldvalue.ToLower = "no charge" Then
                    Return fildid & "=0"
                Else
                    Return fildid & "=-1"
                End If

            ' Only "employee" (1) and "fixed rate" (2) are mapped. Other text has no Return here,
            ' so it falls through to the generic like condition.
            Case "time_expense.rate_type_id"
                If fldvalue.ToLower = "employee" Then
                    Return fildid & "=1"
                ElseIf fldvalue.ToLower = "fixed rate" Then
                    Return fildid & "=2"
                End If

            Case "email.email_sent_on"
                ' The column is converted to style 107 text and back to datetime, which drops its
                ' time, and is then compared for equality with the entered date in system format.
                ' The submittal date cases below work the same way.
                Return " Convert(datetime ,CONVERT(varchar(50), email_sent_on,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"

            Case "note.modified_by_id"
                Return fildid & "=(select user_id  from user_table where clc_user_name like '%" & fldvalue & "%')"
            Case "rfi.created_by_id"
                Return fildid & "=(select user_id  from user_table where clc_user_name like '%" & fldvalue & "%')"
            Case "rfi.modified_by_id"
                Return fildid & "=(select user_id  from user_table where clc_user_name like '%" & fldvalue & "%')"
            ' The value must parse as an integer, or no condition is added. For example "30" gives
            ' " DATEDIFF(DAY, remit_date, GETDATE())>= 30": invoices whose remit date is at least
            ' 30 days past.
            Case "Invoice.clc_days_past_due" ' Days past due in Invoice page
                Dim daysPastDue As Integer
                If Not Integer.TryParse(fldvalue, daysPastDue) Then Return String.Empty
                Return " DATEDIFF(DAY, remit_date, GETDATE())>= " & daysPastDue
            Case "submittal.received_date"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.received_date,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"

            Case "submittal.date_returned"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.date_returned,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.date_referred"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.date_referred,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.date_returned_to_gc"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.date_returned_to_gc,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.planned_submittal_date"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.planned_submittal_date,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            ' The cost is cast to DECIMAL(20,3), and that value's text is then matched by the
            ' generic like below.
            Case "project_misc.construction_cost"
                fildid = "CONVERT( DECIMAL(20,3),project_misc.construction_cost)"
        End Select

        If Not String.IsNullOrEmpty(fldvalue) Then

            If fldvalue.Contains("'") AndAlso Not fldvalue.Contains("''") Then
                fldvalue = fldvalue.Replace("'", "''")
                If Not fldvalue.IndexOf("'") = 0 Then
                    fldvalue = fldvalue.Substring(0, fldvalue.LastIndexOf("'") + 1)
                End If

            End If
        End If

        ' The match type "exect" is compared without regard to case and gives col = N'value'.
        ' Anything else, including no attribute, gives col like N'%value%'. Both forms lowercase
        ' the value, so "Smith" becomes like N'%smith%'.
        If Not matchtype Is Nothing AndAlso matchtype.ToUpper = "exect".ToUpper Then
            Return fildid & " = N'" & fldvalue.ToLower & "'"
        Else
            Return fildid & " like N'%" & fldvalue.ToLower & "%'"
        End If
    End Function


    ' 'Doubles single quotes once, whether or not the value already had them doubled
    Private Shared Function lf_EscapeQuotes(ByVal value As String) As String
        Return value.Replace("''", "'").Replace("'", "''")
    End Function

    ' 'Loop all over the controls and return list of controls
    Public Function lf_GetControls(ByVal pnl As Web.UI.WebControls.Panel) As List(Of Object)
        ' Collects searchable controls recursively, leaving out Literal and Label controls. A
        ' panel with no child panels adds its own children. A panel with child panels recurses
        ' into each one and then adds that child's direct children, but not its own non-panel
        ' controls. Everything goes into the shared searchcontrols list, which is also what the
        ' recursion returns.
        Dim pnls As List(Of Object) = (From ct As Object In pnl.Controls Where TypeOf ct Is Web.UI.WebControls.Panel Select ct).ToList()
        If pnls.Count = 0 Then
            pnls.Add(pnl)
            searchcontrols.AddRange((From ct As Object In pnl.Controls Where TypeOf ct IsNot Web.UI.LiteralControl AndAlso TypeOf ct IsNot Web.UI.WebControls.Label AndAlso Not searchcontrols.Contains(ct) Select ct).ToList())
            Return searchcontrols
        Else
            Dim PanelControls As New List(Of Object)
            For Each objpnl As Object In pnls
                ' The recursive call's result is not needed here: it adds to the same
                ' searchcontrols field, and the Contains check keeps each control in the list
                ' once.
                PanelControls = lf_GetControls(objpnl)
                Dim listOfControls As List(Of Object) = (From ct As Object In DirectCast(objpnl, Web.UI.WebControls.Panel).Controls
                                                         Where TypeOf ct IsNot Web.UI.LiteralControl AndAlso TypeOf ct IsNot Web.UI.WebControls.Label AndAlso Not searchcontrols.Contains(ct)
                                                         Select ct).ToList()
                If Not listOfControls Is Nothing AndAlso listOfControls.Count > 0 Then
                    searchcontrols.AddRange(listOfControls)
                End If
            Next
            Return searchcontrols
        End If
    End Function

    ''' <summary>
    ''' Binds a DataGrid from the page's cached result set. The cache is cleared when a different
    ''' table is asked for, and reloaded when empty or when loadtable is set. The page index is kept
    ''' if it is not above CInt(rows / page size): 40 rows at 15 per page gives CInt(2.67) = 3, so
    ''' index 3 is kept although only pages 0 to 2 exist. DataBind then throws "Invalid
    ''' CurrentPageIndex value", and the catch moves to the last page and binds again.
    ''' </summary>
    Public Shared Sub gf_BindGrid(ByRef searchform As Web.UI.Page, ByRef grid As Web.UI.WebControls.DataGrid, ByVal requestedTable As String, ByVal loadtable As Boolean, ByVal sqlquery As String, Optional ByVal pPageSize As Integer = 15)

        Try
            Dim searched As SearchedResultSet = SearchedResultSet.GetSearchedResultSet(searchform)
            If searched.TableName.ToUpper <> requestedTable.ToUpper Then
                searched.TableName = requestedTable
                searched.DataTable = Nothing
            End If
            If searched.DataTable Is Nothing OrElse loadtable Then
                searched.DataTable = TypeHelper.gf_GetDataTable(sqlquery)
            End If

            grid.DataSource = searched.DataTable
            If searched.DataTable.Rows.Count < pPageSize Then
                grid.CurrentPageIndex = 0
            ElseIf grid.CurrentPageIndex <= CInt(searched.DataTable.Rows.Count / pPageSize) Then
                grid.CurrentPageIndex = grid.CurrentPageIndex
            Else
                grid.CurrentPageIndex = 0
            End If

            grid.AllowPaging = True
            grid.PagerStyle.Mode = WebControls.PagerMode.NumericPages
            grid.PagerStyle.CssClass = "BQGridNewPager AOSimpleGridPager"
            grid.PagerStyle.PageButtonCount = 10
            grid.DataBind()

        Catch ex As Exception
            ' Only the page-index error is handled. Any other exception is swallowed and leaves
            ' the grid unbound.
            If ex.Message.StartsWith("Invalid CurrentPageIndex value") Then

                If grid.PageCount > 0 Then
                    grid.CurrentPageIndex = grid.PageCount - 1

                End If

                grid.DataBind()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' GridView version of the binder. With loadtable set it queries afresh without storing the
    ''' rows in the cached result set. With nothing available it binds an empty new table. Unlike
    ''' the DataGrid version, it rethrows errors.
    ''' </summary>
    Public Shared Sub gf_BindGrid(ByRef searchform As Web.UI.Page, ByRef grid As Web.UI.WebControls.GridView, ByVal requestedTable As String, ByVal loadtable As Boolean, ByVal sqlquery As String, Optional ByVal pPageSize As Integer = 15)
        Try
            Dim m_dtb As New Data.DataTable()
            Dim searched As SearchedResultSet = SearchedResultSet.GetSearchedResultSet(searchform)
            If searched.TableName.ToLower <> requestedTable.ToLower Then
                searched.TableName = requestedTable
                searched.DataTable = Nothing
            End If
            If loadtable Then
                m_dtb = TypeHelper.gf_GetDataTable(sqlquery)
            ElseIf SearchedDataTable IsNot Nothing Then
                m_dtb = searched.DataTable
            End If
            If Not m_dtb Is Nothing Then

                ' At most one page of rows resets to the first page. Otherwise the current index
                ' is kept under the same CInt rounding rule as the DataGrid version.
                If m_dtb.Rows.Count <= pPageSize Then
                    grid.PageIndex = 0
                ElseIf grid.PageIndex <= CInt(m_dtb.Rows.Count / pPageSize) Then
                    grid.PageIndex = grid.PageIndex
                Else
                    grid.PageIndex = 0
                End If

            End If
            grid.DataSource = m_dtb
            grid.AllowPaging = True
            grid.PagerStyle.CssClass = "BQGridNewPager AOSimpleGridPager"
            grid.DataBind()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' This Function gerate relations automatic based on the exsting control in the table not default tables relations
    Private Sub lf_GenerateRelation(ByVal paramtable1 As String, ByVal paramtable2 As String)
        ' Each argument is "table,column". For example, ("contact,created_by_id",
        ' "user_table,user_id") appends " INNER JOIN user_table ON contact.created_by_id =
        ' user_table.user_id". An argument without a comma throws IndexOutOfRange.
        Dim fld1 As String() = paramtable1.Split(",")
        Dim fld2 As String() = paramtable2.Split(",")
        JoinString &= " INNER JOIN "
        JoinString &= fld2(0)
        JoinString &= " ON "
        JoinString &= fld1(0) & "." & fld1(1)
        JoinString &= " = "
        JoinString &= fld2(0) & "." & fld2(1)

    End Sub

    ' 'Initilze all controls Values based on the Session State
    ' 'the main difference with Search GF it dosn't related tables
    Public Shared Function gf_InitilizeControlsValues(ByRef searchForm As Web.UI.Page, ByVal sessionName As String) As Boolean

        ' Passes query-string context to the page as hidden fields in pnlMain: the requester, the
        ' cancel target and the header page. With Refined in the query string and saved criteria
        ' under sessionName, it then refills the form. It returns True only when criteria were
        ' restored, and False when there is no pnlmain or nothing to restore.
        Dim pnlMain As Web.UI.WebControls.Panel = searchForm.FindControl("pnlmain")
        If pnlMain Is Nothing Then Return False
        ' requestFrom is also kept in the session, so later requests without the parameter still
        ' get the hidden field. Both branches clear the report-centre flag, but the ReportID check
        ' below runs afterwards and wins.
        If Not searchForm.Request.QueryString("requestFrom") Is Nothing Then
            Dim requestFrom As New WebControls.HiddenField()
            requestFrom.ID = "RequestingFrom"
            requestFrom.Value = searchForm.Request.QueryString("requestFrom")
            pnlMain.Controls.Add(requestFrom)

            gb_RequestFromReportCenter = False
            searchForm.Session(sessionName & "RequestingFrom") = requestFrom.Value
        ElseIf Not searchForm.Session(sessionName & "RequestingFrom") Is Nothing Then
            Dim requestFrom As New WebControls.HiddenField()
            requestFrom.ID = "RequestingFrom"
            requestFrom.Value = searchForm.Session(sessionName & "RequestingFrom")
            pnlMain.Controls.Add(requestFrom)
            gb_RequestFromReportCenter = False

        End If


        ' The report centre, a web application of its own, opens a search with its report's id.
        If Not searchForm.Request.QueryString("ReportID") Is Nothing Then gb_RequestFromReportCenter = True

        If Not searchForm.Request.QueryString("cancel") Is Nothing Then
            Dim requestCancel As New WebControls.HiddenField()
            requestCancel.ID = "CancelTo"
            requestCancel.Value = searchForm.Request.QueryString("cancel")
            pnlMain.Controls.Add(requestCancel)
        End If

        If Not searchForm.Request.QueryString("headerPage") Is Nothing Then
            Dim requestHeader As New WebControls.HiddenField()
            requestHeader.ID = "HeaderPage"
            requestHeader.Value = searchForm.Request.QueryString("headerPage")
            pnlMain.Controls.Add(requestHeader)
        ElseIf Not searchForm.Request.QueryString("Page") Is Nothing Then
            Dim requestHeader As New WebControls.HiddenField()
            requestHeader.ID = "HeaderPage"
            requestHeader.Value = searchForm.Request.QueryString("page")
            pnlMain.Controls.Add(requestHeader)
        End If

        ' Only the presence of Refined matters, not its value.
        If searchForm.Request.QueryString("Refined") IsNot Nothing AndAlso searchForm.Session(sessionName) IsNot Nothing Then
            Dim pageControlsWithValues As Dictionary(Of String, String) = DirectCast(searchForm.Session(sessionName), Dictionary(Of String, String))
            Dim pageControlsWithHiddenFields As Dictionary(Of String, String) = Nothing

            If Not searchForm.Session(sessionName & "Hidden") Is Nothing Then
                pageControlsWithHiddenFields = DirectCast(searchForm.Session(sessionName & "Hidden"), Dictionary(Of String, String))
            End If

            ' First pass: date ranges are rebuilt from the "kind^range text^date[^date]" session
            ' string written by lf_GetControlValue. Index 1 selects the range item by its text,
            ' and 2 and 3 are the dates. Both is tested before From and To because Contains looks
            ' at the whole string.
            For Each strControlId As String In pageControlsWithValues.Keys
                If TypeOf (pnlMain.FindControl(strControlId)) Is DateTimeRangeSelector Then
                    Dim DTSControl As DateTimeRangeSelector = pnlMain.FindControl(strControlId)
                    If Not HttpContext.Current.Session(DTSControl.ID) Is Nothing Then
                        Dim dtsArray() As String = HttpContext.Current.Session(DTSControl.ID).ToString.Split("^")
                        Dim ddlRange As DropDownList = CType(DTSControl.FindControl("ddlrange"), DropDownList)
                        ddlRange.SelectedIndex = ddlRange.Items.IndexOf(ddlRange.Items.FindByText(dtsArray(1)))
                        If HttpContext.Current.Session(DTSControl.ID).ToString.Contains("Both") Then
                            CType(DTSControl.FindControl("txtfromdate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(dtsArray(2))
                            CType(DTSControl.FindControl("txttodate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(dtsArray(3))
                        ElseIf HttpContext.Current.Session(DTSControl.ID).ToString.Contains("From") Then
                            CType(DTSControl.FindControl("txtfromdate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(dtsArray(2))
                        ElseIf HttpContext.Current.Session(DTSControl.ID).ToString.Contains("To") Then
                            CType(DTSControl.FindControl("txttodate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(dtsArray(2))
                        End If
                    End If
                End If
            Next
            ' Second pass: each saved ID found in the panel is restored according to its control
            ' type. An ID no longer on the page is skipped.
            For Each strControlId As String In pageControlsWithValues.Keys
                If Not pnlMain.FindControl(strControlId) Is Nothing Then
                    Select Case pnlMain.FindControl(strControlId).[GetType]().Name.ToString().ToUpper()
                        Case "TEXTBOX"
                            ' A text box with a recorded display text gets that text, and its
                            ' hidden field gets the value saved under the box's ID. The lookup for
                            ' the hidden field uses the uppercased name from the HiddenField
                            ' attribute.
                            If pageControlsWithHiddenFields IsNot Nothing AndAlso pageControlsWithHiddenFields.ContainsKey(strControlId) Then
                                DirectCast(pnlMain.FindControl(strControlId), Web.UI.WebControls.TextBox).Text = pageControlsWithHiddenFields(strControlId)
                                Dim hdnControlId As String = DirectCast(pnlMain.FindControl(strControlId), Web.UI.WebControls.TextBox).Attributes("HiddenField")
                                If String.IsNullOrEmpty(hdnControlId) Then
                                    Continue For
                                Else
                                    hdnControlId = hdnControlId.ToUpper()
                                    DirectCast(pnlMain.FindControl(hdnControlId), Web.UI.WebControls.HiddenField).Value = pageControlsWithValues(strControlId)
                                End If

                            Else
                                DirectCast(pnlMain.FindControl(strControlId), Web.UI.WebControls.TextBox).Text = pageControlsWithValues(strControlId)
                            End If
                        Case "HIDDENFIELD"
                            DirectCast(pnlMain.FindControl(strControlId), Web.UI.WebControls.HiddenField).Value = pageControlsWithValues(strControlId)
                        Case "CHECKBOX"
                            ' CType of a string to Boolean accepts "True"/"False" and numeric
                            ' text, so the "1" recorded for an _ft checkbox restores as checked.
                            DirectCast(pnlMain.FindControl(strControlId), Web.UI.WebControls.CheckBox).Checked = CType(pageControlsWithValues(strControlId), Boolean)
                            'case is added journal entry screen dropdown is converted into radiobutton
                        Case "RADIOBUTTONLIST" 
                            DirectCast(pnlMain.FindControl(strControlId), Web.UI.WebControls.RadioButtonList).SelectedValue = pageControlsWithValues(strControlId)

                        Case "DATETIMERANGESELECTOR"
                            Dim startdate As Boolean = DirectCast(pnlMain.FindControl(strControlId), DateTimeRangeSelector).FromDate.HasValue
                    End Select


                End If


            Next
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Captions are looked up by "XX_controlId", with XX a two-letter page prefix. The first miss
    ''' fills the whole shared table. Later misses try to fill it again, but lf_AddCaption skips
    ''' keys already present, so an unknown control just gets an empty string.
    ''' </summary>
    Public Shared Function gf_GetControlCaption(ByVal controlName As String) As String
        If PageControlsCaptions.Keys.Contains(controlName) Then
            Return PageControlsCaptions(controlName)
        Else
            lf_InitilizeControlCaptions()
            If PageControlsCaptions.Keys.Contains(controlName) Then
                Return PageControlsCaptions(controlName)
            Else
                Return String.Empty
            End If
        End If
    End Function
    ''' <summary>
    ''' Shared by all users and requests. It is filled on demand, and only through lf_AddCaption.
    ''' </summary>
    Public Shared PageControlsCaptions As New Dictionary(Of String, String)
    ''' <summary>
    ''' Some keys appear twice (PR_txtstatus); lf_AddCaption keeps the first caption and ignores the
    ''' repeat.
    ''' </summary>
    Private Shared Sub lf_InitilizeControlCaptions()
        lf_AddCaption("CO_txtcontact_name", "Contact Name")
        lf_AddCaption("CO_txtcompany_name", "Company Name")
        lf_AddCaption("CO_txtjob_title", "Job Title")
        lf_AddCaption("CO_txtcontact_type", "Contact Type")
        lf_AddCaption("CO_drscreate_date_ft", "Created Date")
        lf_AddCaption("CO_drsmodify_date_ft", "Modified Date")
        lf_AddCaption("NO_txtproject_number_ft", "Project No.")
        lf_AddCaption("NO_txtproject_name_ft", "Project Name")
        lf_AddCaption("NO_txtdescription_ft", "Type")
        lf_AddCaption("NO_drscreate_date", "Created Date")
        lf_AddCaption("NO_drsmodify_date", "Modified Date")
        lf_AddCaption("TI_txtclc_user_name_ft", "Employee")
        lf_AddCaption("TI_txtproject_number_fm", "Project No.")
        lf_AddCaption("TI_txtproject_name_fm", "Project Name")
        lf_AddCaption("TI_txtclc_display_phasename", "Phase")
        lf_AddCaption("TI_txtclc_display_jobcodename", "Job Code")
        lf_AddCaption("TI_txtclc_display_taskname", "Task")
        lf_AddCaption("TI_drsslip_date", "Slip Date")
        lf_AddCaption("TI_rdoslip_type_id", "Slip Type")
        lf_AddCaption("TI_rdoflag_cap_ft", "Service Type")
        lf_AddCaption("SU_txtproject_number_ft", "Project No.")
        lf_AddCaption("SU_txtproject_name_ft", "Project Name")
        lf_AddCaption("SU_txtcontact_id_ft", "Contact Name")
        lf_AddCaption("SU_txtsubmittal_nr", "Submittal No.")
        lf_AddCaption("SU_txtsubmittal_type_id_ft", "Type")
        lf_AddCaption("SU_txtstatus_id_ft", "Status")
        lf_AddCaption("IN_drsinvoice_date", "Invoice Date")
        lf_AddCaption("IN_txtinvoice_number", "Invoice No.")
        lf_AddCaption("IN_txtinvoice_method", "Invoice Method")
        lf_AddCaption("IN_txtproject_number_ft", "Project No.")
        lf_AddCaption("IN_txtproject_name_ft", "Project Name")
        lf_AddCaption("IN_txtcontact_name_fm", "Contact Name")
        lf_AddCaption("TR_drstransaction_date", "Transaction Date")
        lf_AddCaption("TR_txtamount", "Amount")
        lf_AddCaption("TR_txtproject_number_ft", "Project No.")
        lf_AddCaption("TR_txtproject_name_ft", "Project Name")
        lf_AddCaption("TR_txtcontact_name_fm", "Contact Name")
        lf_AddCaption("DO_txtproject_number_ft", "Project No.")
        lf_AddCaption("DO_txtproject_name_ft", "Project Name")
        lf_AddCaption("DO_txtcontact_name_ft", "Contact Name")
        lf_AddCaption("DO_txtclc_user_name_ft", "Last Viewed By")
        lf_AddCaption("DO_txttitle", "Title")
        lf_AddCaption("DO_txtfile_name", "File Name")
        lf_AddCaption("EV_txtproject_number_fm", "Project No.")
        lf_AddCaption("EV_drsstart_datetime", "Event Date")
        lf_AddCaption("EV_txtproject_name_fm", "Project Name")
        lf_AddCaption("EV_txtname", "Event")
        lf_AddCaption("EV_txtname_fm", "Type")
        lf_AddCaption("EV_txtclc_eventstatus", "Event Status")
        lf_AddCaption("PR_txtproject_number", "Project No.")
        lf_AddCaption("PR_txtproject_name", "Project Name")
        lf_AddCaption("PR_txtdescription_fm", "Description")
        lf_AddCaption("PR_txtstatus", "Status")
        lf_AddCaption("PR_txtproject_number_ft", "Project No.")
        lf_AddCaption("PR_txtproject_Name_ft", "Project Name")
        lf_AddCaption("PR_txtproject_type_id_ft", "Type")
        lf_AddCaption("PR_txtphase_name_ft", "Phase")
        lf_AddCaption("PR_txtstatus", "Status")
        lf_AddCaption("PR_txttask", "Task")
        lf_AddCaption("PR_txtdescription_ft", "Description")
        lf_AddCaption("RF_txtproject_number_ft", "Project No.")
        lf_AddCaption("RF_txtproject_name_ft", "Project Name")
        lf_AddCaption("RF_txtcontact_id_ft", "Contact Name")
        lf_AddCaption("RF_drsdate_received", "Received Date")
        lf_AddCaption("RF_drsclc_due_date", "Due Date")
        lf_AddCaption("RF_drsdate_returned", "Returned Date")
        lf_AddCaption("DR_txtproject_number_fm", "Project No.")
        lf_AddCaption("DR_txtproject_name_fm", "Project Name")
        lf_AddCaption("DR_txtdescription_fm", "Status")
    End Sub

    Private Shared Sub lf_AddCaption(ByVal keyName As String, ByVal value As String)
        ' The lock serialises concurrent adds to the shared dictionary, so two requests filling it
        ' at once cannot both add the same key.
        SyncLock PageControlsCaptions
            If Not PageControlsCaptions.Keys.Contains(keyName) Then
                PageControlsCaptions.Add(keyName, value)
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Builds the criteria summary, one entry per control with a known caption, each entry as "
    ''' -Caption|.value|~". Dates are reformatted for display. For example, page "contacts" and
    ''' txtcontact_name = "Smith" look up CO_txtcontact_name and give "     -Contact Name|.Smith|~".
    ''' pageName must have at least two characters. TrimEnd removes only whitespace, so the final
    ''' "|~" stays.
    ''' </summary>
    Public Shared Function gf_GetSearchControlCaption(ByVal pageName As String, ByVal PageControls As Dictionary(Of String, String)) As String
        Dim paramCaption As String = String.Empty
        Dim controlValues As String = String.Empty
        Dim controlCaption As String = String.Empty
        Dim fromDateString As String = String.Empty
        Dim toDateString As String = String.Empty

        For Each keyValue As KeyValuePair(Of String, String) In PageControls
            controlCaption = gf_GetControlCaption(pageName.ToUpper.Substring(0, 2) & "_" & keyValue.Key)

            If Not String.IsNullOrEmpty(controlCaption) Then
                ' A value containing "Date" and a semicolon is the "FromDate:x;ToDate:y" form for
                ' a range with both ends. The prefixes are removed, the text is split at the
                ' semicolon, and each half is formatted.
                If keyValue.Value.Contains("Date") AndAlso keyValue.Value.Contains(";") Then
                    controlValues = keyValue.Value.Replace("FromDate:", "")
                    controlValues = controlValues.Replace("ToDate:", "")
                    fromDateString = AOCulture.gf_ApplyDateFormat(controlValues.Substring(0, controlValues.IndexOf(";")))
                    toDateString = AOCulture.gf_ApplyDateFormat(controlValues.Substring(controlValues.IndexOf(";") + 1))
                    paramCaption &= ("     -" & controlCaption & "|.FromDate:" & fromDateString & ";ToDate:" & toDateString) & "|~"
                ElseIf keyValue.Value.StartsWith("FromDate:") OrElse keyValue.Value.StartsWith("ToDate:") Then
                    controlValues = keyValue.Value.Substring(keyValue.Value.IndexOf(":") + 1)
                    paramCaption &= ("     -" & controlCaption & "|." & keyValue.Value.Substring(0, keyValue.Value.IndexOf(":") + 1) & AOCulture.gf_ApplyDateFormat(controlValues)) & "|~"
                Else
                    paramCaption &= ("     -" & controlCaption & "|." & keyValue.Value) & "|~"
                End If
            End If
            controlCaption = String.Empty
        Next
        Return paramCaption.TrimEnd
    End Function

    ''' <summary>
    ''' Runs a scalar query on the session's cnGlobal connection and converts the result text to
    ''' Single. An empty result counts as 0; text that is not numeric throws on conversion, and the
    ''' catch rethrows it to the caller.
    ''' </summary>
    Public Shared Function gf_GetTotalRecords(ByVal strQURY) As Single
        Try
            Dim RS As String = gf_ExecuteQueryScalar(strQURY, System.Web.HttpContext.Current.Session("cnGlobal"))
            If RS = "" Then RS = "0"
            Return RS
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class

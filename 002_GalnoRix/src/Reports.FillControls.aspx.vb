' Fills the report centre's filter controls for a selected report and opens the search page that
' matches it. fp_fillControls stores the report id in Session and decides whose report_filters row
' to read. That is the user's own row, or the report owner's row when IsCustom is 3 and the user
' has none, and the chosen id goes into Session("sUserID"). It then loads that row and calls a
' chain of fp_ helpers, which read the same Session keys and ViewState("CustomReportSelected") to
' set the as-of date, the dropdowns and the output choice. btnSearch_Click and fp_FoundSet rely on
' fp_fillControls having set Session("Reports_report_id") first, and fp_FoundSet also relies on
' Session("sUserID").
Imports System.Web
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Picks a search page from the base_table_name stored for the current report, then opens it in
    ''' a popup window on the client.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim sqlQry As String
        Dim strBaseName As String
        Dim strSearchPage As String = ""


        ' The session's report id is placed inside a quoted SQL literal after its single quotes
        ' are doubled.
        sqlQry = "SELECT base_table_name from report where report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "'"
        strBaseName = gf_ExecuteQueryScalar(sqlQry, HttpContext.Current.Session("cnGlobal"))

        ' ToUpper makes the match case-insensitive, so a stored "contact" or "Contact" both open
        ' ContactSearch.aspx. Every path is relative, two folders above this page.
        Select Case strBaseName.ToUpper
            Case "CONTACT"
                strSearchPage = "../../Search/ContactSearch.aspx"
            Case "DOCUMENT"
                strSearchPage = "../../Search/DocumentsSearch.aspx"
            Case "DRAWING"
                strSearchPage = "../../Search/DrawingSearch.aspx"
            Case "EVENT"
                strSearchPage = "../../Cal/CalendarEventSearch.aspx"
            Case "INVOICE"
                strSearchPage = "../../Search/BillingSearch.aspx"
            Case "NOTE"
                strSearchPage = "../../Search/NotesSearch.aspx"
            Case "PROJECT"
                strSearchPage = "../../Search/ProjectSearch.aspx"
            Case "SUBMITTAL"
                strSearchPage = "../../Search/SubmittalsSearch.aspx"
            Case "TIME_EXPENSE"
                strSearchPage = "../../TimeExpense/TimeSearch.aspx"
            Case "TRANSACTION"
                strSearchPage = "../../Search/TransactionSearch.aspx"
            Case "TASK"
                strSearchPage = "../../Search/ChecklistTask_Search.aspx"
            Case "RFI"
                strSearchPage = "../../Search/RFISearch.aspx"
            ' Any other base table name, including an empty one, shows an alert and returns before
            ' the flag is set or a window is opened.
            Case Else
                Alert.Show("Search not available")
                Return
        End Select


        ' The search pages are 001's, a web application of its own beside the report centre's
        ' folder: the report's id puts the search in the report centre's mode there, and its found
        ' set reaches the report as the user's saved found set of the report.
        strSearchPage &= "?ReportID=" & Server.UrlEncode(CStr(Session("Reports_report_id")))
        'open search window
        Search.gb_RequestFromReportCenter = True
        ' The script is registered under the type Reports and the key "MyWin", so a second
        ' registration with that key in the same request is ignored. Because the window is named
        ' 'Search', a later click loads into that same window instead of opening another one.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "MyWin", "<script language=Javascript> window.open('" + strSearchPage + "','Search','status=0,top=20,left=70,toolbar=0,height=850,scrollbars=1,resizable=1, width=1050');</script>")
    End Sub
    ''' <summary>
    ''' The user's found set of the selected report (report_filters), where 001's search pages, an
    ''' application of their own, leave it: its size or its query.
    ''' </summary>
    Private Function fp_FoundSet(ByVal pColumn As String) As String
        Dim lcSQL As New SQLNative
        ' ToString throws if either Session key is missing, and Guid.Parse throws FormatException
        ' when the stored id is not a GUID string.
        lcSQL.AddParameter("@report", SqlDbType.UniqueIdentifier, Guid.Parse(Session("Reports_report_id").ToString))
        lcSQL.AddParameter("@user", SqlDbType.UniqueIdentifier, Guid.Parse(Session("sUserID").ToString))
        ' pColumn is joined into the SQL text rather than passed as a parameter, so the caller
        ' names the column. Appending "" turns a Nothing or DBNull result into an empty string.
        Return lcSQL.ExecuteScalar("SELECT " & pColumn & " FROM report_filters WHERE report_id = @report AND user_id = @user") & ""
    End Function
    ''' <summary>
    ''' Resets the found-set state, then fills the page from the report and report_filters rows for
    ''' pReportID. The order matters, because the helpers called further down read Session keys that
    ''' are set earlier in this method.
    ''' </summary>
    Protected Sub fp_fillControls(ByVal pReportID As String)
        Dim dt As DataTable
        Dim dt_row As DataRow

        Dim sSQL As String = ""
        Session("CurrentReportCenterSession") = Nothing
        dt_CurrentSearchtable = Nothing
        fstrSearchTableName = String.Empty
        lblRecordCount.Text = "0 Records found"

        ' A category node hides the bottom panel, but the rest of the method still runs for it.
        If report.fp_IsCategory(pReportID) Then

            divBottom.Style.Add("display", "none")

        Else
            divBottom.Style.Add("display", "block")

        End If
        ' Must be stored before any helper runs, because fp_AsOfDate, fp_SelectddOne,
        ' fp_SelectddTwo and fp_FoundSet all read this key.
        Session("Reports_report_id") = pReportID

        ' The filter row defaults to the logged-in user's own row.
        Dim lstrUserID As String = Session("gs_user_id").ToString
        sSQL = "SELECT IsCustom, user_id FROM report WHERE report_id = '" & Replace(pReportID, "'", "''") & "';"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        ' Example: IsCustom "3" with a count of 0 (or an empty result) switches to the report
        ' owner's user_id, so the user sees the owner's saved filters. Any other IsCustom value
        ' keeps the user's own id.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Rows(0)("IsCustom").ToString = "3" Then
            sSQL = "SELECT count(report_filters_id) FROM report_filters WHERE user_id = '" & Replace(Session("gs_user_id").ToString, "'", "''") & "' AND report_id = '" & Replace(pReportID, "'", "''") & "';"
            sSQL = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
            If sSQL = "" OrElse sSQL = "0" Then
                lstrUserID = dt.Rows(0)("user_id").ToString
            End If
        End If
        ' fp_AsOfDate and fp_FoundSet read this id rather than gs_user_id, so whoever's row was
        ' chosen above is used throughout.
        Session("sUserID") = lstrUserID

        'Filling the controls here
        sSQL = "SELECT R.report_id, description, parent_id, RF.foundset_use, RF.foundset_size, sql_query, IsCustom, name, RF.report_output FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id WHERE R.report_id = '" & Replace(pReportID, "'", "''") & "' "
        ' Because of the INNER JOIN, no row comes back when lstrUserID has no report_filters row
        ' for this report. In that case nothing below runs, and the controls keep the reset
        ' values, including "0 Records found".
        sSQL = sSQL & "AND RF.user_id = '" & Replace(lstrUserID, "'", "''") & "';"

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dt_row = dt.Rows(0)
            txtDescription.Text = dt_row.Item("description") & ""
            ' A fixed product word in the stored description is swapped for
            ' Session("ProductMode").
            txtDescription.Text = txtDescription.Text.Replace("ArchiOffice", Session("ProductMode"))

            ' The hidden field gets the same substituted text, so it starts out equal to the
            ' visible description.
            hiddenDescriptionOldValue.Value = dt_row.Item("description") & ""
            hiddenDescriptionOldValue.Value = hiddenDescriptionOldValue.Value.Replace("ArchiOffice", Session("ProductMode"))
            'if custom report is selected than set the session with default parent Report-ID which to be used for Format-Dropdowns
            If ViewState("CustomReportSelected") = True Then
                Session("Reports_Parent_report_id") = dt_row.Item("parent_id")
            Else
                Session("Reports_Parent_report_id") = Nothing
            End If

            ' Unlike Reports_Parent_report_id, this key is set whether or not a custom report is
            ' selected.
            Session("ParentReportID") = dt_row.Item("parent_id")

            'Use Current Foundset
            chkUseCurrentFoundSet.Checked = False

            lblReportName.Text = report.GetReportName(Session("Reports_report_id").ToString)

            'For AsOfDate Control
            fp_AsOfDate()

            'For Sorting DropDownlist Control (for some reports)
            fp_SelectSort()

            'For Select Address DropDownlist Control (for some reports)
            fp_SelectAddressToUse()

            'DDONE (1st DropDownlist for some reports)
            fp_SelectddOne()

            'DDTWO (2nd DropDownlist for some reports)
            fp_SelectddTwo()

            ' Receives the parent_id of the loaded row, not the selected report's own id.
            fp_ChangeCheckBoxlbl(dt_row.Item("parent_id").ToString)

            'Select Projects
            fp_ProjectStatus()

            'RANGE REPORTS
            fp_SelectGeneralDateRange()

            'Use Current Foundset
            If Not IsDBNull(dt_row.Item("foundset_use")) AndAlso dt_row.Item("foundset_use") <> 0 Then
                chkUseCurrentFoundSet.Checked = True
            Else
                chkUseCurrentFoundSet.Checked = False
            End If

            ' Example: a foundset_size of 42 shows "42 Records found", and DBNull shows " Records
            ' found".
            lblRecordCount.Text = dt_row.Item("foundset_size") & " Records found"

            ' A DataRow field holds DBNull rather than Nothing when empty, so this test passes for
            ' every loaded row.
            If Not dt_row.Item("sql_query") Is Nothing Then

                ' The report path is chosen only when no custom report is selected in ViewState.
                If ViewState("CustomReportSelected") = False Then
                    ' Only IsCustom = 1 uses a custom path: the upload folder plus DBID plus
                    ' "Custom Reports" in HOST mode, or ../Reports/Custom/ otherwise. Any other
                    ' value, for example name "Payroll" with IsCustom 0, gives
                    ' "../Reports/Payroll.rpt".
                    If Not IsDBNull((dt_row.Item("IsCustom"))) AndAlso dt_row.Item("IsCustom") = 1 Then
                        If HttpContext.Current.Session("Mode") = "HOST" Then
                            Session("isCustomReport") = True
                            ViewState("isCustomReport") = True
                            ViewState("ReportPath") = HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports\" & dt_row.Item("name") & ".rpt"
                        Else
                            Session("isCustomReport") = False
                            ViewState("isCustomReport") = False
                            ViewState("ReportPath") = "../Reports/Custom/" & dt_row.Item("name") & ".rpt"
                        End If
                    Else
                        Session("isCustomReport") = False
                        ViewState("isCustomReport") = False
                        ViewState("ReportPath") = "../Reports/" & dt_row.Item("name") & ".rpt"
                    End If
                End If

                ' "False" keeps the stored sql_query as it is. A result containing PARENTID has
                ' that text removed, and the remainder is used as the report id whose SPExeCommand
                ' is read. Any other result reads this report's own SPExeCommand.
                If fp_IsSQLFliterReady() = "False" Then
                    Session("Report_sql_query") = dt_row.Item("sql_query")
                ElseIf fp_IsSQLFliterReady().ToString.Contains("PARENTID") Then
                    sSQL = "SELECT SPExeCommand FROM report WHERE report_id = '" & Replace(fp_IsSQLFliterReady().ToString.Replace("PARENTID", ""), "'", "''") & "'"
                    sSQL = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                    sSQL = sSQL.TrimStart
                    ' Everything before the first SELECT, matched in any letter case, is cut away.
                    ' For example, "EXEC p; SELECT a FROM b" becomes "SELECT a FROM b". A command
                    ' with no SELECT makes IndexOf return -1, and Remove then throws
                    ' ArgumentOutOfRangeException.
                    sSQL = sSQL.Remove(0, sSQL.IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                    Session("Report_sql_query") = sSQL
                Else
                    sSQL = "SELECT SPExeCommand FROM report WHERE report_id = '" & Replace(pReportID.ToString, "'", "''") & "'"
                    sSQL = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                    sSQL = sSQL.TrimStart
                    sSQL = sSQL.Remove(0, sSQL.IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                    Session("Report_sql_query") = sSQL
                End If

                'disable Export, RTF and PDF and show the Viewer for these reports
                If tvStandardReports.SelectedNode.Value = "00000093-0000-0000-0000-000000000000" Or tvStandardReports.SelectedNode.Value = "00000099-0000-0000-0000-000000000000" Or
                    tvStandardReports.SelectedNode.Value = "00000100-0000-0000-0000-000000000000" Or tvStandardReports.SelectedNode.Value = "00000101-0000-0000-0000-000000000000" Then
                    rdbPDF.Enabled = False
                    rdbRTF.Enabled = False
                    rdbExport.Enabled = False
                    rdbViewer.Visible = True
                Else
                    rdbPDF.Enabled = True
                    rdbRTF.Enabled = True
                    rdbExport.Enabled = True
                    rdbViewer.Visible = False
                End If

                ' Both "VIEWER" and an unknown or empty value select the viewer when it is visible
                ' and PDF otherwise. So a stored "viewer" on a report outside the four listed
                ' nodes checks PDF.
                Dim lstrOutPut As String = dt_row.Item("report_output").ToString.ToUpper
                Select Case lstrOutPut
                    Case "PDF"
                        rdbPDF.Checked = True
                        rdbViewer.Checked = False
                        rdbRTF.Checked = False
                        rdbExport.Checked = False
                    Case "VIEWER"
                        rdbPDF.Checked = Not rdbViewer.Visible
                        rdbViewer.Checked = rdbViewer.Visible
                        rdbRTF.Checked = False
                        rdbExport.Checked = False
                    Case "RTF"
                        rdbPDF.Checked = False
                        rdbViewer.Checked = False
                        rdbRTF.Checked = True
                        rdbExport.Checked = False
                    Case "EXPORT"
                        rdbPDF.Checked = False
                        rdbViewer.Checked = False
                        rdbRTF.Checked = False
                        rdbExport.Checked = True
                    Case Else
                        rdbPDF.Checked = Not rdbViewer.Visible
                        rdbViewer.Checked = rdbViewer.Visible
                        rdbRTF.Checked = False
                        rdbExport.Checked = False
                End Select

            End If
        End If
        ' The table from the second query is disposed. The first table was replaced when dt was
        ' reassigned, so only this one is released here.
        If dt IsNot Nothing Then dt.Dispose()
        dt_row = Nothing
    End Sub
    ''' <summary>
    ''' Shows the as-of date box for four named reports and preloads it with embedded_eval from the
    ''' chosen filter row.
    ''' </summary>
    Private Sub fp_AsOfDate()
        Dim strReportName As String = ""
        Dim strsql As String = "SELECT embedded_eval FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id WHERE R.report_id = '" & Replace(Session("Reports_report_id").ToString, "'", "''") & "' "

        ' Both branches end up filtering on the value of Session("sUserID"), since the first
        ' applies only when the two ids are equal.
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strsql = strsql & "AND RF.user_id = '" & Replace(Session("gs_user_id").ToString, "'", "''") & "';"
        Else
            strsql = strsql & "AND RF.user_id = '" & Replace(Session("sUserID").ToString, "'", "''") & "';"
        End If

        Dim objSql As New SQLNative
        Dim dr As SqlDataReader = objSql.ExecuteSqlReader(strsql)
        ' The result of Read is not checked. HasRows is what guards each access to embedded_eval,
        ' so a missing filter row leaves the text box as it was.
        dr.Read()

        ' A selected custom report is matched by its parent report's name, so it gets the same
        ' controls as its parent.
        If ViewState("CustomReportSelected") = True Then
            strReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
        Else
            strReportName = report.GetReportName(Session("Reports_report_id").ToString)
        End If

        ' The names are compared exactly and case-sensitively; any other name hides both the date
        ' box and its label.
        Select Case strReportName
            Case "Accounts Receivable Report"
                If dr.HasRows Then
                    txtASOFDate.Text = dr.Item("embedded_eval").ToString
                End If
                txtASOFDate.Visible = True
                lblAsOf.Visible = True
            Case "Accounts Receivable 8 Steps"
                If dr.HasRows Then
                    txtASOFDate.Text = dr.Item("embedded_eval").ToString
                End If
                txtASOFDate.Visible = True
                lblAsOf.Visible = True
            Case "Accounts Receivable Detail"
                If dr.HasRows Then
                    txtASOFDate.Text = dr.Item("embedded_eval").ToString
                End If
                txtASOFDate.Visible = True
                lblAsOf.Visible = True
            Case "Time Card Bi-Weekly"
                If dr.HasRows Then
                    txtASOFDate.Text = dr.Item("embedded_eval").ToString
                End If
                txtASOFDate.Visible = True
                lblAsOf.Visible = True
            Case Else
                txtASOFDate.Visible = False
                lblAsOf.Visible = False
        End Select

        ' Only the reader is closed here; whatever else SQLNative holds is not handled in this
        ' method.
        If dr.IsClosed = False Then dr.Close()

    End Sub
    ''' <summary>
    ''' Offers "Detail" and "Summary" for the listed report names, using the parent's name when a
    ''' custom report is selected. Any other name calls fp_FillddOne with False and an array that
    ''' was never filled.
    ''' </summary>
    Private Function fp_SelectddOne()
        Dim strReportName As String
        Dim arrOne() As String


        'Filling ddOne here
        If ViewState("CustomReportSelected") = True Then
            strReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
        Else
            strReportName = report.GetReportName(Session("Reports_report_id").ToString)
        End If

        Select Case strReportName
            Case "Expense Card Report", "Payroll", "Periodic Totals", "Project Time-Expense Report", "Time-Expense Report", "Time-Expense Report with Cost",
             "Time Card Profitability Report", "Time Card Report", "Budget Hours", "Budget vs Actual", "Budgeted vs Invoiced", "Profitability - Accrued",
             "Billing Summary", "Project Billing Summary", "Retainer Report", "Events and To Do Items", "Profitability - Accrued With Expenses",
             "Profitability - Cash With Expenses", "Revenue Forecast", "Profitability - Cash"
                arrOne = New String() {"Detail", "Summary"}

                fp_FillddOne(arrOne, True)
            Case Else
                fp_FillddOne(arrOne, False)
        End Select

    End Function

    ''' <summary>
    ''' Chooses the second dropdown's items by report name, again using the parent's name for a
    ''' selected custom report. The three groups get different lists, for example "Payroll" gets
    ''' only Weekly and Only Summary Totals. Any other name passes False and an array that was never
    ''' filled.
    ''' </summary>
    Private Function fp_SelectddTwo()
        Dim strReportName As String
        Dim arrTwo() As String

        If ViewState("CustomReportSelected") = True Then
            strReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
        Else
            strReportName = report.GetReportName(Session("Reports_report_id").ToString)
        End If

        Select Case strReportName
            Case "Expense Card Report", "Periodic Totals", "Project Time-Expense Report", "Time-Expense Report", "Time-Expense Report with Cost",
             "Time Card Profitability Report", "Time Card Report", "Time-Expense Report with Notes"
                arrTwo = New String() {"Daily", "Weekly", "Monthly", "Only Summary Totals"}

                fp_FillddTwo(arrTwo, True)
            Case "Payroll"
                arrTwo = New String() {"Weekly", "Only Summary Totals"}

                fp_FillddTwo(arrTwo, True)
            Case "Detail Bill Report", "Payments", "Transactions"
                arrTwo = New String() {"None", "Monthly"}

                fp_FillddTwo(arrTwo, True)
            Case Else
                fp_FillddTwo(arrTwo, False)
        End Select

    End Function


End Class

Imports Microsoft.VisualBasic
Imports BusinessObjectsLayer
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports AspNet = System.Web.UI.WebControls
Imports System.IO
Imports System.Web
Imports System.XML
Imports System.Management
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports System
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Linq
Imports System.Web.Services
Imports System.Web.Script.Serialization

Partial Public Class Reports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs the selected report in stages. It saves the page filters, fetches the report rows into
    ''' Session("ReportDS") and narrows them to the current found set when asked. It applies the
    ''' grouping sort and address filters, builds Crystal parameters and a record selection formula,
    ''' loads the report and opens ReportView.aspx on it. Each failure shows Alert.Show and returns
    ''' without opening the viewer.
    ''' </summary>
    Private Sub btnRunReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRunReport.Click
        ' When fp_EditionCheck returns True the click ends here, before any filters are saved or
        ' data is queried.
        If fp_EditionCheck() Then
            Exit Sub
        End If

        ' ViewOption starts as "VIEWER" and is overwritten near the end with the view option the
        ' loaded report reports back.
        Session("isCustomReport") = Me.ViewState("isCustomReport")
        Session("CalledFrom") = "Reports"
        Session("ViewOption") = "VIEWER"
        Dim sSortBy As String
        ' sAddressToUseCriteria collects the labels of ticked address rows, each followed by a
        ' comma, and iCount counts those rows.
        Dim sAddressToUseCriteria As String = ""
        Dim dtFromDate As Date
        Dim dtToDate As Date
        Dim strFirstGroupBy As String
        Dim iCount As Integer = 0

        System.Web.HttpContext.Current.Session("PAGECALLEDFROM") = Nothing

        ' Saving the filters first matters: the found-set lookup further down reads foundset_pks
        ' back from the report_filters row this call writes for the current report and user.
        fp_RememberLastUsedFilters()
        Try
            Dim objSQLExecute As New SQLNative
            Dim dsReportData As New DataSet
            Dim sSearchCriteria As String
            Dim blnCommitCode As Boolean = True

            ' The query defaults to the text held in Session("Report_sql_query"). The branches
            ' below replace it with the report's stored SPExeCommand when fp_IsSQLFliterReady
            ' returns "True", when the report is one of two fixed ids, or when the returned value
            ' names a parent report.
            sSearchCriteria = Context.Session("Report_sql_query")
            If fp_IsSQLFliterReady() = "True" OrElse Session("Reports_report_id") = "00000028-0000-0000-0000-000000000000" OrElse Session("Reports_report_id") = "00000092-0000-0000-0000-000000000000" Then
                sSearchCriteria = "SELECT SPExeCommand FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"
                sSearchCriteria = gf_ExecuteQueryScalar(sSearchCriteria, System.Web.HttpContext.Current.Session("cnGlobal"))
                sSearchCriteria = sSearchCriteria.TrimStart()
                ' Everything before the first SELECT, matched in any letter case, is cut away. For
                ' example "x; SELECT a FROM t" becomes "SELECT a FROM t". If the stored command
                ' has no SELECT, IndexOf gives -1, Remove throws and the Catch below shows the
                ' message.
                sSearchCriteria = sSearchCriteria.Remove(0, sSearchCriteria.IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                If fp_IsSQLFliterReady() = "True" Then
                    ' Remove(0, 6) drops the leading SELECT keyword, so "SELECT a FROM t" becomes
                    ' "SELECT TOP 1  a FROM t". This first fetch then returns at most one row. The
                    ' full data for filter-ready reports is fetched again in the block that starts
                    ' at the second fp_IsSQLFliterReady check.
                    sSearchCriteria = "SELECT TOP 1 " & sSearchCriteria.TrimStart().Remove(0, 6)
                    Call fnCustomiseSPParameters(Nothing, sSearchCriteria)
                End If
                ' With blnCommitCode False the text is run as plain SQL through ExecuteSqlDataSet
                ' rather than as a stored-procedure call.
                blnCommitCode = False
            ElseIf fp_IsSQLFliterReady().ToString.Contains("PARENTID") Then
                ' For a value containing PARENTID, the command is read from the parent report id
                ' held in Session("Reports_Parent_report_id") instead of the selected report.
                sSearchCriteria = "SELECT SPExeCommand FROM report WHERE report_id = '" & Session("Reports_Parent_report_id").ToString.Replace("'", "''") & "'"
                sSearchCriteria = gf_ExecuteQueryScalar(sSearchCriteria, System.Web.HttpContext.Current.Session("cnGlobal"))
                sSearchCriteria = sSearchCriteria.TrimStart().Remove(0, sSearchCriteria.TrimStart().IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                If fp_IsSQLFliterReady() = "True" Then
                    sSearchCriteria = "SELECT TOP 1 " & sSearchCriteria.TrimStart().Remove(0, 6)
                    Call fnCustomiseSPParameters(Nothing, sSearchCriteria)
                End If
                blnCommitCode = False
            End If

            ' The date-range values go into a five-slot array at positions 3 and 4, wrapped in
            ' double quotes. The first three slots stay empty, and report.fp_ReplaceSQLParameters
            ' substitutes them into the query text.
            If drsstart_date_ft.Visible = True Then
                If Not IsNothing(drsstart_date_ft.FromDate) Then
                    Dim startDate As String = drsstart_date_ft.FromDate.ToString()
                    Dim endDate As String = drsstart_date_ft.ToDate.ToString()
                    Dim [paramarray]() As String = {"", "", "", """" & startDate & """", """" & endDate & """"}
                    sSearchCriteria = report.fp_ReplaceSQLParameters(sSearchCriteria, Session("Reports_report_id"), [paramarray])
                Else
                    ' With no start date, the range runs from a fixed early date to Date.MaxValue
                    ' written as yyyy-MM-dd, so the query still gets both ends.
                    Dim startDate As String = "2004-01-01"
                    Dim endDate As String = Date.MaxValue.ToString("yyyy-MM-dd")
                    Dim [paramarray]() As String = {"", "", "", """" & startDate & """", """" & endDate & """"}
                    sSearchCriteria = report.fp_ReplaceSQLParameters(sSearchCriteria, Session("Reports_report_id"), [paramarray])
                End If

                Call fnCustomiseSPParameters(Nothing, sSearchCriteria)
            End If
            Dim ssql As String
            ' IsCustom comes back as text. The stored-procedure path is taken only when no branch
            ' above switched to plain SQL and IsCustom is neither "1" nor "3".
            ssql = "SELECT IsCustom FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"
            ssql = gf_ExecuteQueryScalar(ssql, System.Web.HttpContext.Current.Session("cnGlobal"))
            If blnCommitCode AndAlso (ssql <> "1") AndAlso (ssql <> "3") Then
                Dim scustPara As String = ""
                ' fnCustomiseSPParameters is handed the executor itself here, right before the
                ' stored-procedure call on the next line.
                Call fnCustomiseSPParameters(objSQLExecute, scustPara)
                dsReportData = objSQLExecute.ExecuteSPDataSet(sSearchCriteria, "ReportDS")
                ' When the page shows zero records and the current found set is in use, the rows
                ' are cleared so the report shows nothing rather than every row. Clear keeps the
                ' tables and columns, so the caption read below still works.
                If (lblRecordCount.Text = "0 Records found" AndAlso chkUseCurrentFoundSet.Checked = True) Then
                    dsReportData.Clear()
                End If
            Else
                dsReportData = objSQLExecute.ExecuteSqlDataSet(sSearchCriteria, "ReportDS")
                If (lblRecordCount.Text = "0 Records found" AndAlso chkUseCurrentFoundSet.Checked = True) Then
                    dsReportData.Clear()
                End If
            End If
            objSQLExecute = Nothing

            Session("ReportDS") = dsReportData
            ' The first column's caption becomes sColumnName. It serves as the key column in the
            ' IN list built from the found set and in the in-memory row match further down. A
            ' result with no table makes Tables(0) throw into the Catch.
            ViewState("sColumnName") = dsReportData.Tables(0).Columns(0).Caption
            dsReportData.Dispose()
        Catch ex As Exception
            Alert.Show(ex.Message)
            Exit Sub
        End Try

        If Not Session("ReportDS") Is Nothing Then
            Try
                ' From here on, report names this new instance, so the later
                ' report.fp_ReplaceSQLParameters call and every group property go through it.
                Dim report As New report()
                Dim reportDataView As DataView
                Dim dtpReport_datatable As DataTable

                ' sSortBy starts as Nothing, which & treats as empty. It gathers the display text
                ' of each chosen grouping followed by a comma. For example, "Project Name" then
                ' "Employee" gives "Project Name,Employee,". strFirstGroupBy is passed to
                ' Load_report at the end.
                If (firstSortDD.Items.Count > 0) Then
                    strFirstGroupBy = firstSortDD.SelectedItem.ToString()
                    sSortBy = sSortBy & firstSortDD.SelectedItem.ToString() & ","
                End If

                ' Grouping options are read only while the employee panel is visible. The order of
                ' these checks sets sort precedence: first sort, employee or role, service type,
                ' project, phase, then job code. Expense type sets its group property but adds
                ' nothing to the sort.
                If chkEmployee.Visible = True Then
                    If chkEmployee.Checked = True Then
                        sSortBy = sSortBy & ddEmpRole.SelectedItem.ToString() & ","
                        report.EmployeeORRoleGroup = ddEmpRole.SelectedItem.ToString()
                    End If

                    If chkPageBreak.Checked = True Then
                        report.PageBreak = True
                    End If

                    If chkServiceType.Checked = True Then
                        sSortBy = sSortBy & lblServiceType.Text & ","
                        report.ServiceTypeGroup = lblServiceType.Text
                    End If

                    If chkProject.Checked = True Then
                        sSortBy = sSortBy & ddProject.SelectedItem.ToString() & ","
                        report.ProjectNameORNumberGroup = ddProject.SelectedItem.ToString()
                    End If

                    ' Phase and job code count only when project is also checked, matching how the
                    ' saved filters keep the phase and job code flags only under a chosen project.
                    If chkProject.Checked = True And chkPhase.Checked = True Then
                        sSortBy = sSortBy & lblPhase.Text & ","
                        report.PhaseGroup = lblPhase.Text
                    End If

                    If chkProject.Checked = True And chkJobCode.Checked = True Then
                        sSortBy = sSortBy & lblJobCode.Text & ","
                        report.JobCodeGroup = lblJobCode.Text
                    End If

                    If chkExpenseType.Checked = True Then
                        report.ExpenseTypeGroup = lblExpenseType.Text
                    End If
                End If

                If chkAddressToUse.Checked = True Then
                    ' Every grid row must hold a CheckBox "chked" and a Label "lblAddressToUse".
                    ' Ticked rows contribute their label text, so two ticked rows labelled Home
                    ' and Work give "Home,Work,".
                    For iRowIndex As Integer = 0 To gridAddressToUse.Rows.Count - 1
                        Dim chk As CheckBox = CType(gridAddressToUse.Rows(iRowIndex).FindControl("chked"), CheckBox)
                        Dim _checked As Int32 = IIf(chk.Checked, -1, 0)

                        If _checked = -1 Then
                            sAddressToUseCriteria = sAddressToUseCriteria & CType(gridAddressToUse.Rows(iRowIndex).FindControl("lblAddressToUse"), Label).Text & ","
                            iCount = iCount + 1
                        End If
                    Next
                End If

                ' report.Type is True only when the first dropdown's text is exactly "Detail". Any
                ' other text sets False.
                If ddOne.Items.Count > 0 Then
                    If ddOne.SelectedItem.Text = "Detail" Then
                        report.Type = True
                    Else
                        report.Type = False
                    End If
                End If

                If ddTwo.Items.Count > 0 Then
                    report.Totals = ddTwo.SelectedItem.Text.ToUpper
                End If

                If chkShowHide.Visible = True Then
                    If chkShowHide.Checked = True Then
                        report.ShowHideAdditional = True
                    Else
                        report.ShowHideAdditional = False
                    End If
                End If

                Dim fExists As Boolean = False
                ' In HOST mode with a custom report, ReportPath is used as a file-system path
                ' directly. Otherwise it is treated as a virtual path and mapped with
                ' Server.MapPath. A missing file leads to the "Could not locate" alert.
                If System.Web.HttpContext.Current.Session("Mode") = "HOST" AndAlso Session("isCustomReport") = True Then
                    fExists = System.IO.File.Exists(Me.ViewState("ReportPath"))
                Else
                    fExists = System.IO.File.Exists(Server.MapPath(Me.ViewState("ReportPath")))
                End If
                If fExists Then

                    ' If no output radio button is checked, sViewOption keeps whatever value the
                    ' new report instance started with.
                    If rdbPDF.Checked = True Then
                        report.sViewOption = "PDF"
                    ElseIf rdbViewer.Checked = True Then
                        report.sViewOption = "VIEWER"
                    ElseIf rdbRTF.Checked = True Then
                        report.sViewOption = "RTF"
                    ElseIf rdbExport.Checked = True Then
                        report.sViewOption = "EXPORT"
                    End If

                    report.ReportPath = Me.ViewState("ReportPath")
                    Dim sIDList As String = ""
                    Dim objConnGlobal As SqlConnection
                    Try
                        ' The found-set table is rebuilt only when it is Nothing or empty. The
                        ' saved value is read for the current user, or for sUserID when that
                        ' differs from gs_user_id. It is also stored in Session("FOUNDSETPK"),
                        ' which the later save copies into foundset_pks.
                        If (dt_CurrentSearchtable Is Nothing OrElse dt_CurrentSearchtable.Rows.Count < 1) Then
                            Dim strSearchResult As String = "SELECT foundset_pks FROM report R INNER JOIN report_filters RF  ON R.report_id = RF.report_id "
                            strSearchResult += "WHERE R.report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "' AND RF.user_id = "
                            'if current logged in user is sUserId
                            If Session("sUserID").ToString = Session("gs_user_id").ToString Then
                                strSearchResult += "'" & Replace(CStr(Session("gs_user_id")), "'", "''") & "';"
                            Else
                                strSearchResult += "'" & Replace(CStr(Session("sUserID")), "'", "''") & "';"
                            End If
                            Dim foundset_pks_set As String = gf_ExecuteQueryScalar(strSearchResult, System.Web.HttpContext.Current.Session("cnGlobal"))
                            Session("FOUNDSETPK") = foundset_pks_set
                            ' An empty saved value leaves dt_CurrentSearchtable as it was.
                            ' Otherwise the saved value is passed with the global connection to
                            ' gf_GetDataTable2 to rebuild the table.
                            If foundset_pks_set = "" Then
                            Else
                                objConnGlobal = System.Web.HttpContext.Current.Session("cnGlobal")
                                dt_CurrentSearchtable = gf_GetDataTable2(objConnGlobal, foundset_pks_set)
                            End If
                        End If
                    Catch ex As Exception
                        Alert.Show(ex.Message)
                    End Try

                    Dim reportTypeNew As String = ""
                    If chkUseCurrentFoundSet.Checked = True AndAlso Not dt_CurrentSearchtable Is Nothing AndAlso dt_CurrentSearchtable.Rows.Count > 0 Then
                        Dim sIdColumnCaption As String

                        ' The base table name comes from element 2 of the
                        ' CurrentReportCenterSession list when that exists. Otherwise it is read
                        ' from the report table.
                        If Not Session("CurrentReportCenterSession") Is Nothing Then
                            Dim values As New ArrayList()
                            values = Session("CurrentReportCenterSession")
                            If values.Count > 1 Then
                                reportTypeNew = values(2)
                            End If
                        Else
                            reportTypeNew = gf_ExecuteQueryScalar("SELECT base_table_name FROM report WHERE report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "'", System.Web.HttpContext.Current.Session("cnGlobal"))
                        End If

                        ' The key column is chosen by exact, case-sensitive base-table name; any
                        ' other name uses the first column. Event ids are read as Integer, the
                        ' rest as text. A named column that is absent makes IndexOf return -1, and
                        ' Columns(-1) throws into the outer Catch.
                        If reportTypeNew = "event" Then
                            Dim pk_colNumber As Integer = dt_CurrentSearchtable.Columns.IndexOf("event_id")
                            sIdColumnCaption = dt_CurrentSearchtable.Columns(pk_colNumber).Caption
                            sIDList = String.Join(",", dt_CurrentSearchtable.AsEnumerable().Select(Function(row) row.Field(Of Integer)(sIdColumnCaption)).ToArray())
                        ElseIf reportTypeNew = "Document" Then
                            Dim pk_colNumber As Integer = dt_CurrentSearchtable.Columns.IndexOf("document_id")
                            sIdColumnCaption = dt_CurrentSearchtable.Columns(pk_colNumber).Caption
                            sIDList = String.Join(",", dt_CurrentSearchtable.AsEnumerable().Select(Function(row) row(sIdColumnCaption).ToString()).ToArray())
                        ElseIf reportTypeNew = "submittal" Then
                            Dim pk_colNumber As Integer = dt_CurrentSearchtable.Columns.IndexOf("submittal_id")
                            sIdColumnCaption = dt_CurrentSearchtable.Columns(pk_colNumber).Caption
                            sIDList = String.Join(",", dt_CurrentSearchtable.AsEnumerable().Select(Function(row) row(sIdColumnCaption).ToString()).ToArray())
                        ElseIf reportTypeNew = "rfi" Then
                            Dim pk_colNumber As Integer = dt_CurrentSearchtable.Columns.IndexOf("rfi_id")
                            sIdColumnCaption = dt_CurrentSearchtable.Columns(pk_colNumber).Caption
                            sIDList = String.Join(",", dt_CurrentSearchtable.AsEnumerable().Select(Function(row) row(sIdColumnCaption).ToString()).ToArray())
                        ElseIf reportTypeNew = "note" Then
                            Dim pk_colNumber As Integer = dt_CurrentSearchtable.Columns.IndexOf("note_id")
                            sIdColumnCaption = dt_CurrentSearchtable.Columns(pk_colNumber).Caption
                            sIDList = String.Join(",", dt_CurrentSearchtable.AsEnumerable().Select(Function(row) row(sIdColumnCaption).ToString()).ToArray())
                        Else
                            sIdColumnCaption = dt_CurrentSearchtable.Columns(0).Caption
                            sIDList = String.Join(",", dt_CurrentSearchtable.AsEnumerable().Select(Function(row) row(sIdColumnCaption).ToString()).ToArray())
                        End If

                        ' The joined keys become an IN clause on the report data's first column.
                        ' With sColumnName "ID" and keys 5, 9 and 12, the result is "ID IN
                        ' (5,9,12)".
                        If sIDList <> "" Then
                            sIDList = CStr(ViewState("sColumnName")) & " IN (" & sIDList & ")"
                        End If
                    End If

                    ' Splitting "ID IN (5,9,12)" on commas gives three parts, one per key, so more
                    ' than 250,000 keys stops the run. An empty list splits into one part and
                    ' instead triggers the row-count check on the whole base table.
                    If sIDList = "" OrElse sIDList.Split(",").Count > 250000 Then
                        If sIDList.Split(",").Count > 250000 Then
                            Alert.Show("You Search criteria contains more than 250,000 records. Report cannot be processed. Please modify your search criteria.")
                            Exit Sub
                        Else
                            reportTypeNew = gf_ExecuteQueryScalar("SELECT base_table_name FROM report WHERE report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "'", System.Web.HttpContext.Current.Session("cnGlobal"))
                            reportTypeNew = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM " & reportTypeNew, System.Web.HttpContext.Current.Session("cnGlobal"))

                            ' An empty count is treated as 0. More than 250,000 rows with no found
                            ' set refuses to run the report.
                            If CInt(If(reportTypeNew = "", 0, reportTypeNew)) > 250000 Then
                                Alert.Show("Report cannot be processed as you have not applied any search criteria.Please select some search criteria to run this report.")
                                Exit Sub
                            End If
                        End If


                    End If

                    ' Filter-ready reports, and one fixed report id, fetch their full data again
                    ' here. This time there is no TOP 1, and the found-set keys are added to the
                    ' query.
                    If (fp_IsSQLFliterReady() = "True" Or Session("Reports_report_id").ToString.ToUpper = "00000092-0000-0000-0000-000000000000") Then
                        Try
                            Dim objSQLExecute As New SQLNative
                            Dim dsReportData As New DataSet
                            Dim sSearchCriteria As String
                            sSearchCriteria = Context.Session("Report_sql_query")
                            If fp_IsSQLFliterReady() = "True" OrElse Session("Reports_report_id") = "00000028-0000-0000-0000-000000000000" OrElse Session("Reports_report_id") = "00000092-0000-0000-0000-000000000000" Then
                                sSearchCriteria = "SELECT SPExeCommand FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"
                                sSearchCriteria = gf_ExecuteQueryScalar(sSearchCriteria, System.Web.HttpContext.Current.Session("cnGlobal"))
                                sSearchCriteria = sSearchCriteria.TrimStart().Remove(0, sSearchCriteria.TrimStart().IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                            ElseIf fp_IsSQLFliterReady().ToString.Contains("PARENTID") Then
                                ' Unlike the first fetch, the parent report id here is the value
                                ' returned by fp_IsSQLFliterReady with "PARENTID" removed.
                                Dim sParentFilter = fp_IsSQLFliterReady().ToString.Replace("PARENTID", "")
                                sSearchCriteria = "SELECT SPExeCommand FROM report WHERE report_id = '" & sParentFilter.Replace("'", "''") & "'"
                                sSearchCriteria = gf_ExecuteQueryScalar(sSearchCriteria, System.Web.HttpContext.Current.Session("cnGlobal"))
                                sSearchCriteria = sSearchCriteria.TrimStart().Remove(0, sSearchCriteria.TrimStart().IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                            End If

                            If drsstart_date_ft.Visible = True Then
                                If Not IsNothing(drsstart_date_ft.FromDate) Then
                                    Dim startDate As String = drsstart_date_ft.FromDate.ToString()
                                    Dim endDate As String = drsstart_date_ft.ToDate.ToString()
                                    Dim [paramarray]() As String = {"", "", "", """" & startDate & """", """" & endDate & """"}
                                    sSearchCriteria = report.fp_ReplaceSQLParameters(sSearchCriteria, Session("Reports_report_id"), [paramarray])
                                Else
                                    Dim startDate As String = "2004-01-01"
                                    Dim endDate As String = Date.MaxValue.ToString("yyyy-MM-dd")
                                    Dim [paramarray]() As String = {"", "", "", """" & startDate & """", """" & endDate & """"}
                                    sSearchCriteria = report.fp_ReplaceSQLParameters(sSearchCriteria, Session("Reports_report_id"), [paramarray])
                                End If
                            End If

                            Call fnCustomiseSPParameters(Nothing, sSearchCriteria)

                            ' The stored query must end inside a WHERE clause and alias a
                            ' time_expense table as te, because keys are appended as "AND
                            ' te.time_expense_id IN (...)". They are sent in batches of at most
                            ' 20,000 keys per query.
                            If sIDList <> "" AndAlso Session("Reports_report_id").ToString.ToUpper <> "00000092-0000-0000-0000-000000000000" Then

                                ' Stripping "TEID", parentheses and "IN" leaves only the
                                ' comma-separated keys. For example "TEID IN (1,2,3)" becomes "
                                ' 1,2,3".
                                Dim sstringid As String = sIDList.Replace("TEID", "").Replace("(", "").Replace(")", "").Replace("IN", "")
                                Dim splitlist As String = String.Join(",", sstringid.Split(",").Take(20000))

                                dsReportData = objSQLExecute.ExecuteSqlDataSet(sSearchCriteria & " AND  te.time_expense_id IN (" & splitlist & ")", "ReportDS")

                                ' Removing the batch text leaves a leading comma, which the loop
                                ' strips before taking the next 20,000 keys and merging their rows
                                ' into the first table. With 45,000 keys the batches are 20,000,
                                ' 20,000 and 5,000. The empty remainder then splits into one part
                                ' and ends the loop.
                                sstringid = sstringid.Replace(splitlist, "")
                                Dim iCountID As Integer = sstringid.Split(",").Count
                                While (iCountID > 1)
                                    If sstringid.StartsWith(",") Then
                                        sstringid = sstringid.Remove(0, 1)
                                    End If
                                    splitlist = String.Join(",", sstringid.Split(",").Take(20000))
                                    Dim dsReport As DataTable = gf_GetDataTable(sSearchCriteria & " AND  te.time_expense_id IN (" & splitlist & ")")
                                    dsReportData.Tables(0).Merge(dsReport)
                                    sstringid = sstringid.Replace(splitlist, "")
                                    iCountID = sstringid.Split(",").Count
                                End While

                            Else
                                ' For this parent report with the found set in use, the same
                                ' batching applies. An empty key list is replaced by the quoted
                                ' text of Guid.Empty, so the IN clause always has one item.
                                If Session("ParentReportID").ToString() = "00000066-0000-0000-0000-000000000000" AndAlso chkUseCurrentFoundSet.Checked Then
                                    Dim sstringid As String = sIDList.Replace("TEID", "").Replace("(", "").Replace(")", "").Replace("IN", "")
                                    Dim splitlist As String = String.Join(",", sstringid.Split(",").Take(20000))

                                    Dim finalidslist As String = If(splitlist <> "", splitlist, "'" & Guid.Empty.ToString() & "'")
                                    dsReportData = objSQLExecute.ExecuteSqlDataSet(sSearchCriteria & " AND  te.time_expense_id IN (" & finalidslist & ")", "ReportDS")

                                    If splitlist <> "" Then
                                        sstringid = sstringid.Replace(splitlist, "")
                                        Dim iCountID As Integer = sstringid.Split(",").Count
                                        While (iCountID > 1)
                                            If sstringid.StartsWith(",") Then
                                                sstringid = sstringid.Remove(0, 1)
                                            End If
                                            splitlist = String.Join(",", sstringid.Split(",").Take(20000))
                                            Dim dsReport As DataTable = gf_GetDataTable(sSearchCriteria & " AND  te.time_expense_id IN (" & splitlist & ")")
                                            dsReportData.Tables(0).Merge(dsReport)
                                            sstringid = sstringid.Replace(splitlist, "")
                                            iCountID = sstringid.Split(",").Count
                                        End While
                                    End If
                                Else
                                    ' Without a key list the full query runs with no restriction
                                    ' on time_expense_id.
                                    dsReportData = objSQLExecute.ExecuteSqlDataSet(sSearchCriteria, "ReportDS")
                                End If
                            End If


                            ' A found set that was asked for but could not be loaded empties the
                            ' data rather than reporting every row.
                            If (dt_CurrentSearchtable Is Nothing OrElse dt_CurrentSearchtable.Rows.Count = 0) AndAlso chkUseCurrentFoundSet.Checked Then
                                dsReportData.Clear()
                            End If

                            objSQLExecute = Nothing
                            Session("ReportDS") = dsReportData
                            dsReportData.Dispose()
                        Catch ex As Exception
                            Alert.Show(ex.Message)
                            Exit Sub
                        End Try
                    End If

                    ' This is the data from whichever fetch ran last, because the second fetch
                    ' overwrites Session("ReportDS").
                    dtpReport_datatable = DirectCast(Session("ReportDS"), DataSet).Tables(0)

                    If sIDList <> "" Then
                        Dim colName As String = ViewState("sColumnName")
                        ' The IN clause is unpicked back into uppercase keys by dropping quotes,
                        ' the column name, parentheses, "IN" and spaces. "ID IN (5,9)" gives "5"
                        ' and "9". Rows match when their key column's uppercased text is in that
                        ' list.
                        Dim accountList() As String = sIDList.Replace("'", "").ToUpper.Replace(colName.ToUpper, "").Replace("(", "").Replace(")", "").Replace("IN", "").Replace(" ", "").Split(",")

                        Dim query1 = From contact In dtpReport_datatable Where accountList.Contains(contact(colName).ToString().ToUpper())
                        ' CopyToDataTable throws on an empty sequence, so no match yields an empty
                        ' clone with the same columns instead.
                        reportDataView = If(query1.Any, query1.CopyToDataTable, dtpReport_datatable.Clone).DefaultView
                    Else
                        reportDataView = New DataView(DirectCast(Session("ReportDS"), DataSet).Tables(0))
                    End If

                    ' The comma-terminated group list is turned by fp_CreateSortBy into the
                    ' DataView sort expression.
                    If Not sSortBy = "" Then
                        reportDataView.Sort = fp_CreateSortBy(sSortBy)
                    End If

                    ' The address filter from fp_CreateAddressToUse is applied as the RowFilter in
                    ' all three branches. The middle branch also sets sIDList to an empty IN list
                    ' on the first column when the found set is on but held no keys.
                    If Not sAddressToUseCriteria = "" Then
                        If Not sIDList = "" Then
                            reportDataView.RowFilter = fp_CreateAddressToUse(sAddressToUseCriteria)
                        ElseIf sIDList = "" AndAlso chkUseCurrentFoundSet.Checked = True Then
                            sIDList = reportDataView.Table.Columns(0).Caption & " IN ('')"
                            reportDataView.RowFilter = fp_CreateAddressToUse(sAddressToUseCriteria)
                        Else
                            reportDataView.RowFilter = fp_CreateAddressToUse(sAddressToUseCriteria)
                        End If
                    ElseIf sIDList <> "" Then
                        If fp_IsSQLFliterReady() = "False" Or fp_IsSQLFliterReady().ToString.Contains("PARENTID") Then
                        End If
                    ElseIf sIDList = "" AndAlso chkUseCurrentFoundSet.Checked = True Then
                        Dim coulmn As String = reportDataView.Table.Columns(0).Caption
                        If reportDataView.Table.Columns(0).DataType Is Type.GetType("System.Int32") Then
                            sIDList = coulmn + " IN ('" & 0 & "')"
                        Else
                            sIDList = coulmn + " IN ('')"
                        End If
                    End If

                    ' The report receives the filtered, sorted view rather than the raw table.
                    report.dsViewReport = reportDataView
                    Dim curr_search_table_name1 As String = ""

                    ' The current search table name is passed to Load_report only when the found
                    ' set is in use. It is taken from element 2 of CurrentReportCenterSession.
                    If chkUseCurrentFoundSet.Checked = True Then
                        If Not Session("CurrentReportCenterSession") Is Nothing Then
                            Dim values As New ArrayList()
                            values = Session("CurrentReportCenterSession")

                            If values.Count > 1 Then
                                curr_search_table_name1 = values(2)
                            End If
                        End If
                    End If

                    ' Both arrays hold two slots, and paramcount says how many are filled. A
                    ' date-range case with no start date leaves the count at 0. Unlisted reports
                    ' get Nothing for both arrays.
                    Dim paramNames(1) As String
                    Dim paramValueType(1) As String
                    Dim paramcount As Short = 0

                    Select Case tvStandardReports.SelectedNode.Value
                        Case "00000001-0000-0000-0000-000000000000", "00000113-0000-0000-0000-000000000000", "00000114-0000-0000-0000-000000000000", "00000105-0000-0000-0000-000000000000"
                            Dim asofdate As String
                            If txtASOFDate.Text <> "" Then
                                ' asofdate is a String here, so the parsed date is turned back
                                ' into text in the current culture and wrapped in double quotes.
                                ' SHOWADDITIONAL receives the checkbox state as "True" or "False".
                                asofdate = DateTime.Parse(txtASOFDate.Text)
                            Else
                                asofdate = DateTime.Parse(Date.Now.Date)
                            End If
                            paramNames(0) = "ASOFDate"
                            paramValueType(0) = """" & asofdate & """"
                            paramNames(1) = "SHOWADDITIONAL"
                            paramValueType(1) = chkShowHide.Checked
                            paramcount = 2
                        Case "00000008-0000-0000-0000-000000000000", "00000017-0000-0000-0000-000000000000", "00000016-0000-0000-0000-000000000000"
                            paramNames(0) = "SHOWADDITIONAL"
                            paramValueType(0) = chkShowHide.Checked
                            paramcount = 1
                        Case "00000122-0000-0000-0000-000000000000"
                            paramNames(0) = "SHOWQUARTERLY"
                            paramValueType(0) = chkShowHide.Checked
                            paramcount = 1
                        Case "00000078-0000-0000-0000-000000000000", "00000116-0000-0000-0000-000000000000"
                            If Not IsNothing(drsstart_date_ft.FromDate) Then
                                dtFromDate = drsstart_date_ft.FromDate
                                dtToDate = drsstart_date_ft.ToDate
                                paramNames(0) = "TranDateFrom"
                                ' Crystal dates are written as Date(year, month, day) with
                                ' unpadded numbers, built from the range control's from and to
                                ' dates.
                                paramValueType(0) = "Date(" & dtFromDate.Year & ", " & dtFromDate.Month & ", " & dtFromDate.Day & ")"
                                paramNames(1) = "TranDateTo"
                                paramValueType(1) = "Date(" & dtToDate.Year & ", " & dtToDate.Month & ", " & dtToDate.Day & ")"
                                paramcount = 2
                            End If
                        Case "00000092-0000-0000-0000-000000000000"
                            If Not IsNothing(drsstart_date_ft.FromDate) Then
                                dtFromDate = drsstart_date_ft.FromDate
                                dtToDate = drsstart_date_ft.ToDate
                                paramNames(0) = "StartDate"
                                paramValueType(0) = "Date(" & dtFromDate.Year & ", " & dtFromDate.Month & ", " & dtFromDate.Day & ")"
                                paramNames(1) = "EndDate"
                                paramValueType(1) = "Date(" & dtToDate.Year & ", " & dtToDate.Month & ", " & dtToDate.Day & ")"
                                paramcount = 2
                            End If
                        Case "00000028-0000-0000-0000-000000000000"
                            If Not IsNothing(drsstart_date_ft.FromDate) Then
                                dtFromDate = drsstart_date_ft.FromDate
                                dtToDate = drsstart_date_ft.ToDate
                                paramNames(0) = "FromDate"
                                paramValueType(0) = """" & drsstart_date_ft.FromDate.ToString() & """"
                                paramNames(1) = "ToDate"
                                paramValueType(1) = """" & drsstart_date_ft.ToDate.ToString() & """"
                                paramcount = 2
                            End If
                        Case Else
                            paramNames = Nothing
                            paramValueType = Nothing
                    End Select

                    Dim blnChk As Boolean = False
                    Dim filter As String
                    ' This switch compares the uppercased node value, so an id containing a letter
                    ' matches whatever its case. The switch above compares the value unchanged.
                    Select Case tvStandardReports.SelectedNode.Value.ToUpper
                        Case "00000001-0000-0000-0000-000000000000", "00000113-0000-0000-0000-000000000000", "00000114-0000-0000-0000-000000000000"
                            Dim asofdate As Date
                            If txtASOFDate.Text <> "" Then
                                asofdate = DateTime.Parse(txtASOFDate.Text)
                            Else
                                asofdate = DateTime.Parse(Date.Now.Date)
                            End If
                            blnChk = True
                            ' The formula keeps invoices dated on or before the as-of date that
                            ' are unpaid, or whose payment date is on or before it. When Active or
                            ' InActive is chosen, STATUS must also equal that text.
                            ' ddProjectStatus must have a selected item, or SelectedItem throws.
                            If Trim(ddProjectStatus.SelectedItem.ToString()) <> "Active" And Trim(ddProjectStatus.SelectedItem.ToString()) <> "InActive" Then
                                filter = "(((" & "{Report_DataTable.INVDATE}" & " <="
                                filter = filter & "Date(" & asofdate.Year & ", " & asofdate.Month & ", " & asofdate.Day & ")"
                                filter += " AND IsNUll({Report_DataTable.PAYDATE})" & _
                                            ") OR  ((" & "{Report_DataTable.PAYDATE}" & " <="
                                filter += "Date(" & asofdate.Year & ", " & asofdate.Month & ", " & asofdate.Day & ")" & "))))"
                            Else
                                filter = "(((" & "{Report_DataTable.INVDATE}" & " <="
                                filter = filter & "Date(" & asofdate.Year & ", " & asofdate.Month & ", " & asofdate.Day & ")"

                                filter += " AND IsNUll({Report_DataTable.PAYDATE})" & _
                                            ") OR  ((" & "{Report_DataTable.PAYDATE}" & " <="
                                filter += "Date(" & asofdate.Year & ", " & asofdate.Month & ", " & asofdate.Day & "))))"

                                filter += " AND ({Report_DataTable.STATUS} = """ & Trim(ddProjectStatus.SelectedItem.ToString()) & """" & "))"
                            End If
                        Case "00000105-0000-0000-0000-000000000000"
                            Dim asofdate As Date
                            If txtASOFDate.Text <> "" Then
                                asofdate = DateTime.Parse(txtASOFDate.Text)
                            Else
                                asofdate = DateTime.Parse(Date.Now.Date)
                            End If
                            blnChk = True
                            ' For this report only slips dated on or before the as-of date are
                            ' kept. An empty as-of box means today.
                            filter = "(" & "{Report_DataTable.SLIPDATE}" & " <="
                            filter = filter & "Date(" & asofdate.Year & ", " & asofdate.Month & ", " & asofdate.Day & ")" & ")"
                        Case "00000002-0000-0000-0000-000000000000", "00000003-0000-0000-0000-000000000000", "00000004-0000-0000-0000-000000000000", "00000005-0000-0000-0000-000000000000", "00000006-0000-0000-0000-000000000000", "00000008-0000-0000-0000-000000000000", "00000009-0000-0000-0000-000000000000", "00000088-0000-0000-0000-000000000000", "00000007-0000-0000-0000-000000000000", "00000089-0000-0000-0000-000000000000", "00000090-0000-0000-0000-000000000000", "00000091-0000-0000-0000-000000000000", "00000092-0000-0000-0000-000000000000", "00000118-0000-0000-0000-000000000000"
                            ' These reports get a status filter only when Active or InActive is
                            ' chosen. Otherwise filter stays unset and blnChk stays False.
                            If Trim(ddProjectStatus.SelectedItem.ToString()) = "Active" Or Trim(ddProjectStatus.SelectedItem.ToString()) = "InActive" Then
                                filter = "({Report_DataTable.STATUS}=""" & Trim(ddProjectStatus.SelectedItem.ToString()) & """)"
                                blnChk = True
                            End If
                        ' The invoice date must fall within the chosen range, both ends included.
                        ' With no start date no formula is applied.
                        Case "0000001D-0000-0000-0000-000000000000", "00000115-0000-0000-0000-000000000000"
                            If Not IsNothing(drsstart_date_ft.FromDate) Then
                                dtFromDate = drsstart_date_ft.FromDate
                                dtToDate = drsstart_date_ft.ToDate
                                filter = "({Report_DataTable.INVDATE} >= Date(" & dtFromDate.Year & ", " & dtFromDate.Month & ", " & dtFromDate.Day & ")"
                                filter += " AND {Report_DataTable.INVDATE} <= Date(" & dtToDate.Year & ", " & dtToDate.Month & ", " & dtToDate.Day & "))"
                            Else
                                filter = Nothing
                            End If
                        Case Else
                            filter = Nothing
                    End Select

                    ' When sUserID differs from gs_user_id, the filters are saved again.
                    ' Session("FOUNDSETPK") now holds the found set just read, and
                    ' fp_RememberLastUsedFilters copies it into foundset_pks in that case.
                    If Not Session("sUserID").ToString = Session("gs_user_id").ToString Then
                        fp_RememberLastUsedFilters()
                    End If

                    Dim sResult As String = ""
                    ' The return value is compared with "False" below to decide whether the viewer
                    ' opens.
                    sResult = report.Load_report(filter, paramcount, paramNames, paramValueType, blnChk, strFirstGroupBy, False, curr_search_table_name1, "", "", "")
                    Dim strSession As String = "ReportDocument_"
                    ' The session key is "ReportDocument_" plus the custom report's name from cell
                    ' 3 of the selected grid row, or the tree node's text. A node named "Project
                    ' List" gives "ReportDocument_Project List".
                    If Me.ViewState("CustomReportSelected") = True Then
                        strSession = strSession & gridCustomReports.SelectedItem.Cells(3).Text
                    Else
                        strSession = strSession & tvStandardReports.SelectedNode.Text
                    End If

                    Session(strSession) = report.RptDoc_view_report
                    Session("ViewOption") = report.sViewOption

                    ' The viewer window opens only when a report document was stored and
                    ' Load_report did not return "False". The key is URL-encoded for the query
                    ' string, so spaces become "+".
                    If Not Session(strSession) Is Nothing AndAlso sResult <> "False" Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "MyWin", "<script language=Javascript>window.open('ReportView.aspx?SessionName=" & Server.UrlEncode(strSession) & "','_blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")

                    End If
                Else
                    ' ViewState("ReportPath") did not resolve to an existing file, so nothing is
                    ' loaded.
                    Alert.Show("Could not locate the report file ")
                End If

            Catch ex As Exception
                Alert.Show(ex.Message)
            End Try
        End If
    End Sub

End Class

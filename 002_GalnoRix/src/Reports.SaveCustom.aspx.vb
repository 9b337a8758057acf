' Copies a stored report definition, together with the filter choices currently set on the Reports
' page, into a new custom report owned by the signed-in user. The template row is read by the id
' kept in session, and its query, layout and lookup columns are copied onto a new report object.
' Name, description, visibility, output format and the visible filter controls are gathered into a
' report_filters object. The report is inserted first, and the filters are inserted under the new
' report's id only when that succeeds. The custom reports grid is then rebound from SQL held in
' view state, and the template reader is closed in a Finally block.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.IO.Directory
Imports System.Drawing.Color
Imports System.Math
Imports System.Web.HttpContext
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Needs the session values Reports_report_id, gs_user_id and gs_ol_client, so it only works
    ''' once the user has chosen a report; gs_user_id must parse as a Guid or the save stops with an
    ''' exception.
    ''' </summary>
    Private Sub fp_SaveCustomReport()
        'Purpose: This function will Duplicate the selected report and it's related filters with a new name
        'which will be save for the User 
        'Input: Nothing
        'Output: Nothing

        Dim strSQL As String

        'Get the Paramaters from the template report to insert into the new Report for Project 
        strSQL = "SELECT report_id, IsCustom, parent_id, flag_system, sort_order, code, " & _
                           "report_type, flag_default, query_select, query_from, query_where, " & _
                           "query_order, query_order_display, base_table_name, report_category_id, " & _
                           "header_path, footer_path, title, sql_query, tab_id, tab_msg, find_array_nrelements, find_array_nrrecords, report_file_join_id, find_array, find_array_dataproviders, shuffle, flag_active " & _
                             "FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"
        Dim SQLNative As New SQLNative
        Dim readerReportTemplate As SqlDataReader

        ' report holds the copied definition and rep_filter holds the page's filter choices;
        ' neither is written until the insert step near the end.
        Dim report As New report
        Dim rep_filter As New report_filters

        ' The reader opens before Try, and the Finally below closes it; every template value in
        ' the method comes from this reader's row.
        readerReportTemplate = SQLNative.ExecuteSqlReader(strSQL)
        Try

        'use the sortorder and code order from the original report

        'Read in Template Parameters
        If readerReportTemplate.HasRows = True Then
            ' Only the first matching row is read, and a fresh Guid makes the copy a new row
            ' instead of overwriting the template.
            readerReportTemplate.Read()
            report.report_id = Guid.NewGuid
            report.name = hdnCustomReportName.Value
            report.description = Context.Request.Form("txtDescription")
            report.user_id = Guid.Parse(Session("gs_user_id").ToString)
            ' Copies of copies keep the same parent. When the template is itself custom (IsCustom
            ' 3, the value given to every new copy below), its parent_id is reused; otherwise the
            ' template becomes the parent. Saving from custom report B whose parent is A gives a
            ' new report with parent A.
            If readerReportTemplate("IsCustom").Equals(3) Then
                report.parent_id = Guid.Parse(readerReportTemplate("Parent_id").ToString)
            Else
                report.parent_id = Guid.Parse(Session("Reports_report_id").ToString)
            End If
            report.flag_system = readerReportTemplate("flag_system")
            report.ol_client_id = CInt(Session("gs_ol_client"))
            report.flag_public = hdnFlagPublic.Value
            ' If no output radio button is checked, output_format is left unset.
            If rdbPDF.Checked = True Then
                report.output_format = "PDF"
            ElseIf rdbViewer.Checked = True Then
                report.output_format = "VIEWER"
            ElseIf rdbRTF.Checked = True Then
                report.output_format = "RTF"
            ElseIf rdbExport.Checked = True Then
                report.output_format = "EXPORT"
            End If
            report.sort_order = CInt(readerReportTemplate("sort_order"))
            report.code = readerReportTemplate("code").ToString
            report.report_type = readerReportTemplate("report_type").ToString
            ' flag_default, and further down the find_array counts, shuffle and flag_active, are
            ' copied only when the value reads as numeric, so a NULL column leaves the report
            ' property untouched.
            If IsNumeric(readerReportTemplate("flag_default").ToString) Then
                report.flag_default = readerReportTemplate("flag_default")
            End If
            report.query_select = readerReportTemplate("query_select").ToString
            report.query_from = readerReportTemplate("query_from").ToString
            report.query_where = readerReportTemplate("query_where").ToString
            report.query_order = readerReportTemplate("query_order").ToString
            report.query_order_display = readerReportTemplate("query_order_display").ToString
            report.base_table_name = readerReportTemplate("base_table_name").ToString
            ' NULL report_category_id and tab_id are skipped rather than copied.
            If Not IsDBNull(readerReportTemplate("report_category_id")) Then
                report.report_category_id = readerReportTemplate("report_category_id").ToString
            End If
            report.header_path = readerReportTemplate("header_path").ToString
            report.footer_path = readerReportTemplate("footer_path").ToString
            report.title = readerReportTemplate("title").ToString
            report.sql_query = readerReportTemplate("sql_query").ToString
            If Not IsDBNull(readerReportTemplate("tab_id")) Then
                report.tab_id = Guid.Parse(readerReportTemplate("tab_id").ToString)
            End If
            report.tab_msg = readerReportTemplate("tab_msg").ToString

            'Read in Report Filter Parameters
            rep_filter.report_filters_id = Guid.NewGuid

            ' Each filter is saved only if its control is visible, so the page layout for this
            ' report type decides which mreports_param slots get a value.
            If Me.firstSortDD.Visible = True Then
                rep_filter.mreports_param01 = firstSortDD.SelectedValue
            End If
            ' Service type, project, phase, job code and expense type are all nested in this
            ' block, so they are saved only while chkEmployee is visible.
            If chkEmployee.Visible = True Then
                If chkEmployee.Checked Then
                    rep_filter.mreports_param02 = ddEmpRole.SelectedValue
                End If
                If chkServiceType.Visible = True Then
                    If chkServiceType.Checked Then
                        rep_filter.mreports_param03 = 1
                    Else
                        rep_filter.mreports_param03 = 0
                    End If
                End If
                If chkProject.Checked Then
                    rep_filter.mreports_param04 = ddProject.SelectedValue
                    ' param05 becomes the phase flag, a pipe, then the job code flag; with phase
                    ' checked and job code clear it is 1|0.
                    If chkPhase.Checked = True Then
                        rep_filter.mreports_param05 = 1
                    Else
                        rep_filter.mreports_param05 = 0
                    End If
                    If chkJobCode.Checked Then
                        rep_filter.mreports_param05 += "|" & 1
                    Else
                        rep_filter.mreports_param05 += "|" & 0
                    End If
                End If
                If chkExpenseType.Visible = True Then
                    If chkExpenseType.Checked = True Then
                        rep_filter.mreports_param06 = 1
                    Else
                        rep_filter.mreports_param06 = 0
                    End If
                End If
            End If
            If ddOne.Visible = True Then
                rep_filter.mreports_param07 = ddOne.SelectedValue
            End If
            If ddTwo.Visible = True Then
                rep_filter.mreports_param08 = ddTwo.SelectedValue
            End If

            ' param09 gets one flag plus a trailing comma per grid row, in row order: with three
            ' rows and only the second ticked, it becomes 0,1,0,.
            If chkAddressToUse.Checked Then
                Dim checkBoxField As Web.UI.WebControls.CheckBox
                Dim checkBoxValue As Integer
                Dim numrows As Integer
                Dim counter As Integer

                checkBoxValue = 0
                numrows = gridAddressToUse.Rows.Count - 1

                For counter = 0 To numrows
                    checkBoxField = CType(gridAddressToUse.Rows.Item(counter).FindControl("chked"), CheckBox)
                    If checkBoxField.Checked = True Then
                        rep_filter.mreports_param09 += "1,"
                        checkBoxValue = checkBoxValue + 1
                    Else
                        rep_filter.mreports_param09 += "0,"
                        checkBoxValue = checkBoxValue + 1
                    End If
                Next
            End If

            rep_filter.embedded_eval = txtASOFDate.Text

            If IsNumeric(readerReportTemplate("find_array_nrelements").ToString) Then
                report.find_array_nrelements = readerReportTemplate("find_array_nrelements")
            End If
            If IsNumeric(readerReportTemplate("find_array_nrrecords").ToString) Then
                report.find_array_nrrecords = readerReportTemplate("find_array_nrrecords")
            End If

            ' The count label is parsed with its suffix removed. 42 Records found gives 42 and an
            ' empty label gives 0, but any other non-numeric text makes Integer.Parse throw.
            rep_filter.foundset_size = Integer.Parse(If(lblRecordCount.Text.Replace(" Records found", "") <> "", lblRecordCount.Text.Replace(" Records found", ""), 0))

            'Set FoundSetParameters for each child report 
            Select Case readerReportTemplate("base_table_name").ToString.ToUpper
                ' The template's base table picks which saved search query becomes the found set.
                ' Appending an empty string turns a missing session entry into an empty string,
                ' and tables not listed leave foundset_pks unset.
                Case "project".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryProject") & ""
                Case "contact".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryContact") & ""
                Case "drawing".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryDrawing") & ""
                Case "event".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryCal") & ""
                Case "invoice".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryBill") & ""
                Case "note".ToUpper
                    ' the notes search is 001's, an application of its own: its query reaches the report centre as the found set of the report
                    rep_filter.foundset_pks = fp_FoundSet("foundset_pks")
                Case "submittal".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQuerySubmittal") & ""
                Case "time_expense".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryTime") & ""
                Case "transaction".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryTransaction") & ""
                Case "document".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryDoc") & ""
                Case "task".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryTask") & ""
                Case "rfi".ToUpper
                    rep_filter.foundset_pks = Session("PreviousSearchQueryRFI") & ""
            End Select

            ' CInt(True) is -1 in VB, so Abs maps checked to 1 and unchecked to 0.
            rep_filter.foundset_use = Abs(CInt(chkUseCurrentFoundSet.Checked))

            If Not IsDBNull(readerReportTemplate("report_file_join_id")) Then
                report.report_file_join_id = Guid.Parse(readerReportTemplate("report_file_join_id").ToString)
            End If
            report.find_array = readerReportTemplate("find_array").ToString
            report.find_array_dataproviders = readerReportTemplate("find_array_dataproviders").ToString

            If IsNumeric(readerReportTemplate("shuffle").ToString) Then
                report.shuffle = CInt(readerReportTemplate("shuffle"))
            End If

            If IsNumeric(readerReportTemplate("flag_active").ToString) Then
                report.flag_active = CInt(readerReportTemplate("flag_active"))
            End If

            ' This is the value tested in the parent choice above, so when this copy is itself
            ' copied later, the new report keeps this copy's parent.
            report.IsCustom = 3 ' this should set up a custom report
            If ddProjectStatus.Visible = True Then
                ' For project status the selected index is stored, not the selected value.
                rep_filter.mreports_param10 = Me.ddProjectStatus.SelectedIndex
            End If
            ' param11 holds the from and to dates joined by a pipe, and param12 holds the chosen
            ' range option; both are skipped when the control is hidden or has no from date.
            If drsstart_date_ft.Visible And Not IsNothing(drsstart_date_ft.FromDate) Then
                rep_filter.mreports_param11 = drsstart_date_ft.FromDate & "|" & drsstart_date_ft.ToDate
                rep_filter.mreports_param12 = drsstart_date_ft.ddRange
            End If
            If chkShowHide.Visible = True Then
                rep_filter.mreports_param13 = If(chkShowHide.Checked, 1, 0)
            End If
        End If

        'Save the newly copied report to the database
        If readerReportTemplate.HasRows AndAlso report.Insert_report Then
            ' The filter row is linked to the new report's Guid and is written only after
            ' Insert_report returns True, so a failed report insert writes no filters; a template
            ' with no rows skips both inserts.
            rep_filter.report_id = report.report_id
            rep_filter.user_id = Guid.Parse(Session("gs_user_id").ToString)
            rep_filter.Insert_report_filters()

            ' The confirmation script is registered only after both inserts have run.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Saved successfully.'); </script>")


        End If

        ' The grid is rebound on every call, saved or not, using the SQL kept in view state and
        ' the session connection, so a new custom report appears at once.
        gridCustomReports.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), Me.ViewState("strCustomRptGrdSQL"))
        gridCustomReports.DataBind()

        Finally
            ' Closing in Finally releases the reader even when parsing or an insert throws.
            If Not readerReportTemplate.IsClosed Then readerReportTemplate.Close()
        End Try

    End Sub
End Class

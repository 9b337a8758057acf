' Helpers for the Reports page that set up the report-options panel for whichever report the user
' has picked. Three of them look up the stored filter row for the current report and user, or the
' report's name, and use it to fill the sort lists, the address-type grid and the show/hide
' checkbox. The fourth rebuilds the custom-report grid from the tree selection and the visibility
' dropdown. All of them read shared state from Session (Reports_report_id,
' Reports_Parent_report_id, sUserID, gs_user_id, gs_ol_client, cnGlobal) and from
' ViewState("CustomReportSelected"). Each method that opens a data reader closes it before
' returning.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports System.Web.HttpContext

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Net.Mail
Imports System.Collections.Generic
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Security.Cryptography
Imports System.Linq


Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Picks the sort field names for the current report by its name and passes them to
    ''' fp_FillddSort and fp_FillMultiSelectOptions. Several report names share one list, for
    ''' example the five billing and receivables reports all get the same six project fields. The
    ''' function never assigns a return value, so callers receive Nothing.
    ''' </summary>
    Private Function fp_SelectSort() As Object
        Dim arSort() As String
        Dim sReportName As String = ""
        ' Only the time-expense family of reports assigns this array; every other case passes it
        ' on as Nothing.
        Dim arHidden() As String


        ' Enter UltimateSort Criteria
        If ViewState.Item("CustomReportSelected") = True Then
            ' A custom report is matched by its parent report's name, so it reuses the parent's
            ' sort lists.
            sReportName = report.GetReportName(Session.Item("Reports_Parent_report_id").ToString)
        Else
            sReportName = report.GetReportName(Session.Item("Reports_report_id").ToString)
        End If
        ' Matching is on the exact name text, so a renamed report falls through to Case Else.
        Select Case sReportName
            Case "Billing Summary", "Project Billing Summary", "Accounts Receivable Report", "Accounts Receivable Detail", "Accounts Receivable 8 Steps"

                ReDim arSort(5)
                arSort(0) = "Project No"
                arSort(1) = "Project Name"
                arSort(2) = "Project Type"
                arSort(3) = "Principal"
                arSort(4) = "Client"
                arSort(5) = "Project Leader"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            ' Here "None" is the first entry, so it comes first in the list handed to both fill
            ' methods.
            Case "Detail Bill Report", "Payments", "Transactions"

                ReDim arSort(1)
                arSort(0) = "None"
                arSort(1) = "Date"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Retainer Report"

                ReDim arSort(1)
                arSort(0) = "Principal"
                arSort(1) = "Project Leader"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Note List"

                ReDim arSort(3)
                arSort(0) = "Client"
                arSort(1) = "Project No"
                arSort(2) = "Project Name"
                arSort(3) = "Note Type"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Budget Hours", _
                 "Budget vs Actual", _
                 "Budgeted vs Invoiced", _
                 "Profitability - Accrued", _
                 "Profitability - Cash", _
                 "Profitability - Accrued With Expenses", _
                 "Profitability - Cash With Expenses", _
                 "Revenue Forecast"

                ReDim arSort(2)
                arSort(0) = "Principal"
                arSort(1) = "Project Type"
                arSort(2) = "Project Leader"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Email List"

                ReDim arSort(4)
                arSort(0) = "Project No"
                arSort(1) = "Project Name"
                arSort(2) = "From"
                arSort(3) = "Date Received"
                arSort(4) = "Client"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Project List",
                "Project List with Phases & Codes"

                ReDim arSort(5)
                arSort(0) = "Project No"
                arSort(1) = "Project Name"
                arSort(2) = "Project Type"
                arSort(3) = "Principal"
                arSort(4) = "Project Leader"
                arSort(5) = "Client"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Submittal List"
                ReDim arSort(4)
                arSort(0) = "Project No"
                arSort(1) = "Project Name"
                arSort(2) = "Project Leader"
                arSort(3) = "Responsible"
                arSort(4) = "Client"

                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Expense Card Report", "Project Time-Expense Report", "Periodic Totals", _
                 "Time-Expense Report", "Time-Expense Report with Cost", "Time Card Profitability Report", _
                 "Time Card Report", "Time-Expense Report with Notes"

                ' Only this case fills the sort array with employee fields and also supplies two
                ' hidden project fields.
                ReDim arSort(1)
                arSort(0) = "Employee"
                arSort(1) = "Role"

                ReDim arHidden(1)
                arHidden(0) = "Project Name"
                arHidden(1) = "Project No"

                ' This is the only case that calls the multi-select fill first, with True, and
                ' then the dropdown fill with False.
                fp_FillMultiSelectOptions(arSort, arHidden, True)
                fp_FillddSort(arSort, False)

            Case "Avery 5160", "Avery 5161", "Avery 5162", "Avery 5164", "Avery 5660", "Contact List"

                ReDim arSort(4)
                arSort(0) = "Company Name"
                arSort(1) = "Contact Name"
                arSort(2) = "City"
                arSort(3) = "State"
                arSort(4) = "Zip"

                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Address Book"

                ReDim arSort(2)
                arSort(0) = "Last Name"
                arSort(1) = "First Name"
                arSort(2) = "Company Name"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Contact Bills List", "Contact Transactions List", "Document Thumbnails (3 column)", _
                "Document Thumbnails (2 column)", "Document Thumbnails (1 column)", "Document List"

                ReDim arSort(2)
                arSort(0) = "Project Name"
                arSort(1) = "Project No"
                arSort(2) = "Contact"

                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Task Report"
                ReDim arSort(1)
                arSort(0) = "Project Name"
                arSort(1) = "Employee"

                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            Case "Monthly Billing Report"

                ReDim arSort(6)
                arSort(0) = "None"
                arSort(1) = "Project No"
                arSort(2) = "Project Name"
                arSort(3) = "Project Type"
                arSort(4) = "Principal"
                arSort(5) = "Client"
                arSort(6) = "Project Leader"
                fp_FillddSort(arSort, True)
                fp_FillMultiSelectOptions(arSort, arHidden, False)

            ' Neither array is assigned on this path, so both fill methods receive Nothing.
            Case Else
                fp_FillMultiSelectOptions(arSort, arHidden, False)
                fp_FillddSort(arSort, False)

        End Select

    End Function

    ''' <summary>
    ''' Builds the address-type choices (Billing, Mailing, Directory) for the address and
    ''' contact-list reports. It preselects them from the comma-separated mreports_param09 value
    ''' stored in the user's filter row, then passes both arrays to fp_FillAddressToUseGrid.
    ''' </summary>
    Private Function fp_SelectAddressToUse() As Object
        Dim arAddresses() As String
        'NOTE: Don't use ArrayList, when adding to ListBox it messes up the order of the items.
        Dim arSelectedInit() As Integer
        Dim strSQL As String
        Dim strReportName As String
        Dim drParams As SqlClient.SqlDataReader

        ' Fetches the stored filter value for this report and user. Doubling each single quote
        ' keeps a quote inside the session value from ending the T-SQL string literal.
        strSQL = "SELECT R.report_id, RF.mreports_param09 " & _
        "FROM report R " & _
            "INNER JOIN report_filters RF ON R.report_id = RF.report_id " & _
        "WHERE R.report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "' "
        ' Both branches filter by the same value, because the first branch runs only when sUserID
        ' equals gs_user_id.
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strSQL = strSQL & "AND RF.user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
        Else
            strSQL = strSQL & "AND RF.user_id = '" & Session("sUserID").ToString.Replace("'", "''") & "';"
        End If

        Dim cSQL As New SQLNative

        'Open the SQL Native Connection and Retreive the Filter Params from the database
        drParams = cSQL.ExecuteSqlReader(strSQL)

        ' The column read below expects this row to exist for the current report and user.
        drParams.Read()
        'List the Available Addresses
        If ViewState.Item("CustomReportSelected") = True Then
            strReportName = report.GetReportName(Session.Item("Reports_Parent_report_id").ToString)
        Else
            strReportName = report.GetReportName(Session.Item("Reports_report_id").ToString)
        End If

        Select Case strReportName
            Case "Avery 5160", "Avery 5161", "Avery 5162", "Avery 5164", "Avery 5660", "Address Book", "Contact List"

                ReDim arAddresses(2)
                arAddresses(0) = "Billing"
                arAddresses(1) = "Mailing"
                arAddresses(2) = "Directory"

                Dim arTable As String()
                ' For example, a stored "1,0,1" splits into three strings, one for each of the
                ' three addresses in order.
                arTable = drParams("mreports_param09").ToString.Split(","c)

                ReDim arSelectedInit(2)
                ' A stored value that splits into fewer than two items, including an empty one,
                ' takes the Else branch. When two or more items are present, each one up to the
                ' third is copied into the matching slot.
                If Not arTable Is Nothing And arTable.Length > 1 Then
                    If arTable.Length >= 1 Then
                        ' The string item is converted implicitly to Integer. A stored "1,1"
                        ' therefore gives {1,1,0}, because slot 2 keeps the Integer default of 0.
                        arSelectedInit(0) = arTable(0)
                    End If
                    If arTable.Length >= 2 Then
                        arSelectedInit(1) = arTable(1)
                    End If
                    If arTable.Length >= 3 Then
                        arSelectedInit(2) = arTable(2)
                    End If
                Else
                    ' With no usable stored value, only Mailing is preselected.
                    arSelectedInit = {0, 1, 0}
                End If


                fp_FillAddressToUseGrid(arAddresses, arSelectedInit, True)
            Case Else
                ' For other reports both arrays are still Nothing and the flag is False.
                fp_FillAddressToUseGrid(arAddresses, arSelectedInit, False)
        End Select

        ' close the reader
        If Not drParams.IsClosed Then
            drParams.Close()
        End If

    End Function

    ''' <summary>
    ''' Decides whether the show/hide checkbox and its label appear, what the label says, and
    ''' whether the box starts checked. The decision uses the session's report id, an optional
    ''' override id passed in as pShowOutstanding, and the stored mreports_param13 value. Like the
    ''' other helpers, it has no return value.
    ''' </summary>
    Private Function fp_ChangeCheckBoxlbl(Optional ByVal pShowOutstanding As String = "00000000-0000-0000-0000-000000000000") As Object
        Dim strSQL As String 'Variable to store the SQL Statement

        Dim drParams As SqlClient.SqlDataReader

        ' This uses the same lookup pattern as fp_SelectAddressToUse, but reads mreports_param13
        ' instead.
        strSQL = "SELECT R.report_id, RF.mreports_param13 " & _
        "FROM report R " & _
            "INNER JOIN report_filters RF ON R.report_id = RF.report_id " & _
        "WHERE R.report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "' "
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strSQL = strSQL & "AND RF.user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
        Else
            strSQL = strSQL & "AND RF.user_id = '" & Session("sUserID").ToString.Replace("'", "''") & "';"
        End If

        Dim cSQL As New SQLNative 'SQL Object

        'Open the SQL Native Connection and Retreive the Filter Params from the database
        drParams = cSQL.ExecuteSqlReader(strSQL)

        drParams.Read()

        ' Both controls start hidden, so any report id not listed below leaves the checkbox off
        ' the page.
        lblShowHide.Visible = False
        chkShowHide.Visible = False

        ' This compares the session's report id against fixed id strings, and each group gets its
        ' own label text.
        Select Case Session("Reports_report_id")
            Case "00000017-0000-0000-0000-000000000000", "00000016-0000-0000-0000-000000000000"
                lblShowHide.Text = "Show Additional Services"
                lblShowHide.Visible = True
                chkShowHide.Visible = True
                chkShowHide.Checked = True
            Case "00000001-0000-0000-0000-000000000000", "00000008-0000-0000-0000-000000000000", "00000113-0000-0000-0000-000000000000", "00000114-0000-0000-0000-000000000000"
                lblShowHide.Text = "Show Outstanding Only"
                lblShowHide.Visible = True
                chkShowHide.Visible = True
                chkShowHide.Checked = True
            Case "00000122-0000-0000-0000-000000000000"
                lblShowHide.Text = "Show Quarterly"
                lblShowHide.Visible = True
                chkShowHide.Visible = True
                chkShowHide.Checked = True
        End Select

        ' This check runs after the session-based choice, so a matching pShowOutstanding overrides
        ' its label text. When pShowOutstanding matches none of these ids, the session-based
        ' setting stands.
        If pShowOutstanding = "00000001-0000-0000-0000-000000000000" Or pShowOutstanding = "00000008-0000-0000-0000-000000000000" Or pShowOutstanding = "00000113-0000-0000-0000-000000000000" Or pShowOutstanding = "00000114-0000-0000-0000-000000000000" Then
            lblShowHide.Text = "Show Outstanding Only"
            lblShowHide.Visible = True
            chkShowHide.Visible = True
            chkShowHide.Checked = True
        ElseIf pShowOutstanding = "00000017-0000-0000-0000-000000000000" Or pShowOutstanding = "00000016-0000-0000-0000-000000000000" Then
            lblShowHide.Text = "Show Additional Services"
            lblShowHide.Visible = True
            chkShowHide.Visible = True
            chkShowHide.Checked = True
        ElseIf pShowOutstanding = "00000122-0000-0000-0000-000000000000" Then
            lblShowHide.Text = "Show Quarterly"
            lblShowHide.Visible = True
            chkShowHide.Visible = True
            chkShowHide.Checked = True
        End If


        ' The Checked = True set in the branches above is replaced here by the stored value. For
        ' example, a stored "1" leaves the box checked, while "0" or an empty value clears it.
        If chkShowHide.Visible = True Then
            chkShowHide.Checked = drParams("mreports_param13").ToString = "1"
        End If

        ' close the reader
        If Not drParams.IsClosed Then
            drParams.Close()
        End If


    End Function

    ''' <summary>
    ''' Builds the SQL for the custom-reports grid from the tree node the user selected and the
    ''' private/public/all choice in ddCustomReports. It saves that SQL in ViewState, binds the grid
    ''' to the result, and does nothing when no node is selected.
    ''' </summary>
    Protected Sub fp_BindCustomReports()
        'Bind the grid


        Dim strtDataSource As String
        'Gets the selected node to filter the sql query

        If Not tvStandardReports.SelectedNode Is Nothing Then
            Dim valTV As String = ""

            ' When the selected node has a parent, the parent's value is used as the search root,
            ' not the node's own value.
            If Not tvStandardReports.SelectedNode.Parent Is Nothing Then
                valTV = tvStandardReports.SelectedNode.Parent.Value.Replace("'", "''")
            Else
                valTV = tvStandardReports.SelectedNode.Value.Replace("'", "''")
            End If

            ' A node with children takes the two-level search, and a leaf node takes the
            ' direct-parent search in the Else branch.
            If tvStandardReports.SelectedNode.ChildNodes.Count > 0 Then


                ' The outer parenthesis opened here closes at the end of the next block, so the
                ' dropdown filters below apply to both alternatives.
                strtDataSource = "SELECT parent_id, report_id, name, output_format, IsCustom FROM report WHERE (parent_id IN"


                'the following code search 2 levels deep
                strtDataSource = strtDataSource & "(SELECT report_id from report " & _
                                                             " WHERE parent_id IN(SELECT report_id from report WHERE parent_id ='" & valTV & "') " & _
                                                             "OR report_id IN" & _
                                                             " (SELECT report_id from report WHERE parent_id ='" & valTV & "')) "


                ' AND binds tighter than OR, so the check that the root report has a non-null
                ' sql_query limits only this second alternative, not the parent_id match above.
                strtDataSource = strtDataSource & "OR report.report_id IN (SELECT report_id from report WHERE parent_id IN( " & _
                                                             "SELECT report_id from report WHERE parent_id ='" & valTV & "')" & _
                                                             " OR report_id IN ( SELECT report_id from report  " & _
                                                             "WHERE parent_id ='" & valTV & "')) " & _
                                                             "AND (SELECT (CASE WHEN sql_query IS NULL THEN NULL ELSE 'X' END)" & _
                                                             " FROM report WHERE report_id='" & valTV & "') " & _
                                                             "IS NOT NULL) "


                ' Private means reports not flagged public (NULL or 0) that belong to the
                ' session's client and user. Only rows with IsCustom=3 are kept.
                If ddCustomReports.SelectedValue = "private" Then
                    strtDataSource = strtDataSource & "AND (report.flag_public IS NULL " & _
                                                             "OR report.flag_public = 0) "

                    strtDataSource += "AND report.ol_client_id = " & Session("gs_ol_client") & _
                        " AND report.user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' " & _
                        " AND IsCustom=3 "

                ElseIf ddCustomReports.SelectedValue = "public" Then
                    ' Public means flagged reports that belong to the session's client and have an
                    ' owning user. This branch also keeps only IsCustom=3 rows.
                    strtDataSource = strtDataSource & "AND report.flag_public = 1 "

                    strtDataSource += "AND report.ol_client_id = " & Session("gs_ol_client") & _
                        " AND report.user_id IS NOT NULL " & _
                        " AND IsCustom=3 "

                ElseIf ddCustomReports.SelectedValue = "all" Then
                    ' All is the union of the client's public reports that have an owner and every
                    ' report owned by the current user. This branch also keeps only IsCustom=3
                    ' rows.
                    strtDataSource += "AND report.ol_client_id = " & Session("gs_ol_client") & " "
                    strtDataSource += "AND "
                    strtDataSource += "((report.flag_public = 1 "
                    strtDataSource += "AND report.user_id IS NOT NULL) "

                    strtDataSource += "OR report.user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "') " & _
                        " AND IsCustom=3 "

                Else
                    ' An unrecognised dropdown value adds a condition that is always false, so the
                    ' grid binds to no rows.
                    strtDataSource = strtDataSource & "AND 1=2 "
                End If

                strtDataSource = strtDataSource & " ORDER BY report.name ASC;"


                ' The finished query string is kept in ViewState so it survives postbacks along
                ' with the page.
                ViewState("strCustomRptGrdSQL") = strtDataSource

            Else
                ' For a leaf node, only reports whose parent_id equals the selected node's own
                ' value are listed.
                strtDataSource = "SELECT parent_id, report_id, name, output_format FROM report WHERE report.parent_id = '" & _
                                                                           tvStandardReports.SelectedNode.Value.Replace("'", "''") & "' "

                ' Rows are returned only when the selected report itself has a non-null sql_query.
                strtDataSource = strtDataSource & "AND (SELECT (CASE WHEN sql_query IS NULL THEN NULL ELSE 'X' END)" & _
                                                         " FROM report WHERE report_id='" & _
                                                                               tvStandardReports.SelectedNode.Value.Replace("'", "''") & "') " & _
                                                                               "IS NOT NULL "

                ' These are the same visibility filters as in the branch above, except that this
                ' branch adds no IsCustom=3 condition.
                If ddCustomReports.SelectedValue = "private" Then
                    strtDataSource = strtDataSource & "AND (report.flag_public IS NULL " & _
                                                             "OR report.flag_public = 0) "

                    strtDataSource += "AND report.ol_client_id = " & Session("gs_ol_client") & _
                        " AND report.user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' "

                ElseIf ddCustomReports.SelectedValue = "public" Then
                    strtDataSource = strtDataSource & "AND report.flag_public = 1 "

                    strtDataSource += "AND report.ol_client_id = " & Session("gs_ol_client") & _
                        " AND report.user_id IS NOT NULL "

                ElseIf ddCustomReports.SelectedValue = "all" Then
                    strtDataSource += "AND report.ol_client_id = " & Session("gs_ol_client") & " "
                    strtDataSource += "AND "
                    strtDataSource += "((report.flag_public = 1 "
                    strtDataSource += "AND report.user_id IS NOT NULL) "

                    strtDataSource += "OR report.user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "') "

                Else
                    strtDataSource = strtDataSource & "AND 1=2 "
                End If

                strtDataSource = strtDataSource & " ORDER BY report.name ASC;"


                ViewState("strCustomRptGrdSQL") = strtDataSource
            End If

            ' The grid is bound to whatever rows the built query returns from the session's global
            ' connection.
            gridCustomReports.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strtDataSource)
            gridCustomReports.DataBind()

            ' The grid's selection is cleared unless a custom report is marked as selected in
            ' ViewState.
            If ViewState.Item("CustomReportSelected") = False Then
                gridCustomReports.SelectedIndex = -1
            End If

        End If

    End Sub

End Class

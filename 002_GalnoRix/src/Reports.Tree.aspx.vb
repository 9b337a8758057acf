' Builds a tree of reports for the page and sets up the filter controls for the report the user
' picks. The root reports come from one query. fp_PopulateNodes and fp_PopulateSubLevel then call
' each other to load the children of each heading node, keeping only rows the current user has a
' permission row for. Session state holds the shared connection ("cnGlobal"), the mode, the user
' IDs and the selected report IDs. The filter routines read these to look up saved filter values
' in report_filters and to show or hide the project status and date range controls. fp_SelectNode
' expands and selects a node once the tree exists, and the delete handler removes a custom report
' and rebinds its grid.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Partial Public Class Reports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' fp_PopulateRootLevel is a routine that populates the root nodes of the TreeView
    ''' </summary>
    Private Sub fp_PopulateRootLevel()
        Dim lsSQL As String
        Dim lds As DataTable
        ' Heading is 1 when a row has no sql_query, which marks a folder-like heading, and 2 when
        ' it has a runnable query. childnodecount tells fp_PopulateNodes whether a heading needs
        ' to load its children. Rows with IsCustom = 2 are never roots.
        lsSQL = "SELECT report_id,name,(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) childnodecount, " _
            & "CASE WHEN sql_query IS NULL then 1 ELSE 2 END as Heading " _
            & "FROM report R " _
            & "WHERE parent_id IS NULL AND name is not null AND ISNULL(IsCustom, 0)<>2"

        ' Root rows have no IsAllowed column, which is why this call passes bIsSub = False.
        lds = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        fp_PopulateNodes(lds, tvStandardReports.Nodes, False)
    End Sub

    ''' <summary>
    ''' fp_PopulateNodes adds a node for each report row to the given node collection
    ''' </summary>
    ''' <param name="dt">Report rows</param>
    ''' <param name="nodes">Node collection to fill</param>
    ''' <param name="bIsSub">True when the rows are child reports</param>
    Private Sub fp_PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection, ByVal bIsSub As Boolean)
        For Each ldrRow As DataRow In dt.Rows
            Dim ltnNode As New TreeNode()
            ltnNode.Text = ldrRow("name").ToString()
            ltnNode.Value = ldrRow("report_id").ToString()
            ltnNode.SelectAction = TreeNodeSelectAction.SelectExpand

            ' In HOST mode a node is skipped when its value is found anywhere inside this
            ' comma-separated string of IDs. The match is a substring search, not a compare
            ' against each item in turn.
            If Session("Mode").ToString.ToUpper <> "HOST" OrElse Not "00000081-0000-0000-0000-000000000000, 00000019-0000-0000-0000-000000000000, 0000000f-0000-0000-0000-000000000000".Contains(ltnNode.Value) Then
                ' AndAlso keeps IsAllowed from being read for root rows, which lack that column. A
                ' row is dropped only when it is a child, not allowed (null and 0 both count as 0)
                ' and runnable (Heading 2). Headings are always added.
                If Not ((bIsSub AndAlso ldrRow("IsAllowed") = 0) And ldrRow("Heading") = 2) Then
                    nodes.Add(ltnNode)
                    ' This recursion runs only for headings that have children, so each such
                    ' heading costs one more query through fp_PopulateSubLevel.
                    If CInt(ldrRow("childnodecount")) > 0 And CInt(ldrRow("Heading")) = 1 Then
                        fp_PopulateSubLevel(ltnNode.Value, ltnNode)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' fp_PopulateSubLevel is a routine that populates the
    ''' child nodes of the TreeView
    ''' </summary>
    ''' <param name="pParent_id">Report_id of the parent report</param>
    ''' <param name="pParentNode">Populates the child nodes of the Parent Class node</param>
    Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, _
        ByVal pParentNode As TreeNode)
        ' Rows come only from the user's user_security_report entries, so a child with no entry
        ' for this user never appears. The inner join to security_group also drops users whose
        ' group is missing.
        Dim lds As DataTable
        Dim lsSQL As String

        '1/1/08 - Migration - is_allowed column has null values, should refer to instances where null and 0 mean the same thing.
        lsSQL = "select r.report_id, " & _
        "Case WHEN flag_system=0 AND IsCustom =1 THEN r.title else r.name END AS name," & _
        "(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) childnodecount, " & _
            "CASE WHEN sql_query IS NULL then 1 ELSE 2 END as Heading, " & _
            "ISnull(usg.is_allowed, 0) AS IsAllowed " & _
            "from user_table u " & _
            "inner join [security_group] sg on u.security_group_id=sg.security_group_id " & _
            "inner join [user_security_report] usg on u.user_id=usg.user_id " & _
            "inner join report r on usg.report_id=r.report_id " & _
            "where parent_id=@parent_id AND u.user_id=@user_id Order By name;"

        ' The parent and user IDs go in as parameters rather than being pasted into the SQL text.
        lds = fp_GetDataTable(lsSQL, _
            New SqlParameter("@parent_id", pParent_id), _
            New SqlParameter("@user_id", Convert.ToString(HttpContext.Current.Session("gs_user_id"))))
        ' In HOST mode, child rows whose name (column 1) starts with "LABELS", in any case, are
        ' taken out before the nodes are built.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            'remove labels
            For Each row As DataRow In lds.Select()
                ' lds.Select() returns an array that is a snapshot, so deleting rows while looping
                ' over it does not change the loop.
                If row(1).ToString.ToUpper.StartsWith("LABELS") Then
                    row.Delete()
                End If
            Next
            ' AcceptChanges commits the deletes so the removed rows leave lds.Rows. Without it
            ' they would stay in Rows in the Deleted state, and reading their fields in
            ' fp_PopulateNodes would throw.
            lds.AcceptChanges()
        End If
        fp_PopulateNodes(lds, pParentNode.ChildNodes, True)
    End Sub

    ''' <summary>
    ''' fp_GetDataTable runs a parameterized query on the session connection
    ''' </summary>
    Private Function fp_GetDataTable(ByVal psSQL As String, ByVal ParamArray poParams() As SqlParameter) As DataTable
        Dim ldt As New DataTable()
        ' The command uses the connection stored in the session and does not dispose it.
        ' SqlDataAdapter.Fill opens the connection if it is closed and closes it again afterwards.
        Using lcmd As New SqlCommand(psSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            lcmd.Parameters.AddRange(poParams)
            Using lda As New SqlDataAdapter(lcmd)
                lda.Fill(ldt)
            End Using
        End Using
        Return ldt
    End Function

    ''' <summary>
    ''' fp_SelectNode finds nodes and select it
    ''' </summary>
    Public Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        If pIsParent = False Then
            ' For a child node each ancestor must be expanded first. lsArray(0) grows into each
            ' prefix of the path. For "a/b/c" the loop runs for i = 0 and i = 1: it expands "a",
            ' then "a/b", and lsArray(0) ends as "a/b/c".
            Dim lsArray() As String = lsValuePath.Split("/")
            For i As Integer = 0 To lsArray.Length - 2
                Me.tvStandardReports.FindNode(lsArray(0)).Expand()
                lsArray(0) += "/" & lsArray(i + 1)
            Next
        End If


        ' FindNode matches on the value path joined by the tree's path separator, so lsValuePath
        ' must use that same separator and name a node that already exists.
        Me.tvStandardReports.FindNode(lsValuePath).Selected = True
    End Sub

    ''' <summary>
    ''' Event that deletes the report.
    ''' </summary>
    Private Sub gridCustomReports_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridCustomReports.DeleteCommand
        'Retrieve the report ID from the selected report
        Dim lsReportID As String = e.Item.Cells.Item(0).Text

        'Delete the report from the Report table
        Dim lo_Report As New report
        ' Cell 0 of the grid row must hold the report ID as GUID text, or Guid.Parse throws before
        ' anything is deleted.
        lo_Report.Delete_report(System.Guid.Parse(lsReportID))

        'Redisplay data based on the ReportID at hand
        gridCustomReports.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), Me.ViewState("strCustomRptGrdSQL"))
        gridCustomReports.DataBind()

        ' The session report ID is set back to the tree's current selection, which requires a
        ' selected node.
        Session("Reports_report_id") = tvStandardReports.SelectedNode.Value
        lblReportName.Text = report.GetReportName(Session("Reports_report_id").ToString())
    End Sub

    ''' <summary>
    ''' Determine if the report shows the SQL FILTER tab
    ''' </summary>
    Private Function fp_IsSQLFliterReady()
        Dim lsContent As String = ""
        ' Both IDs are upper-cased because the lists below are written in upper-case hex, and the
        ' comparisons are exact string matches.
        Dim lsReportID As String = Session("Reports_report_id").ToUpper

        'Determine which report ID to be used for Session.

        If (Not HttpContext.Current.Session("Reports_Parent_report_id") Is Nothing) Then
            ' A parent ID stored in the session takes precedence, so a custom report is checked
            ' against its standard parent.
            lsContent = HttpContext.Current.Session("Reports_Parent_report_id").ToString
        Else lsContent = lsReportID
        End If
        lsContent = lsContent.ToUpper

        'If this report is not set in the SQL_QUERY table, it will be set as AVAILABLE
        If lsReportID = "00000105-0000-0000-0000-000000000000" Or
            lsReportID = "00000107-0000-0000-0000-000000000000" Or
            lsReportID = "00000029-0000-0000-0000-000000000000" Or
            lsReportID = "0000002C-0000-0000-0000-000000000000" Or
            lsReportID = "0000002D-0000-0000-0000-000000000000" Or
            lsReportID = "0000002E-0000-0000-0000-000000000000" Or
            lsReportID = "0000002F-0000-0000-0000-000000000000" Or
            lsReportID = "00000030-0000-0000-0000-000000000000" Or
            lsReportID = "00000079-0000-0000-0000-000000000000" Or
            lsReportID = "00000085-0000-0000-0000-000000000000" Or
            lsReportID = "00000093-0000-0000-0000-000000000000" Or
            lsReportID = "00000123-0000-0000-0000-000000000000" Then
            ' The result is a string and not a Boolean. "True" means the report's own ID is in the
            ' first list.
            fp_IsSQLFliterReady = "True"
            Exit Function
        ElseIf lsContent = "00000105-0000-0000-0000-000000000000" Or
            lsContent = "00000107-0000-0000-0000-000000000000" Or
            lsContent = "00000029-0000-0000-0000-000000000000" Or
            lsContent = "0000002C-0000-0000-0000-000000000000" Or
            lsContent = "0000002D-0000-0000-0000-000000000000" Or
            lsContent = "0000002E-0000-0000-0000-000000000000" Or
            lsContent = "0000002F-0000-0000-0000-000000000000" Or
            lsContent = "00000030-0000-0000-0000-000000000000" Or
            lsContent = "00000079-0000-0000-0000-000000000000" Or
            lsContent = "00000085-0000-0000-0000-000000000000" Or
            lsContent = "00000093-0000-0000-0000-000000000000" Or
            lsContent = "00000123-0000-0000-0000-000000000000" Or
            lsContent = "00000028-0000-0000-0000-000000000000" Then
            ' When a parent is present and listed, the result is the upper-cased parent ID with
            ' "PARENTID" appended. With no parent, lsContent equals lsReportID, so only the one ID
            ' that appears solely in this second list can reach this branch.
            fp_IsSQLFliterReady = lsContent & "PARENTID"
            Exit Function
        Else
            fp_IsSQLFliterReady = "False"
        End If

    End Function


    Private Sub fp_ProjectStatus()
        'Added case for Accounts Receivable Detail Report


        Dim lsReportName As String = ""

        Dim lsSQL As String = "SELECT mreports_param10 FROM report R INNER JOIN report_filters RF ON r.report_id = RF.report_id " & _
            " WHERE R.report_id = @report_id "
        Dim lsUserID As String

        ' Either branch ends up with the value in Session("sUserID"), because the first branch
        ' runs only when the two values are equal.
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            lsUserID = Session("gs_user_id").ToString
        Else
            lsUserID = Session("sUserID").ToString
        End If
        lsSQL &= "AND RF.user_id = @user_id;"

        Dim ldrParentReport As DataTableReader
        ldrParentReport = fp_GetDataTable(lsSQL, _
            New SqlParameter("@report_id", Session("Reports_report_id").ToString), _
            New SqlParameter("@user_id", lsUserID)).CreateDataReader()
        ' Read moves to the first row if there is one. HasRows is checked further down before
        ' mreports_param10 is read.
        ldrParentReport.Read()

        ' A custom report is identified by its parent's name, so the Select Case below matches on
        ' standard report names.
        If Me.ViewState("CustomReportSelected") = True Then
            lsReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
        Else
            lsReportName = report.GetReportName(Session("Reports_report_id").ToString)
        End If

        ' The names are compared exactly, including case.
        Select Case lsReportName
            Case "Accounts Receivable Report", "Bill Statement", "Billing Summary", "Contact Bills List", "Contact Transactions List", _
            "Detail Bill Report", "Payments", "Retainer Report", "Transactions", "Accounts Receivable 8 Steps", "Accounts Receivable Detail", "Work In Hand", "Billing Analysis", "Cash Receipts YTD Comparison", "WIP with AR Aging", "WIP Reconciliation", "Credit Memo"


                If ldrParentReport.HasRows Then
                    If ldrParentReport("mreports_param10") IsNot System.DBNull.Value And Not String.IsNullOrEmpty(ldrParentReport("mreports_param10").ToString) Then
                        ' mreports_param10 holds the dropdown index as text, so a saved "2"
                        ' selects the third item. A null or empty value, or no saved row, falls
                        ' back to index 0.
                        ddProjectStatus.SelectedIndex = CInt(ldrParentReport("mreports_param10").ToString)
                    Else
                        ddProjectStatus.SelectedIndex = 0
                    End If
                Else
                    ddProjectStatus.SelectedIndex = 0
                End If

                'Project status is to be set.
                ddProjectStatus.Visible = True
                lblProjectStatus.Visible = True

            Case Else
                'Project status is to be unset.
                ddProjectStatus.Visible = False
                lblProjectStatus.Visible = False
        End Select

        If Not ldrParentReport.IsClosed Then
            ldrParentReport.Close()
        End If

    End Sub

    ''' <summary>
    ''' Date Range Computations are all done here.
    ''' 1. Return the date range key selected by the user
    ''' 2. Select the range
    ''' </summary>
    Private Sub fp_SelectGeneralDateRange()

        Dim psStartDateValue As String
        Dim psEndDateValue As String
        Dim lsGetDateCriteria As String
        Dim lsReportName As String = ""
        ' mreports_param11 holds "start|end" and mreports_param12 holds the range key the user
        ' chose.
        Dim lsSelectDateRange As String = "SELECT mreports_param11, RF.mreports_param12 FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id " & _
            "WHERE R.report_id = @report_id "
        Dim lsUserID As String

        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            lsUserID = Session("gs_user_id").ToString
        Else
            lsUserID = Session("sUserID").ToString
        End If
        lsSelectDateRange &= "AND RF.user_id = @user_id;"

        Dim ldrSelectDateRange As DataTableReader
        ldrSelectDateRange = fp_GetDataTable(lsSelectDateRange, _
            New SqlParameter("@report_id", Session("Reports_report_id").ToString), _
            New SqlParameter("@user_id", lsUserID)).CreateDataReader()
        ldrSelectDateRange.Read()

        If Me.ViewState("CustomReportSelected") = True Then
            lsReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
        Else
            lsReportName = report.GetReportName(Session("Reports_report_id").ToString)
        End If

        ' Unlike fp_ProjectStatus, the report names here are matched in upper case.
        Select Case lsReportName.ToUpper
            Case "PROFITABILITY - ACCRUED", "PROFITABILITY - ACCRUED WITH EXPENSES", "PROFITABILITY - CASH", "PROFITABILITY - CASH WITH EXPENSES", _
                 "EMPLOYEE PERFORMANCE", "WIP RECONCILIATION", "EXPENSE CARD REPORT", "PAYROLL", "TIME-EXPENSE REPORT", "TIME-EXPENSE REPORT WITH COST", _
                 "TIME-EXPENSE REPORT WITH NOTES", "TIME CARD CUSTOM", "TIME CARD PROFITABILITY REPORT", "TIME CARD REPORT", "T-E REPORT WITH COST BILLED AND WIP DETAILS"
                ' Only a value that contains "|" is split. Part 0 becomes the start date and part
                ' 1 the end date.
                If ldrSelectDateRange.HasRows AndAlso ldrSelectDateRange("mreports_param11").ToString().Contains("|") Then
                    psStartDateValue = ldrSelectDateRange("mreports_param11").ToString.Split("|")(0)
                    psEndDateValue = ldrSelectDateRange("mreports_param11").ToString.Split("|")(1)
                    ' Appending "" turns a null column into an empty string.
                    lsGetDateCriteria = ldrSelectDateRange("mreports_param12") & ""

                End If
                ' Only "-None-" and "Custom" use the saved dates directly, and CDate must be able
                ' to parse both parts. If no saved row with a "|" was found, lsGetDateCriteria
                ' stays Nothing, and the Else branch passes that empty key to the control.
                If lsGetDateCriteria = "-None-" Or lsGetDateCriteria = "Custom" Then
                    drsstart_date_ft.FromDate = CDate(psStartDateValue)
                    drsstart_date_ft.ToDate = CDate(psEndDateValue)
                    drsstart_date_ft.ddRange = lsGetDateCriteria
                Else
                    drsstart_date_ft.ddRange = lsGetDateCriteria
                    ' For any other key the date range control works out its own from and to dates
                    ' from ddRange.
                    drsstart_date_ft.fnPopulateDateRangeValues()
                End If

                lblDateRange.Visible = True
                drsstart_date_ft.Visible = True

            Case Else
                lblDateRange.Visible = False
                drsstart_date_ft.Visible = False
        End Select

        ' The reader is closed whether or not the report showed the date range controls.
        If Not ldrSelectDateRange.IsClosed Then
            ldrSelectDateRange.Close()
        End If

    End Sub

End Class

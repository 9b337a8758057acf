Partial Public Class Reports
    Inherits System.Web.UI.Page

#Region "Form Variables"

#End Region

#Region "Form Controls"

#End Region

#Region "Page Load and Unload"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check whether the current session is expired
        If Session("ID") <> Session.SessionID Then
            'Display session Time Out message
            Me.MaintainScrollPositionOnPostBack = False
            ' The session stores its own SessionID under "ID". A mismatch means the session has
            ' expired or was replaced, and Response.End stops the page here so no later step runs.
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        'Set the hidden field hdnFlavor to the value of the current Product Flavor (BQ, COBRA, etc)
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        'Set hdnMode
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        'Set the viewstate value to indicate that 
        'we're not on the custom report tab.
        Me.ViewState("CustomReportSelected") = False
        ' This is reset on every load, postbacks included, so it holds only for the current
        ' request.
        Session("isCustomInvoice") = False

        'The Reports page will ALWAYS be in the searched mode,
        'it never allows the user to enter a new a record.
        Try

            'Case when postback is true
            If (Me.Page.IsPostBack = True) AndAlso Session("CurrentReportCenterSession") IsNot Nothing Then
                'Declare an arraylist variable to store the search table
                'That is stored in the Session
                Dim arlSearchResults As New ArrayList
                'Granting the value of the session to the arraylist
                arlSearchResults = Session("CurrentReportCenterSession")
                'Checking whether the Session Value is equal to Current Session value 
                If (arlSearchResults.Item(0) = Session.SessionID) Then
                    'If Equal grant the value of the Serch Datatable
                    'in the arraylist to the Local datatable and datatable name
                    dt_CurrentSearchtable = arlSearchResults.Item(1)
                    ' The "CurrentReportCenterSession" list is laid out as: index 0 is the owning
                    ' SessionID, 1 is the search DataTable, 2 is its name. Any exception while
                    ' reading it is swallowed, leaving dt_CurrentSearchtable as Nothing.
                    fstrSearchTableName = CStr(arlSearchResults.Item(2))
                    'Display Record count
                    lblRecordCount.Text = CStr(dt_CurrentSearchtable.Rows.Count) & " Records found"

                End If
            ElseIf Me.Page.IsPostBack AndAlso Session("Reports_report_id") IsNot Nothing Then
                ' a search of 001, an application of its own, leaves its count in the found set of the report
                lblRecordCount.Text = fp_FoundSet("foundset_size") & " Records found"
            End If
        Catch exp As Exception
        End Try

        ' The control setup and the stored tables are made once. Later postbacks keep them through
        ' view state.
        If Me.Page.IsPostBack = False Then
            fp_PopulateRootLevel() 'fill tree view with items as nodes
            AOCulture.gf_SetUserPageView(Me, Security.SecModules.Reports) 'Set the usage

            ' Create options table for sort by check list
            Me.ViewState.Add("dtSortOptionsTable", fp_CreateSortOptionTable())

            ' Each call builds a new table, so ddOne and ddTwo never share rows.
            ViewState.Add("dtDropDownTable", fp_CreateDropDownTable())
            ViewState.Add("dtDropDownTable2", fp_CreateDropDownTable())

            'Hide all the custom divs until a report is selected
            ddOne.Visible = False
            ddTwo.Visible = False
            lblAddressToUse.Visible = False
            lblDropDownOne.Visible = False
            lblDropDownTwo.Visible = False
            chkShowHide.Visible = False
            lblShowHide.Visible = False
            firstSortDD.Visible = False
            lblSortddOne.Visible = False
            lblSortBy.Visible = False

            chkEmployee.Visible = False
            lblEmployee.Visible = False
            chkServiceType.Visible = False
            lblServiceType.Visible = False
            chkProject.Visible = False
            lblProject.Visible = False
            chkExpenseType.Visible = False
            lblExpenseType.Visible = False

            imgPreview.Visible = False

            chkAddressToUse.Visible = False

            txtASOFDate.Visible = False
            lblAsOf.Visible = False
            lblDateRange.Visible = False
            drsstart_date_ft.Visible = False

            ddProjectStatus.Visible = False
            lblProjectStatus.Visible = False

            If tvStandardReports.SelectedNode IsNot Nothing Then
                ' The handler is called with Nothing for sender and args, so it must not use
                ' either.
                tvStandardReports_SelectedNodeChanged(Nothing, Nothing)
            ElseIf tvStandardReports.Nodes.Count > 0 Then
                ' On first load the first tree node is selected so the filter controls match a
                ' report from the start.
                tvStandardReports.Nodes(0).Selected = True
                tvStandardReports_SelectedNodeChanged(Nothing, Nothing)
            End If

            ' store permission in the session
            Session("ReportSec") = Security.gf_getSecurity(Security.SecModules.Reports)
        End If


        'ID = btnSaveCustomReport
        If (Me.Page.IsPostBack = True) AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
            ' The form value named by postEventSourceID identifies the control that caused the
            ' postback. These branches run during Load, before that control's own event handler.
            If (Request.Form(postEventSourceID).Trim() = "btnSaveCustomReport") Then
                fp_SaveCustomReport()
            End If

            'ID = ddCustomReports
            If (Request.Form(postEventSourceID).Trim() = "ddCustomReports") Then
                fp_BindCustomReports()
            End If

            If (Request.Form(postEventSourceID).Trim() = "tvStandardReports") Then
                'Set the viewstate value to false
                'to indicate we're no longer on 
                'the custom report tab.
                Me.ViewState("CustomReportSelected") = False
                'Deselect any selected items in the custom report listing.
                gridCustomReports.SelectedIndex = -1

            End If

        End If

        'Permissions

        'Check for run report privelege
        If Session("ReportSec")(1) = "0" Then
            ' ReportSec is read on every request but set only on a non-postback load, so a
            ' postback relies on the value from an earlier load. Positions 1 to 4 are run, save,
            ' shared and public, and "0" denies each.
            hdnRunReport.Value = "false"
            'Hide Export
            rdbExport.Visible = False
        End If

        'Check for save privileges
        If Session("ReportSec")(2) = "0" Then
            hdnSaveModify.Value = "false"

        End If

        'Check for shared privileges
        If Session("ReportSec")(3) = "0" Then
            hdnShowChkShared.Value = "false"

        End If

        'Check for public privileges
        If Session("ReportSec")(4) = "0" Then
            'only remove the public report group if it's there
            If ddCustomReports.Items.FindByValue("public") IsNot Nothing Then
                ' The public entry is blanked rather than removed, so the list keeps the same item
                ' count and indexes.
                ddCustomReports.Items.FindByValue("public").Text = ""
                ddCustomReports.Items.FindByValue("public").Value = ""

            End If

        End If

        ' Date format info is added on every load, postbacks included.
        AOCulture.gf_AddDateFormatInfo(Me)

        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtASOFDate)

        'Added to remove the session value that is set if a Genesis Custom 
        'Report is run. This value is used later by the CreateSQL function.
        Session("TEReportParameterizedSql") = False

    End Sub
#End Region


    ''' <summary>
    ''' Builds the sort option schema: SortDesc as the text and SortCheck as the Boolean check
    ''' state.
    ''' </summary>
    Private Function fp_CreateSortOptionTable() As DataTable

        'Create datatble object.
        Dim dt_SortOptions As New DataTable

        'Declare data column object for description, checkbox and then add them into datatable.
        Dim col_dataColumn1 As DataColumn
        col_dataColumn1 = New DataColumn("SortDesc", Type.GetType("System.String"))
        dt_SortOptions.Columns.Add(col_dataColumn1)

        Dim col_dataColumn2 As DataColumn
        col_dataColumn2 = New DataColumn("SortCheck", Type.GetType("System.Boolean"))
        dt_SortOptions.Columns.Add(col_dataColumn2)


        'Return datatable.
        Return dt_SortOptions
    End Function


    ''' <summary>
    ''' Builds a single-column table. DropDownItem serves as both text and value when binding.
    ''' </summary>
    Private Function fp_CreateDropDownTable() As DataTable

        'Create datatble object.
        Dim dt_DropDowns As New DataTable

        'Declare data column object for description and then add it into datatable.
        Dim col_dataColumn1 As DataColumn
        col_dataColumn1 = New DataColumn("DropDownItem", Type.GetType("System.String"))
        dt_DropDowns.Columns.Add(col_dataColumn1)

        'Return datatable.
        Return dt_DropDowns
    End Function
    ''' <summary>
    ''' Fills ddOne from arrVals and preselects the user's saved choice for the current report.
    ''' Session("Reports_report_id"), Session("sUserID") and Session("gs_user_id") must all be set,
    ''' or ToString throws.
    ''' </summary>
    Private Sub fp_FillddOne(ByVal arrVals As String(), Optional ByVal ShowDropDown As Boolean = True)
        'Clear out the dropdown data table
        'before filling it with new values.
        CType(ViewState("dtDropDownTable"), DataTable).Clear()

        Dim dr_DropDownTable As DataRow

        ' Doubling single quotes keeps an embedded quote from ending the SQL string literal.
        Dim sqlSelect As String = "SELECT mreports_param07 FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id WHERE R.report_id = '" & Session("Reports_report_id").ToString().Replace("'", "''") & "' "
        Dim drReader As SqlClient.SqlDataReader

        ' When the two IDs are equal, both branches filter on the same value.
        If (Session("sUserID").ToString = Session("gs_user_id").ToString) Then
            sqlSelect &= "AND RF.user_id = '" & Session("gs_user_id").ToString().Replace("'", "''") & "';"
        Else
            sqlSelect &= "AND RF.user_id = '" & Session("sUserID").ToString().Replace("'", "''") & "';"
        End If
        Dim n As New SQLNative
        drReader = n.ExecuteSqlReader(sqlSelect)
        ' The result of Read is ignored and HasRows is checked later, so only the first matching
        ' filter row is used.
        drReader.Read()

        'If the report is one of the ones which is supported by the 
        'dropdown, then use fp_FillddOne to bind the control to the list view based on the paramters that are passed in.
        If ShowDropDown Then
            For i As Integer = 0 To arrVals.Length - 1
                dr_DropDownTable = ViewState("dtDropDownTable").NewRow
                ' Items keep the order of arrVals. Duplicate entries become duplicate items, since
                ' text and value are the same string.
                dr_DropDownTable.Item(0) = arrVals(i)
                ViewState("dtDropDownTable").rows.add(dr_DropDownTable)
            Next

            'Bind the dropdown control with the dropdown data table
            With ddOne
                .DataSource = ViewState("dtDropDownTable")
                .DataTextField = "DropDownItem"
                .DataValueField = "DropDownItem"
                .DataBind()
                'If the user already called this report, then fill the dropdown 
                'with their default selection.
                If drReader.HasRows() Then
                    ' If the saved text is not in the list, FindByText returns Nothing, IndexOf
                    ' gives -1, and no saved choice is applied.
                    .SelectedIndex = .Items.IndexOf(.Items.FindByText(drReader.Item("mreports_param07").ToString))
                Else
                    ' With no saved filter row, "Summary" is the default. If arrVals lacks it, the
                    ' index is -1 as above.
                    .SelectedIndex = .Items.IndexOf(.Items.FindByText("Summary"))
                End If
                ddOne.Visible = True
                lblDropDownOne.Visible = True
            End With

        Else
            'Hide the dropdown control for those reports that do not need it 
            'and remove any previous data binding information.
            With ddOne
                ' Clearing the items and binding to Nothing drops the previous report's entries,
                ' so they do not come back from view state.
                .Items.Clear()
                .DataSource = Nothing
                .DataBind()
                .Visible = False
                lblDropDownOne.Visible = False
            End With

        End If
        ' The reader is opened even when ShowDropDown is False, so it is closed on both paths.
        If Not drReader.IsClosed Then
            drReader.Close()
        End If


    End Sub

End Class

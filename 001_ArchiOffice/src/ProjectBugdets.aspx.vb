Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

''' <summary>
''' Shows and edits one project's budget: a tree of phases, a tree of job codes, project-level
''' budget flags and the project's draft invoice. On a first load, Page_Load checks the session,
''' fills every grid through lf_fillControl, sets the draft-invoice links and permission hidden
''' fields, and loads the invoice and cutoff dates. On a postback, it acts on the posted event
''' source name to delete a job code or phase, or to finalize or delete the draft. lf_fillControl
''' caches the phase and job code tables in ViewState, and the RowDataBound handlers fill nested
''' grids, whose IDs end in a rising digit, by filtering those cached tables on parent_id through
''' ff_GridSource. The save handlers write the project flags first, then walk the same nested grids
''' recursively to update each row, and finally rebind from the database.
''' </summary>
Public Class ProjectBugdets
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Scratch value written by lf_getValue; it lives only as long as this page instance, which is
    ''' one request.
    ''' </summary>
    Dim fldvalue As Nullable(Of Decimal)

#Region "_Page_Load _PreRender"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored session ID that differs from the current one is treated as an expired session:
        ' the timeout message is written and Response.End stops all further processing of the
        ' page.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, before the Try, so they are present
        ' on postbacks as well as first loads.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        gf_AddSystemCurrencyInfo(Page)
        Try

            'GET PROJECT
            hdnProjectId.Value = Session("Pid").ToString

            If Not Page.IsPostBack Then
                ' Only first loads are recorded as page views; postbacks from this page are not.
                gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectBilling&BillingTab=budgetBtn", Session("pid"))

                ' ToString is called on the session value, so Session("clientid") must exist; an
                ' empty value leaves hdnClientId at its markup value.
                If CType(Session("clientid").ToString, String) <> String.Empty Then
                    hdnClientId.Value = CType(Session("clientid").ToString, String)
                End If
                billingclientTxt.Text = Session("clientname").ToString

                ' This binds the grids and also fills the budget radio buttons and totals that the
                ' later steps rely on.
                lf_fillControl()

                ' The label reads as the currency symbol followed by "/Hrs", for example "$/Hrs",
                ' and the actual-hours label copies it.
                dollarhours.Text = gf_getCurrencySymbol & "/Hrs"
                dollarActhrs.Text = dollarhours.Text

                ' Session("ProjectSec") is read by character position; a "0" at position 70 clears
                ' hdnCanCreateInv, and any other value leaves the field as it is.
                If Session("ProjectSec")(70) = "0" Then
                    hdnCanCreateInv.Value = "0"
                End If

                ' A zero draft count shows only the create link. Any other count hides it and
                ' shows the delete-draft and finalize-draft links, so exactly one of the two sets
                ' is offered.
                If Invoice.HasDraftInvoice(Guid.Parse(CType(Session("pid"), String)).ToString, "1") = 0 Then
                    lnkCreateInv.Visible = True
                    lnkDeleteDraft.Visible = False
                    lnkCreateInv.Disabled = False
                    lnkFinDraft.Visible = False
                Else
                    lnkCreateInv.Visible = False
                    lnkDeleteDraft.Visible = True
                    lnkCreateInv.Disabled = True
                    lnkFinDraft.Visible = True
                End If

                ' Positions 14 and 13 of the same value become the text "false" or "true" in the
                ' phase and job code delete hidden fields.
                If Session("ProjectSec")(14) = "0" Then
                    hdnDeletePhase.Value = "false"
                Else
                    hdnDeletePhase.Value = "true"
                End If

                If Session("ProjectSec")(13) = "0" Then
                    hdnDeleteJobCode.Value = "false"
                Else
                    hdnDeleteJobCode.Value = "true"
                End If

                ' The invoice and cutoff date fields are always loaded from the saved settings,
                ' not from the posted form.
                fp_fillDates()

                ' hdnHelper holds the project's project_type_display value for the current session
                ' project.
                hdnHelper.Value = gf_ExecuteQueryScalar("SELECT project_type_display from project WHERE project_id = '" & Context.Session("pid") & "'", CType(Context.Session("cnGlobal"), SqlClient.SqlConnection))

            Else
                ' Postbacks raised from script carry an action name in the event source field and
                ' a row ID in the event argument; each branch rebinds only when it changes data.
                If (Request.Form(postEventSourceID).Trim = "deleteJobCode") Then
                    ff_DeleteJobCode(Request.Form(postEventArgumentID).Trim)
                    lf_fillControl()
                ElseIf (Request.Form(postEventSourceID).Trim = "deletephase") Then
                    ' Guid.Parse throws on a malformed argument; that exception falls to the outer
                    ' Catch and is only traced.
                    Dim PhaseId As Guid = Guid.Parse(Request.Form(postEventArgumentID).Trim())
                    Dim phase As New project_phase
                    ' A phase that slips already use is refused with a startup alert, and Exit Sub
                    ' skips both the delete and the rebind.
                    If project_phase.validateIfPhasehasSlips(PhaseId.ToString()) = True Then
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "checkslip", "alert('This phase can not be deleted as it is already in use by slips for this project')", True)
                        Exit Sub
                    End If
                    phase.delete_PhasesTasksCodes(PhaseId.ToString)
                    lf_fillControl()
                ElseIf (Request.Form(postEventSourceID).Trim() = "fp_FinalizeDraft") Then
                    fp_FinalizeDraft()
                ElseIf (Request.Form(postEventSourceID).Trim() = "fp_deleteDraft") Then
                    fp_deleteDraft()
                End If
            End If


        Catch ex As Exception

            ' Errors inside the Try are written to the page trace instead of being shown, and the
            ' page goes on rendering.
            Trace.IsEnabled = True
            Trace.Write(ex.ToString())

        End Try

        ' This runs outside the Try, so date and currency info is added even when loading failed.
        gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub

    ''' <summary>
    ''' Reloads phases, job codes, project budget flags and the invoice method. The phase and job
    ''' code tables are cached in ViewState, where ff_GridSource and the row-bound handlers filter
    ''' them. Only root rows (parent_id IS NULL) are bound here; child rows are bound level by level
    ''' from the RowDataBound events.
    ''' </summary>
    Public Sub lf_fillControl()
        'Project Phases 

        Dim ds As New SQLNative
        Dim sql As String = "Select * FROM project_phase WHERE project_id = '" & Session("pid").ToString & "' ORDER BY sort_order ASC"
        Dim objReader As SqlClient.SqlDataReader
        Dim pdt As DataTable

        pdt = project_phase.Get_Project_phases(sql)
        If Not pdt Is Nothing Then
            ' ViewState.Add replaces an existing entry with the same key, so each call refreshes
            ' the cache used by later postbacks.
            ViewState.Add("PhaseTable", pdt)
            ' Option 0 reads the cached phase table.
            GrdProjectPhase.DataSource = ff_GridSource("parent_id IS NULL", 0)
            GrdProjectPhase.DataBind()
        End If

        ' Job Codes
        pdt = project_job_code.gf_GetProjectDetailJobCodes(Guid.Parse(hdnProjectId.Value))
        If Not pdt Is Nothing Then
            ViewState.Add("JobCodeTable", pdt)
            ' Option 1 reads the cached job code table.
            GrdjobCodes.DataSource = ff_GridSource("parent_id IS NULL", 1)
            GrdjobCodes.DataBind()
        End If
        pdt = Project.gf_getProjectInfo(Guid.Parse(hdnProjectId.Value))
        If Not pdt Is Nothing Then
            If pdt.Rows.Count > 0 Then
                ' The two flags are also kept in Session and are read back at once to set the
                ' radio buttons.
                Session("flag_set_budget_by_percent") = pdt(0)("flag_set_budget_by_percent")
                Session("flag_set_rate") = pdt(0)("flag_set_rate")
                ' Only a flag of "0" selects the rate option; any other value, empty included,
                ' selects hours. lf_UpdateProject writes 1 for hours, matching this.
                If Session("flag_set_rate") & "" = "0" Then
                    rdobugdethour.Checked = False
                    rdobugdetrate.Checked = True
                Else
                    rdobugdetrate.Checked = False
                    rdobugdethour.Checked = True
                End If

                ' Only "1" selects budget by percent; every other value selects budget by fee.
                If Session("flag_set_budget_by_percent") & "" = "1" Then
                    rdobudgetpercent.Checked = True
                    rdobudgetfee.Checked = False
                Else
                    rdobudgetfee.Checked = True
                    rdobudgetpercent.Checked = False
                End If
                txtfixedfeetotal.Text = pdt(0)("clc_phase_t_bgt_fees_fix").ToString()
                ' hdnFixedFeeToo mirrors the fixed-fee total because lf_UpdateProject reads the
                ' hidden field, not the text box, when saving.
                hdnFixedFeeToo.Value = pdt(0)("clc_phase_t_bgt_fees_fix").ToString()
                hiddenusertotalbugdetfee.Value = pdt(0)("user_total_budget_fees").ToString()
                If pdt(0)("flag_set_budget_by_percent") Is DBNull.Value Then
                    rdobudgetfee.Checked = True
                End If
            End If
        End If

        sql = "SELECT invoice_method FROM project_bill WHERE project_id = '" & hdnProjectId.Value.ToString & "'"
        objReader = ds.ExecuteSqlReader(sql)
        If objReader.HasRows Then
            objReader.Read()
            hdnInvMethod.Value = objReader("invoice_method") & ""
            ' For these two invoice methods, percent mode is forced on whatever the stored flag
            ' says. This line indexes pdt(0), so it relies on the project info table having a row.
            If hdnInvMethod.Value = "Percent of Construction" Or hdnInvMethod.Value = "Unit Cost" Then
                rdobudgetpercent.Checked = True
                hdnFixedFeeToo.Value = pdt(0)("clc_phase_t_bgt_fees_fix").ToString()
            End If
        End If
        objReader.Close()
    End Sub

    ''' <summary>
    ''' Text longer than maxLength keeps its first maxLength-3 characters plus " ..."; for example,
    ''' "ABCDEFGHIJ" with 8 gives "ABCDE ...". Shorter or equal text is returned unchanged.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If (strText.Length > maxLength) Then
            Return strText.Substring(0, maxLength - 3) + " ..."
        Else
            Return strText
        End If
    End Function

    ''' <summary>
    ''' Converts currency-formatted text to a decimal through AOCulture. A zero result is turned
    ''' into Nothing, so "0.00" is stored as null rather than 0.
    ''' </summary>
    Private Function lf_getValue(value As String) As Nullable(Of Decimal)
        fldvalue = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(value)
        Return If(fldvalue = 0, Nothing, fldvalue)
    End Function

#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes a job code only when no time_expense rows in this project use it; otherwise the user
    ''' gets an alert. An empty ID does nothing and still returns True. False is returned only when
    ''' an exception occurs, such as a malformed GUID.
    ''' </summary>
    Private Function ff_DeleteJobCode(ByVal pJobCodeId As String) As Boolean
        Try
            If pJobCodeId <> String.Empty Then
                Dim sql = "SELECT COUNT(time_expense_id) FROM time_expense WHERE job_code_id='" & Guid.Parse(pJobCodeId).ToString & "' AND project_id='" & Session("pid") & "'"
                Dim count = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
                ' An empty scalar result is read as a count of zero, which allows the delete.
                If count = "" Then count = "0"
                If CInt(count) = 0 Then
                    Dim objjobcode = New project_job_code()
                    Call objjobcode.Delete_project_job_code(Guid.Parse(pJobCodeId), "")
                Else
                    Alert.Show("This Job code cannot be deleted as it is in use by the slips for this project.")
                End If
            End If
            Return True
        Catch ex As Exception
            Alert.Show("This Job code could not be deleted.")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves the project-level budget settings from the radio buttons and hidden fields. It then
    ''' recomputes the point-of-construction fields in project_bill from the fixed-fee total. Both
    ''' save handlers call it before they save the grid rows.
    ''' </summary>
    Private Sub lf_UpdateProject()

        Dim projectdata As New Project
        Dim project_billobj As New project_bill

        Dim reader As SqlClient.SqlDataReader
        Dim sql As String
        Dim ds As New SQLNative
        If rdobugdethour.Checked Then
            projectdata.flag_set_rate = 1
        Else
            projectdata.flag_set_rate = 0
        End If

        If rdobudgetpercent.Checked Then
            projectdata.flag_set_budget_by_percent = "1"
        Else
            projectdata.flag_set_budget_by_percent = "0"
        End If
        ' A non-numeric fixed-fee total is skipped and the property keeps its default.
        If IsNumeric(hdnFixedFeeToo.Value) Then
            If Not (Double.IsNaN((hdnFixedFeeToo.Value))) Then
                projectdata.clc_phase_t_bgt_fees_fix = hdnFixedFeeToo.Value
            End If
        End If
        ' A zero user total goes through lf_getValue and is saved as null.
        projectdata.user_total_budget_fees = lf_getValue(hiddenusertotalbugdetfee.Value)
        projectdata.Update_project(Guid.Parse(hdnProjectId.Value), False)

        Dim poc_fees_clc_var As Decimal
        Dim poc_percent_var As Decimal
        Dim poc_value_var As Decimal

        ' The project_bill update happens only when the fixed-fee total converts to a number and a
        ' project_bill row exists.
        If IsNumeric(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(hdnFixedFeeToo.Value)) Then
            poc_fees_clc_var = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(hdnFixedFeeToo.Value)

            sql = "SELECT * FROM project_bill WHERE project_id = '" & hdnProjectId.Value.ToString & "'"
            reader = ds.ExecuteSqlReader(sql)
            Try

            If reader.HasRows Then
                reader.Read()
                ' we have data 
                If IsNumeric(reader("poc_percent")) = False Then
                    poc_percent_var = 1
                Else
                    poc_percent_var = reader("poc_percent")
                End If
                ' A zero percent leaves poc_value_var at its default of 0 instead of dividing.
                ' Otherwise poc_value is fee / percent, rounded to 2 places away from zero; for
                ' example, fee 1 and percent 8 give 0.125, which becomes 0.13.
                If poc_percent_var <> 0 Then
                    poc_value_var = Decimal.Round(poc_fees_clc_var / poc_percent_var, 2, MidpointRounding.AwayFromZero)
                End If
                ' The reader is closed before the UPDATE is issued through the same SQLNative
                ' object.
                reader.Close()
                sql = "UPDATE project_bill SET poc_fees_clc = '" & poc_fees_clc_var & "', poc_percent = '" & poc_percent_var & "', poc_value = '" & poc_value_var & "' WHERE project_id = '" & hdnProjectId.Value.ToString & "'"

                ds.ExecuteScalar(sql)

            End If
            Finally
                reader.Close()
            End Try
        End If
    End Sub

#End Region

#Region "Handle_Phases_Change"
    ''' <summary>
    ''' Saves the phase grid. It clears hdnBufferState, saves the project flags first, saves every
    ''' phase row at every nesting level, then rebinds from the database.
    ''' </summary>
    Protected Sub btnsaveProjectPhase_DataBinding(sender As Object, e As EventArgs) Handles lnksavephase.Click

        hdnBufferState.Value = "0"

        lf_UpdateProject()

        Dim pGrid As GridView = GrdProjectPhase
        ' With this ID the suffix logic in fp_UpdateGridVals finds no trailing digit and looks for
        ' "GrdProjectPhase1" inside each row.
        pGrid.ID = "GrdProjectPhase"
        fp_UpdateGridVals(pGrid)
        lf_fillControl()
    End Sub


    ''' <summary>
    ''' Builds a project_phase from each row's hidden fields and check boxes and saves it, then
    ''' recurses into the nested grid found in that row. Empty values are stored as 0. Each clc_
    ''' field copies its entered value.
    ''' </summary>
    Private Sub fp_UpdateGridVals(pGrid As GridView)

        Dim objProjectPhase As project_phase
        For Each gRow As GridViewRow In pGrid.Rows
            objProjectPhase = New project_phase()
            objProjectPhase.project_phase_id = New Guid(CType(gRow.FindControl("pid"), HiddenField).Value.ToString)
            objProjectPhase.flag_hourly_fee = If(CType(gRow.FindControl("chkhourlyfeeflag"), CheckBox).Checked, 1, 0)
            objProjectPhase.flag_hourly_cap = If(CType(gRow.FindControl("chkflaghourlycap"), CheckBox).Checked, 1, 0)
            objProjectPhase.flag_active = If(CType(gRow.FindControl("chkflag_active"), CheckBox).Checked, 1, 0)
            ' Nothing and the empty string are both tested; either gives a 0 budget percent.
            If CType(gRow.FindControl("hiddenbugdetpercent"), HiddenField).Value = Nothing OrElse CType(gRow.FindControl("hiddenbugdetpercent"), HiddenField).Value = String.Empty Then
                objProjectPhase.budget_percent = 0.0
            Else
                objProjectPhase.budget_percent = CType(gRow.FindControl("hiddenbugdetpercent"), HiddenField).Value
            End If
            objProjectPhase.clc_budget_percent = objProjectPhase.budget_percent

            If CType(gRow.FindControl("hiddenbugdethours"), HiddenField).Value = Nothing OrElse CType(gRow.FindControl("hiddenbugdethours"), HiddenField).Value = String.Empty Then
                objProjectPhase.budget_hours = 0.0
            Else
                objProjectPhase.budget_hours = CType(gRow.FindControl("hiddenbugdethours"), HiddenField).Value
            End If
            objProjectPhase.clc_budget_hours = objProjectPhase.budget_hours

            If CType(gRow.FindControl("hiddenbugdetrate"), HiddenField).Value = Nothing OrElse CType(gRow.FindControl("hiddenbugdetrate"), HiddenField).Value = String.Empty Then
                objProjectPhase.budget_rate = 0.0
            Else
                objProjectPhase.budget_rate = CType(gRow.FindControl("hiddenbugdetrate"), HiddenField).Value
            End If
            ' node_expanded is set only from a numeric value and otherwise stays at the object's
            ' default.
            If IsNumeric(CType(gRow.FindControl("hdnExpanded"), HiddenField).Value) Then
                objProjectPhase.node_expanded = CType(gRow.FindControl("hdnExpanded"), HiddenField).Value
            End If

            objProjectPhase.clc_budget_rate = objProjectPhase.budget_rate

            ' Hourly and fixed fees are exclusive: the flag chooses which one is read from the
            ' row, and the other pair is forced to 0.
            If objProjectPhase.flag_hourly_fee = 1 Then

                If CType(gRow.FindControl("hiddenbugdetfeehourly"), HiddenField).Value = Nothing OrElse CType(gRow.FindControl("hiddenbugdetfeehourly"), HiddenField).Value = String.Empty Then
                    objProjectPhase.budget_fees_hourly = 0.0
                Else
                    objProjectPhase.budget_fees_hourly = CType(gRow.FindControl("hiddenbugdetfeehourly"), HiddenField).Value
                End If
                objProjectPhase.clc_budget_fees_hourly = objProjectPhase.budget_fees_hourly

                objProjectPhase.budget_fees_fixed = 0.0
                objProjectPhase.clc_budget_fees_fixed = 0.0
            Else
                If CType(gRow.FindControl("hiddenbugdetfeefixed"), HiddenField).Value = Nothing OrElse CType(gRow.FindControl("hiddenbugdetfeefixed"), HiddenField).Value = String.Empty Then
                    objProjectPhase.budget_fees_fixed = 0.0
                Else
                    objProjectPhase.budget_fees_fixed = CType(gRow.FindControl("hiddenbugdetfeefixed"), HiddenField).Value
                End If
                objProjectPhase.clc_budget_fees_fixed = objProjectPhase.budget_fees_fixed

                objProjectPhase.budget_fees_hourly = 0.0
                objProjectPhase.clc_budget_fees_hourly = 0.0

                If IsNumeric(objProjectPhase.budget_fees_fixed) = False Then
                    objProjectPhase.budget_fees_fixed = 0
                End If
                ' On this new object clc_invoiced_fees_fixed holds the class default; a
                ' non-numeric value becomes 0. The remaining amount is then, for example, 5000 − 0
                ' = 5000.
                If IsNumeric(objProjectPhase.clc_invoiced_fees_fixed) = False Then
                    objProjectPhase.clc_invoiced_fees_fixed = 0
                End If

                objProjectPhase.clc_invoiced_fees_remaining = objProjectPhase.budget_fees_fixed - objProjectPhase.clc_invoiced_fees_fixed
            End If
            ' Start and end dates are written only for rows whose hdnParent label is blank; blank
            ' date text stores Nothing.
            If CType(gRow.FindControl("hdnParent"), Label).Text = "" Then
                objProjectPhase.start_date = IIf(CType(gRow.FindControl("hdnStartDate"), HiddenField).Value = String.Empty, Nothing, gf_ConvertToSystemDate(CType(gRow.FindControl("hdnStartDate"), HiddenField).Value))
                objProjectPhase.end_date = IIf(CType(gRow.FindControl("hdnEndDate"), HiddenField).Value = String.Empty, Nothing, gf_ConvertToSystemDate(CType(gRow.FindControl("hdnEndDate"), HiddenField).Value))
            End If

            objProjectPhase.Update_project_phase(objProjectPhase.project_phase_id, True)

            ' The child grid's ID adds one to the trailing digit, or appends "1" when there is
            ' none. "GrdProjectPhase" becomes "GrdProjectPhase1", "GrdProjectPhase1" becomes
            ' "GrdProjectPhase2", and a trailing 9 becomes 10.
            Dim currentGridID As String = pGrid.ID
            Dim possibleNumber As String = currentGridID.Substring(currentGridID.Length - 1, 1)
            Dim newGV As GridView
            If IsNumeric(possibleNumber) Then
                Dim val As Double = CDbl(possibleNumber)
                currentGridID = currentGridID.Replace(possibleNumber, val + 1)
            Else
                currentGridID = currentGridID + "1"
            End If

            ' The recursion goes only into a nested grid that exists in this row and has rows, so
            ' leaf rows end it.
            newGV = gRow.FindControl(currentGridID)
            If (Not newGV Is Nothing) AndAlso newGV.Rows.Count > 0 Then
                fp_UpdateGridVals(newGV)

            End If
        Next
        lf_fillControl()
    End Sub

    ''' <summary>
    ''' Header and footer rows have no DataItem and are skipped. A root phase binds its child grid
    ''' when node_has_children is empty or "1"; deeper levels, in ProjectPhaseGrdN_RowBound, need
    ''' exactly "1".
    ''' </summary>
    Private Sub GrdProjectPhase_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GrdProjectPhase.RowDataBound
        Dim gRow As GridViewRow = e.Row
        If gRow.DataItem Is Nothing Then Exit Sub

        If e.Row.DataItem("node_has_children") & "" = "" Or e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim GV As GridView = gRow.FindControl("GrdProjectPhase1")
            GV.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'", 0)
            GV.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Binds the next level of phase grids. The sender's ID must end in a digit, because CDbl is
    ''' applied to its last character. The next grid's ID adds one to that digit, so
    ''' "GrdProjectPhase1" rows fill "GrdProjectPhase2".
    ''' </summary>
    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim gRow As GridViewRow = e.Row
        If gRow.DataItem Is Nothing Then Exit Sub

        Dim GV As GridView

        Dim currentGridID As String
        Dim possibleNumber As String

        currentGridID = CType(sender, GridView).ID
        possibleNumber = currentGridID.Substring(currentGridID.Length - 1, 1)
        currentGridID = currentGridID.Replace(possibleNumber, CDbl(possibleNumber) + 1)

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            GV = gRow.FindControl(currentGridID)
            GV.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'", 0)
            GV.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Returns a new table with the cached table's schema (Clone copies no rows) and the rows that
    ''' match the filter. Option 0 uses phases and any other value uses job codes. The filter is a
    ''' DataTable.Select expression such as "parent_id = '…'".
    ''' </summary>
    Private Function ff_GridSource(ByVal pFilter As String, ByVal pOption As Short) As DataTable

        Dim newDt As New DataTable
        Dim dr As DataRow()

        If pOption = 0 Then
            newDt = CType(ViewState("PhaseTable"), DataTable).Clone
            dr = CType(ViewState("PhaseTable"), DataTable).Select(pFilter)
        Else
            newDt = CType(ViewState("JobCodeTable"), DataTable).Clone
            dr = CType(ViewState("JobCodeTable"), DataTable).Select(pFilter)
        End If

        For Each dRow As DataRow In dr
            ' Parent rows get a null budget_rate. The null is written to the cached row itself
            ' before ImportRow copies it into the result.
            If dRow("node_has_children").ToString = "1" Then
                dRow("budget_rate") = System.DBNull.Value
            End If
            newDt.ImportRow(dRow)
        Next

        Return newDt
    End Function

    ''' <summary>
    ''' Root job codes bind their child grid "GrdjobCodes1" only when node_has_children is exactly
    ''' "1".
    ''' </summary>
    Private Sub GrdjobCodes_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GrdjobCodes.RowDataBound
        Dim gRow As GridViewRow = e.Row
        If gRow.DataItem Is Nothing Then Exit Sub

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim GV As GridView = gRow.FindControl("GrdjobCodes1")
            GV.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'", 1)
            GV.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Same level-by-level binding as for phases, for job code grids; "GrdjobCodes1" rows fill
    ''' "GrdjobCodes2", and the sender's ID must end in a digit.
    ''' </summary>
    Protected Sub JobCodeGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim gRow As GridViewRow = e.Row
        If gRow.DataItem Is Nothing Then Exit Sub

        Dim GV As GridView

        Dim currentGridID As String
        Dim possibleNumber As String

        currentGridID = CType(sender, GridView).ID
        possibleNumber = currentGridID.Substring(currentGridID.Length - 1, 1)
        currentGridID = currentGridID.Replace(possibleNumber, CDbl(possibleNumber) + 1)

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            GV = gRow.FindControl(currentGridID)
            GV.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'", 1)
            GV.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Saves the project flags first, then every job code row at every nesting level, then rebinds
    ''' the grids.
    ''' </summary>
    Private Sub lnksavejobcode_Click(sender As Object, e As EventArgs) Handles lnksavejobcode.Click
        hdnBufferState.Value = "0"
        lf_UpdateProject()
        fp_UpdateJCGridVals(GrdjobCodes)
        lf_fillControl()
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so totals set during a postback are shown in currency format.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        gf_ApplyFormat(AOCulture.Format.AOCurrency, txtbudgettoalfee, txtfixedfeetotal, txthourlyfeetotal, txttotalhorrate, txttotalavgjobcodrate, txttotaljobcodefee)
    End Sub

    ''' <summary>
    ''' Builds a project_job_code from each row and saves it, stamping modify_date with the current
    ''' time, then recurses into the nested grid found through the same ID-suffix rule as the phase
    ''' grid. Non-numeric values become 0. Unlike the phase version, this does not rebind itself;
    ''' the caller does.
    ''' </summary>
    Private Sub fp_UpdateJCGridVals(pGrid As GridView)

        Dim newGV As GridView
        Dim currentGridID As String
        Dim possibleNumber As String
        Dim objPJobCode As project_job_code
        ' Rows are typed as Object, so FindControl is late-bound on each row.
        For Each gRow As Object In pGrid.Rows
            objPJobCode = New project_job_code()
            objPJobCode.project_job_code_id = New Guid(CType(gRow.FindControl("pjcid"), HiddenField).Value.ToString)
            objPJobCode.flag_cap = If(CType(gRow.FindControl("chkflagcap"), CheckBox).Checked, 1, 0)
            objPJobCode.flag_active = If(CType(gRow.FindControl("chkflag_active"), CheckBox).Checked, 1, 0)
            If IsNumeric(CType(gRow.FindControl("hiddenbudgethours"), HiddenField).Value) Then
                objPJobCode.budget_hours = CType(gRow.FindControl("hiddenbudgethours"), HiddenField).Value
            Else
                objPJobCode.budget_hours = 0.0
            End If
            objPJobCode.clc_budget_hours = objPJobCode.budget_hours

            If IsNumeric(CType(gRow.FindControl("hiddenbudgetrate"), HiddenField).Value) Then
                objPJobCode.budget_rate = CType(gRow.FindControl("hiddenbudgetrate"), HiddenField).Value
            Else
                objPJobCode.budget_rate = 0.0
            End If
            objPJobCode.clc_budget_rate = objPJobCode.budget_rate

            If IsNumeric(CType(gRow.FindControl("hiddenbudgetfees"), HiddenField).Value) Then
                objPJobCode.budget_fees = CType(gRow.FindControl("hiddenbudgetfees"), HiddenField).Value
            Else
                objPJobCode.budget_fees = 0.0
            End If
            objPJobCode.clc_budget_fees = objPJobCode.budget_fees

            If IsNumeric(CType(gRow.FindControl("hiddenbudgetfeesrate"), HiddenField).Value) Then
                objPJobCode.bill_rate = CType(gRow.FindControl("hiddenbudgetfeesrate"), HiddenField).Value
            Else
                objPJobCode.bill_rate = 0.0
            End If
            objPJobCode.modify_date = Date.Now

            If IsNumeric(CType(gRow.FindControl("hdnExpanded"), HiddenField).Value) Then
                objPJobCode.node_expanded = CType(gRow.FindControl("hdnExpanded"), HiddenField).Value
            End If
            objPJobCode.Update_project_job_code(objPJobCode.project_job_code_id)

            currentGridID = pGrid.ID
            possibleNumber = currentGridID.Substring(currentGridID.Length - 1, 1)
            If IsNumeric(possibleNumber) Then
                Dim val As Double = CDbl(possibleNumber)
                currentGridID = currentGridID.Replace(possibleNumber, val + 1)
            Else
                currentGridID = currentGridID + "1"
            End If

            newGV = gRow.FindControl(currentGridID)
            If (Not newGV Is Nothing) AndAlso newGV.Rows.Count > 0 Then
                fp_UpdateJCGridVals(newGV)
            End If
        Next

    End Sub

#End Region


#Region "BASIC PAGE OPERATIONS"
    ''' <summary>
    ''' Saves the chosen dates as settings, reloads them into the text boxes, and asks Invoice to
    ''' generate an invoice. The result "4", "5", "6" or "7" is passed to client script as sDialog
    ''' and restores the create link. Any other non-empty result is the new invoice ID, which is
    ''' previewed and puts the page into draft mode. An empty result changes nothing.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Try
            Dim newInvoiceId As String
            gf_WriteSettings("", "INVOICEDATE", gf_ConvertToSystemDate(hdninvoicedate.Value))
            gf_WriteSettings("", "CUTOFENDDATE", gf_ConvertToSystemDate(hdncutofenddate.Value))
            If hdncutofstartdate.Value <> "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                ' An empty start date is saved as empty text without conversion.
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If
            fp_fillDates()


            ' An empty cutoff start becomes 1 January 2000, and an empty cutoff end becomes today.
            Dim startDate As Date = If(cutofstartdateTxt.Text <> "", gf_ConvertToSystemDate(cutofstartdateTxt.Text), CDate("01/01/2000"))
            Dim CutofEndDate As Date = If(cutofenddateTxt.Text <> "", gf_ConvertToSystemDate(cutofenddateTxt.Text), Today.Date)

            ' hdnPermitted must hold text that converts to Boolean; a failed conversion is caught
            ' below and shown as the generic alert.
            newInvoiceId = Invoice.gf_GenerateInvoice(Session("Pid").ToString, Me, gf_ConvertToSystemDate(hdninvoicedate.Value), startDate, CutofEndDate, False, True, CType(hdnPermitted.Value, Boolean), hdnCustInvNo.Value)


            If newInvoiceId = "4" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf newInvoiceId = "5" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf newInvoiceId = "6" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf newInvoiceId = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf newInvoiceId <> "" Then
                hdnCustInvNo.Value = ""

                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True

                'load newly created invoice for preview
                Invoice.gf_PreviewInvoice(newInvoiceId, False, "", False, False)
                hdnChkPreview.Value = ""
                ' After a successful generation, the permitted flag is reset to "False" for the
                ' next request.
                hdnPermitted.Value = "False"

            End If


        Catch ex As Exception
            Alert.Show("The invoice could not be generated.")
        End Try
    End Sub

#Region "DRAFTS FUNCTIONS"

    ''' <summary>
    ''' The project ID is passed as the draft identifier. On success, the project's retainer and
    ''' total balances are copied from the client-projects row and saved to that row's project and
    ''' to the session project. The client's billing colour is refreshed, and the page returns to
    ''' the create-invoice state. On failure, the draft links stay visible.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim draftInvId As String = Guid.Parse(CType(Session("pid"), String)).ToString
        Dim invNumber As String = ""
        If Invoice.finalizeInvoice(draftInvId, invNumber) = True Then
            Dim dt As New DataTable
            dt = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString), 1, Session("pid").ToString)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim pdt As New Project
                    pdt.clc_project_retainer_balance = Convert.ToDouble(Decimal.Parse(dt.Rows(0)("clc_project_retainer_balance")))
                    pdt.clc_t_project_balance = Convert.ToDouble(Decimal.Parse(dt.Rows(0)("clc_t_project_balance")))
                    pdt.Update_project(Guid.Parse(dt.Rows(0)("project_id").ToString), False)
                    pdt.Update_project(Guid.Parse(Session("pid")), False)
                End If
            End If

            Contact.gf_BillingColor(Session("clientid").ToString)

            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False

        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True
        End If
        fp_fillDates()
    End Function

    Private Sub fp_deleteDraft()
        Dim sql As String
        Dim ds As New SQLNative
        Dim reader As SqlClient.SqlDataReader = Nothing
        Dim deleteInvoiceDone As Boolean = True
        Try
            ' Only the first draft invoice the reader returns for the project is deleted.
            sql = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & Session("pid") & "' AND flag_draft = 1"
            reader = ds.ExecuteSqlReader(sql)
            If reader.HasRows Then
                reader.Read()
                deleteInvoiceDone = Invoice.deleteAnyInvoice(reader(0).ToString(), Session("pid").ToString(), CType(Session("gs_ol_client").ToString(), String), True)
            End If

            ' When no draft row is found, deleteInvoiceDone keeps its initial True, so the links
            ' still go back to the create state.
            If deleteInvoiceDone Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If

        Catch ex As Exception
            Alert.Show("The draft invoice could not be deleted.")
        Finally
            reader.Close()
        End Try


        fp_fillDates()
    End Sub
#End Region

    ''' <summary>
    ''' Reads the three saved date settings, formats them, and writes each to both its hidden field
    ''' and its text box so the two copies match. btnGenerateInvoice_Click reads the text boxes
    ''' after calling this.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim invoicedate As String = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "INVOICEDATE", "", "String"))
        Dim cutoenddate As String = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFENDDATE", "", "String"))
        Dim cutostartdate As String = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFSTARTDATE", "", "String"))
        hdncutofenddate.Value = cutoenddate
        hdninvoicedate.Value = invoicedate
        invoicedateTxt.Text = invoicedate
        cutofenddateTxt.Text = cutoenddate
        hdncutofstartdate.Value = cutostartdate
        cutofstartdateTxt.Text = cutostartdate
    End Sub


#End Region




End Class

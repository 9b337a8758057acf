' Handlers for the time and expense filter page: grid sorting, paging and rows-per-page changes,
' plus bulk updates to the slips the user has ticked. Each update handler first calls
' fnGetCheckedTEList, then builds an UpdateParamValue and a status filter or full UPDATE statement
' and passes them to gf_Update, then reloads the grid from page 0 with fp_FillGrid. Sort order and
' page size are saved per user through gf_WriteSettings; fp_getGridSortOrder reads the sort back.
' Dialogs for billing and project changes are opened client-side by startup scripts calling
' lf_showDialog.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.mdlGlobalFunctions
Imports ArchiOffice.mdlData
Imports ArchiOffice.Time_Expense
Imports ArchiOffice.Time_Expense.UpdateType
Imports System.Drawing
Imports System.Data.SqlClient

Partial Public Class TEFilter
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Works out the new ORDER BY text, marks the sorted column's header, saves the choice for the
    ''' current user and reloads the grid.
    ''' </summary>
    Private Sub gridTimeExpense_Sorting(ByVal sender As Object,
       ByVal e As GridViewSortEventArgs) Handles gridTimeExpense.Sorting
        ' The sort order changes, so any optimized loading state is cleared before the grid is
        ' rebuilt.
        ResetOptimizedGridLoading()

        ' First pass: clicking the column sorted last flips between ASC and DESC; clicking a new
        ' column starts at DESC.
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If


        'Display the image of the column sorted in the header
        Dim ls_sortOrder As String, lKey As String, lValue As String
        ' Second pass, from column 1 onward: the sorted column's header CSS class picks the final
        ' OrderBy, so it overrides the first pass. A header at gridHeaderNoSort or
        ' gridHeaderSortASC becomes DESC, and one at gridHeaderSortDESC becomes ASC. Every other
        ' sortable column is reset to gridHeaderNoSort.
        For i = 1 To (gridTimeExpense.Columns.Count - 1)
            If gridTimeExpense.Columns(i).SortExpression <> "" Then
                'keep current Sort Order FOR SORTED COLUMN or set it to DESC if clicked on Sort
                If e.SortExpression = gridTimeExpense.Columns(i).SortExpression Then
                    ' Example: column 3 sorted by project_name shows gridHeaderNoSort, so it
                    ' becomes gridHeaderSortDESC and OrderBy becomes "project_name DESC"; the next
                    ' click finds DESC and switches to ASC.
                    If gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_sortOrder = CStr(i) & "|" & "gridHeaderSortDESC"

                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    Else
                        If gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            ls_sortOrder = CStr(i) & "|" & "gridHeaderSortDESC"

                            Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                        Else
                            If gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                                gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                                ls_sortOrder = CStr(i) & "|" & "gridHeaderSortASC"

                                Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                            Else
                                gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                            End If
                        End If
                    End If
                Else
                    gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' The setting is stored per user under "TEFilterSortOrder|" plus the user id.
        lKey = "TEFilterSortOrder|" & Session("gs_user_Id").ToString
        ' Stored as "columnIndex|cssClass|orderBy", for example "3|gridHeaderSortDESC|project_name
        ' DESC"; fp_getGridSortOrder splits this on "|" and reads parts 0, 1 and 2.
        lValue = ls_sortOrder & "|" & Me.ViewState("OrderBy")


        gf_WriteSettings("", lKey, lValue)


        ' The grid is only refilled here when no data source is held in ViewState, and it stays on
        ' the page index saved by Page_Changed.
        If Me.ViewState("griddatasource") Is Nothing Then
            fp_FillGrid(Me.ViewState("pageIndex"))
        End If

    End Sub

    ''' <summary>
    ''' Prepares the mark-as-billed dialog. The invoice list comes from the project in hdnProjectID,
    ''' and a value that is not a GUID throws, so the dialog is not shown.
    ''' </summary>
    Protected Sub lnkBill_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkBill.Click
        Try
            fnGetCheckedTEList()
            ddlInvoices.DataSource = gf_GetProjectInvoicesForTEUpdate(Guid.Parse(hdnProjectID.Value))
            ddlInvoices.DataTextField = "InvoiceDtl"
            ddlInvoices.DataValueField = "Invoice_id"
            ddlInvoices.DataBind()

            ' With no finalized invoice, only a message and an "Okay" button remain, so the user
            ' can close the dialog but cannot bill.
            If ddlInvoices.Items.Count = 0 Then
                lbInvoiceMsg.Text = "The list of slip(s) cannot be marked as billed because the selected project has no finalized invoice."
                ddlInvoices.Visible = False
                btnMarkBilled.Visible = False
                btnCancelBilled.Text = "Okay"
            Else
                ddlInvoices.Visible = True
                btnMarkBilled.Visible = True
                btnCancelBilled.Text = "Cancel"
            End If


            ' The startup script opens the divbilled dialog once the page has loaded in the
            ' browser.
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>lf_showDialog('divbilled');</script>")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the selected invoice id parses as a GUID; it is stored in UpdateParam.NewID.
    ''' </summary>
    Protected Sub btnMarkBilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMarkBilled.Click
        Try
            Dim UpdateParam As New UpdateParamValue
            If Guid.TryParse(ddlInvoices.SelectedValue, UpdateParam.NewID) Then

                fnGetCheckedTEList()

                ' The invoice number is looked up for the chosen invoice and becomes the new value
                ' written to the slips.
                UpdateParam.NewValue = gf_ExecuteQueryScalar("select Invoice_Number from invoice where invoice_id='" + ddlInvoices.SelectedValue.Trim + "'", Session("cnGlobal"))

                ' Only slips whose completion image contains SLIP_COMPLETE, APPROVED or DRAFT are
                ' billed.
                gf_Update(Me, BILL, UpdateParam, " (upper(completion_image) like '%SLIP_COMPLETE%' or upper(completion_image) like '%APPROVED%'  or upper(completion_image) like '%DRAFT%')", False)

                fp_FillGrid(0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the project list, collects the checked slips and opens the change-project dialog.
    ''' </summary>
    Protected Sub lnkProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProject.Click
        Try
            ddlProject.DataSource = gf_GetProjectForTEUpdate()
            ddlProject.DataTextField = "project_name"
            ddlProject.DataValueField = "project_id"
            ddlProject.DataBind()

            fnGetCheckedTEList()

            ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>lf_showDialog('divChangeProject');</script>")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the chosen charge status to checked slips whose completion image matches COMPLETE,
    ''' HOLD or APPROVED.
    ''' </summary>
    Protected Sub btnUpdateUpdateChrgStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateUpdateChrgStatus.Click
        Try
            Dim UpdateParam As New UpdateParamValue

            UpdateParam.NewValue = ddlchargestatus.SelectedValue
            fnGetCheckedTEList()
            gf_Update(Me, CHARGESTATUS, UpdateParam, " (upper(completion_image) like '%COMPLETE%' or upper(completion_image) like '%HOLD%' or upper(completion_image) like '%APPROVED%'  or upper(completion_image) like '%charge%' ) ", False)
            fp_FillGrid(0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets a new cost rate on checked slips, limited by the user's cost-edit rights.
    ''' </summary>
    Protected Sub btnUpdateCoseRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateCoseRate.Click
        Try
            Dim UpdateParam As New UpdateParamValue
            Dim cr As String = txtCostRate.Text
            Dim dCr As Decimal = Nothing
            Dim sqlCmd As String

            ' The text is parsed in the current culture and then written in invariant culture, so
            ' the SQL always uses "." as the decimal point; "12,5" under a comma culture becomes
            ' 12.5.
            If Decimal.TryParse(cr, dCr) Then
                UpdateParam.NewValue = txtCostRate.Text
                Dim sCr As String = dCr.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sqlCmd = "Update Time_Expense set Cost_Rate=" + sCr + " Where 1=1 "

                ' Both rights allow every slip, time cost alone only slip_type_id=1, expense cost
                ' alone only slip_type_id=2, and neither right leaves without any update.
                If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_time_cost") AndAlso Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_expense_cost") Then
                    sqlCmd = "Update Time_Expense set Cost_Rate=" + sCr + " Where 1=1 "
                ElseIf Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_time_cost") Then
                    sqlCmd = "Update Time_Expense set Cost_Rate=" + sCr + " Where slip_type_id=1 "
                ElseIf Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_expense_cost") Then
                    sqlCmd = "Update Time_Expense set Cost_Rate=" + sCr + " Where slip_type_id=2 "
                Else
                    Return
                End If

                fnGetCheckedTEList()
                ' True marks sqlCmd as a full UPDATE statement rather than a status filter.
                gf_Update(Me, COSTRATE, UpdateParam, sqlCmd, True)

                fp_FillGrid(0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Changes phase, job code or both on checked slips, depending on the option in hdnoptionChose.
    ''' </summary>
    Protected Sub btnUpdatePhJb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdatePhJb.Click
        Try
            Dim oType As String = hdnoptionChose.Value
            If String.IsNullOrEmpty(oType) Then
                Return
            End If

            fnGetCheckedTEList()

            Dim UpdateParam As New UpdateParamValue, sWhere As String, newjbID As String
            sWhere = " (upper(completion_image) not like '%BILLED%' or upper(completion_image) not like '%DRAFT%' ) "

            ' A job code value containing "|." keeps only the part before the first "|"; "abc|.x"
            ' gives "abc".
            newjbID = If(newJobCode.Value.Contains("|."), newJobCode.Value.Split("|"c)(0), newJobCode.Value)

            ' Option "0" needs both ids to parse as GUIDs, "1" only the phase id and "2" only the
            ' job code id. A failed parse sets "-1", so no update runs.
            If oType = "0" Then
                UpdateParam.NewPhaseName = txtPhase.Text
                UpdateParam.NewJobCodeName = txtjobCode.Text
                If Guid.TryParse(newPhaseID.Value, UpdateParam.NewPhaseID) AndAlso
                                Guid.TryParse(newjbID, UpdateParam.NewJobCodeID) Then
                    gf_Update(Me, BOTHPHJB, UpdateParam, sWhere, False)
                Else
                    oType = "-1"
                End If
            ElseIf oType = "1" Then
                If Guid.TryParse(newPhaseID.Value, UpdateParam.NewPhaseID) Then
                    UpdateParam.NewPhaseName = txtPhase.Text
                    gf_Update(Me, PHASE, UpdateParam, sWhere, False)
                Else
                    oType = "-1"
                End If
            ElseIf oType = "2" Then
                UpdateParam.NewJobCodeName = txtjobCode.Text
                If Guid.TryParse(newjbID, UpdateParam.NewJobCodeID) Then
                    gf_Update(Me, JOBCODE, UpdateParam, sWhere, False)
                Else
                    oType = "-1"
                End If
            End If

            ' The grid is reloaded only after an update was attempted; any other option value
            ' leaves it as it is.
            If oType = "0" OrElse oType = "1" OrElse oType = "2" Then
                fp_FillGrid(0)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves checked slips to another project, but only when a project is selected and it differs
    ''' from the one in hdnProjectID.
    ''' </summary>
    Protected Sub btnUpdateProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateProject.Click
        Try
            If Not String.IsNullOrEmpty(ddlProject.SelectedValue) Then
                If hdnProjectID.Value <> ddlProject.SelectedValue Then
                    Dim UpdateParam As New UpdateParamValue
                    UpdateParam.NewProjectID = Guid.Parse(ddlProject.SelectedValue)

                    fnGetCheckedTEList()

                    gf_Update(Me, UpdateType.PROJECT, UpdateParam, "", False)

                    fp_FillGrid(0)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One handler for many bulk-update links: the clicked link's ID picks the update type and the
    ''' filter or full UPDATE statement passed to gf_Update.
    ''' </summary>
    Private Sub lnkUpdte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUnBill.Click, lnkApprove.Click, lnkUnApprove.Click,
            lnkBillRate.Click, lnkCostRate.Click, lnkChrgStatus.Click, lnkReimb.Click, lnkNonReimb.Click,
            lnkEmpReimb.Click, lnkEmpNonReimb.Click, lnkEmpPaidOut.Click, lnkEmpNotPaidOut.Click,
            lnkApplyMarkUP.Click, lnkRemoveMarkUp.Click
        Dim UpdType As UpdateType
        Try
            Dim ctl As LinkButton = DirectCast(sender, LinkButton)
            Dim sWhere As String = ""
            Dim direct_call As Boolean = False


            sWhere = " (upper(completion_image)  like '%COMPLETE%' or upper(completion_image)  like '%APPROVED%' or upper(completion_image)  like '%HOLD%'  or upper(completion_image)  like '%NOCHARGE%'  EMP_RMB_PAIDOUT )  "
            fnGetCheckedTEList()

            ' A sender with no matching Case, such as lnkCostRate, keeps the default UpdateType
            ' value and the default filter.
            Select Case ctl.ID
                Case "lnkUnBill"
                    UpdType = UNBILL
                    sWhere = " upper(completion_image) like '%BILLED%'"
                Case "lnkApprove"
                    UpdType = APPROVE
                    sWhere = " (upper(completion_image) like '%SLIP_COMPLETE%' or upper(completion_image)  like '%SLIP_NOCHARGE%') "

                Case "lnkUnApprove"
                    UpdType = Time_Expense.UpdateType.UNAPPROVE
                    sWhere = " upper(completion_image) like '%SLIP_APPROVED%'"
                Case "lnkBillRate"
                    UpdType = BILLRATE
                Case "lnkChrgStatus"
                    UpdType = Time_Expense.UpdateType.CHARGESTATUS
                Case "lnkReimb"
                    UpdType = Time_Expense.UpdateType.REIMBURSABLE
                    ' For reimbursable and markup changes, APPROVED is swapped for SLIP_NOCHARGE.
                    ' The filter is then wrapped in a full UPDATE on expense slips
                    ' (slip_type_id=2), which is why direct_call is True.
                    sWhere = sWhere.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    sWhere = "Update Time_Expense set flag_reimbursable=0 Where slip_type_id=2 and " + sWhere
                    direct_call = True
                Case "lnkNonReimb"
                    UpdType = Time_Expense.UpdateType.NONREIMBURSABLE
                    sWhere = sWhere.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    sWhere = "Update Time_Expense set flag_reimbursable=1 Where slip_type_id=2 and " + sWhere
                    direct_call = True
                Case "lnkEmpReimb"
                    UpdType = Time_Expense.UpdateType.EMP_REIMBURSABLE
                    sWhere = sWhere.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    sWhere = "Update Time_Expense set flag_employee_reimbursable=1 Where slip_type_id=2 and " + sWhere
                    direct_call = True
                Case "lnkEmpNonReimb"
                    UpdType = Time_Expense.UpdateType.EMP_NONRREIMBURSABLE
                    sWhere = sWhere.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    sWhere = "Update Time_Expense set flag_employee_reimbursable=0 Where slip_type_id=2 and " + sWhere
                    direct_call = True
                Case "lnkEmpPaidOut"
                    UpdType = Time_Expense.UpdateType.EMP_PAIDOUT
                    sWhere = sWhere.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%' or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    ' Only slips already marked employee reimbursable can be marked as paid out.
                    sWhere = "Update Time_Expense set flag_employee_paid_out=1 Where slip_type_id=2 and flag_employee_reimbursable=1 and " + sWhere
                    direct_call = True
                Case "lnkEmpNotPaidOut"
                    UpdType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    sWhere = sWhere.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%NO_CHARGE%' ")
                    sWhere = "Update Time_Expense set flag_employee_paid_out=0 Where slip_type_id=2 and " + sWhere
                    direct_call = True
                Case "lnkApplyMarkUP"
                    UpdType = Time_Expense.UpdateType.APPLYMARKUP
                    UpdType = EMP_NOTPAIDOUT
                    sWhere = sWhere.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    sWhere = "Update Time_Expense set flag_markup=1 Where slip_type_id=2 and " + sWhere
                    direct_call = True
                Case "lnkRemoveMarkUp"
                    UpdType = Time_Expense.UpdateType.REMOVEMARKUP
                    UpdType = EMP_NOTPAIDOUT
                    sWhere = sWhere.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    sWhere = "Update Time_Expense set flag_markup=0 Where slip_type_id=2 and " + sWhere
                    direct_call = True

            End Select
            sWhere = sWhere.Replace("EMP_RMB_PAIDOUT", "")

            gf_Update(Me, UpdType, Nothing, sWhere, direct_call)
            fp_FillGrid(0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the chosen rows per page for this user and reloads the grid from page 0.
    ''' </summary>
    Protected Sub ddlrowsno_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlrowsno.SelectedIndexChanged
        Dim ss_key, ss_value As String

        ResetOptimizedGridLoading()
        ' The key is the declaring class name, the grid ID and the user id joined by "_", for
        ' example "TEFilter_gridTimeExpense_" plus the user id.
        ss_key = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "_" + gridTimeExpense.ID + "_" & Session("gs_user_Id")
        ss_value = ddlrowsno.SelectedItem.Text
        gf_WriteSettings("", ss_key, ss_value)

        fp_FillGrid(0)
    End Sub


    ''' <summary>
    ''' Restores the saved sort, defaulting to project_name when no setting exists. The value uses
    ''' the "columnIndex|cssClass|orderBy" format written by the sorting handler.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim tmp As String
            Dim sKey As String = ""
            Dim lKey As String = "TEFilterSortOrder|" + Session("gs_user_Id")

            tmp = gf_GetSettings(sKey, lKey, "", "String")

            If tmp = "" Then
                Me.ViewState("OrderBy") = "project_name"
            Else
                ' OrderBy is set before the column index is parsed, so a bad index still keeps the
                ' saved order.
                Me.ViewState("OrderBy") = tmp.Split("|"c)(2)

                Dim ColumnIndex As Integer = tmp.Split("|"c)(0)
                gridTimeExpense.Columns(ColumnIndex).HeaderStyle.CssClass = tmp.Split("|"c)(1)

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pager link handler. CommandArgument holds "pageIndex:originalIndex"; "2:5" shows page 2 and
    ''' sets iOriginalIndex to 5.
    ''' </summary>
    Protected Sub Page_Changed(sender As Object, e As EventArgs)
        Dim ctl As LinkButton = DirectCast(sender, LinkButton)
        Dim pageIndex As Integer = Integer.Parse(sender.CommandArgument.ToString().Split(":"c)(0))
        iOriginalIndex = Integer.Parse(sender.CommandArgument.ToString().Split(":"c)(1))


        ' The page index is kept in ViewState so a later sort reloads the same page.
        Me.ViewState("pageIndex") = pageIndex
        fp_FillGrid(pageIndex)
    End Sub


    ''' <summary>
    ''' Fills the phase filter with distinct names of phases that have time entries, optionally for
    ''' one project. Names serve as both text and value.
    ''' </summary>
    Private Sub fp_FillProjectPhase(Optional ByVal pProjectID As String = "")
        Try
            Dim tb As New DataTable
            Dim sSQLCmd As String
            Dim item As New System.Web.UI.WebControls.ListItem("", "")

            sSQLCmd = "SELECT DISTINCT  P.phase_name FROM project_phase P INNER JOIN time_expense T ON P.project_phase_id = T.phase_id "
            If pProjectID <> "" Then
                ' Single quotes in the project id are doubled before being placed in the SQL text.
                sSQLCmd = sSQLCmd & "WHERE P.project_id = '" & pProjectID.Replace("'", "''") & "'"
            End If
            sSQLCmd = sSQLCmd & " ORDER BY P.phase_name"

            tb = TypeHelper.gf_GetDataTable(sSQLCmd)
            ddProjectPhase.DataSource = tb
            ddProjectPhase.DataTextField = "phase_name"
            ddProjectPhase.DataValueField = "phase_name"
            ddProjectPhase.DataBind()
            ' The blank item goes in after binding so that it is the first choice.
            ddProjectPhase.Items.Insert(0, item)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the job code filter with distinct names of job codes used by any time entry, for all
    ''' projects, with a blank first item.
    ''' </summary>
    Private Sub fp_FillProjectJobCode()
        Try
            Dim tb As New DataTable
            Dim item As New System.Web.UI.WebControls.ListItem("", "")
            tb = TypeHelper.gf_GetDataTable("SELECT DISTINCT PJ.job_code_name FROM project_job_code PJ INNER JOIN time_expense T ON PJ.project_job_code_id = T.job_code_id  ORDER BY PJ.job_code_name")

            ddProjectJobcode.DataSource = tb
            ddProjectJobcode.DataTextField = "job_code_name"
            ddProjectJobcode.DataValueField = "job_code_name"
            ddProjectJobcode.DataBind()

            ddProjectJobcode.Items.Insert(0, item)
        Catch ex As Exception
        End Try

    End Sub

End Class

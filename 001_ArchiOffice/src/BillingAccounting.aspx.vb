' Lists, edits, adds and deletes the current client's expense-type account codes in a DataGrid.
' Page_Load ends the response when the session does not match, and on first load binds the grid
' through fp_fillExpenseGrid, which every other handler also calls after it changes data. Each
' editable cell gets a client handler meant to flag its row, and lnkSave_Click writes back only
' rows whose hidden field reads "RowChanged". btnAddRecord_Click first saves pending edits, then
' inserts a blank record and rebinds. During that bind, ItemDataBound turns lsAddedRecord into the
' new row's index so the row can be selected and focused.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class BillingAccounting
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the new record's GUID text before the rebind; ItemDataBound replaces it with the
    ''' matching row's ItemIndex. A new page instance serves each request, so the value does not
    ''' carry across postbacks.
    ''' </summary>
    Dim lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the ID stored in the session differs from the current SessionID, Response.End stops
        ' the request, so nothing below runs.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            'page-specific code
            hdnDecimalSeparator.Value = AOCulture.gf_getDecimalSeparator()
            ' Binding happens only on first load. On postback the grid comes back from view state,
            ' so edited text and hdnRowChanged values are still there when lnkSave_Click reads
            ' them.
            fp_fillExpenseGrid()

            'Make the date format and currency sybmol/sepeator hidden variables available to javascript
            Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)


        End If


        If Not Page.IsPostBack Then
            Call AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances,
                "Billing:BillingAccounting", "")
        End If
    End Sub

    Private Sub BillingAccounting_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridExpense_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridExpense.DeleteCommand

        Dim lobj_xp As account_code = New account_code

        ' Cells(0) holds account_code_id, the first column of the query, so it parses as a Guid.
        lobj_xp.Delete(Guid.Parse(e.Item.Cells(0).Text))

        Call fp_fillExpenseGrid()

    End Sub


    ''' <summary>
    ''' Passing pFromCode True makes the save skip its own rebind and success message, because this
    ''' handler rebinds after the insert.
    ''' </summary>
    Private Sub btnAddRecord_Click(sender As Object, e As ImageClickEventArgs) Handles btnAddRecord.Click

        'save current grid
        Call lnkSave_Click(lnkSave, New System.EventArgs, True)

        'if the current grid has unsaved data, so save
        'create new record now
        Dim lobj_xp As account_code = New account_code
        lobj_xp.account_code_id = Guid.NewGuid
        lobj_xp.name = ""             'name
        lobj_xp.code = ""     'code
        lobj_xp.default_amount = 0.00             'default_amount
        lobj_xp.cost_rate = 0.0            'cost_rate
        lobj_xp.default_quantity = 0         'default_quantity
        lobj_xp.emp_reimbursable = 0
        lobj_xp.mark_up = 0
        lobj_xp.account_type = "expense"
        ' The client id from the session ties the new record to the same filter that
        ' fp_fillExpenseGrid uses.
        lobj_xp.ol_client_id = CType(Session("gs_ol_client"), Integer)

        lobj_xp.Insert()
        lsAddedRecord = lobj_xp.account_code_id.ToString

        Call fp_fillExpenseGrid()


        If gridExpense.Items.Count > 0 Then
            ' If ItemDataBound found the new GUID, lsAddedRecord is now a numeric index such as
            ' "2", and SelectedIndex becomes 2. If not, the GUID text is not numeric, so row 0 is
            ' selected.
            gridExpense.SelectedIndex = CInt(If(IsNumeric(lsAddedRecord), lsAddedRecord, 0))
            gridExpense.SelectedItem.FindControl("txtname").Focus()
        End If
        ' Cleared so that a later bind in this request cannot match a stale GUID.
        lsAddedRecord = ""

    End Sub

    Private Sub gridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            Dim llngCtr As Integer
            Dim lsToolTip As String

            For llngCtr = 0 To gridExpense.Columns.Count - 1
                ' Column 4 gets a fixed tooltip instead of one built from its header text.
                If llngCtr = 4 Then
                    lsToolTip = "Sort by Employee Reimbursable"
                Else
                    lsToolTip = "Sort by " & gridExpense.Columns(llngCtr).HeaderText
                End If
                e.Item.Cells(llngCtr).ToolTip = lsToolTip
            Next
        End If
        ' Only data rows contain the edit controls; header and footer rows are skipped here.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' lnkSave_Click updates only rows whose hdnRowChanged reads "RowChanged". Every
            ' editable control gets the same client handler, so any edit can mark its row.
            DirectCast(e.Item.FindControl("txtname"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            DirectCast(e.Item.FindControl("txtPrice"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            DirectCast(e.Item.FindControl("txtCostRate"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            DirectCast(e.Item.FindControl("txtQuantity"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            DirectCast(e.Item.FindControl("chkEmpReimb"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            DirectCast(e.Item.FindControl("chkMarkup"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

            ' Matches the stored GUID against the row's id text. The Integer ItemIndex is stored
            ' back into the String field, which is what makes IsNumeric true in
            ' btnAddRecord_Click.
            If (lsAddedRecord <> "") AndAlso (lsAddedRecord = e.Item.Cells(0).Text) Then
                lsAddedRecord = e.Item.ItemIndex
            End If

            ' Cells(10) holds IsUsed. A DataGrid renders a null value as "&nbsp;", so an empty
            ' cell means no time_expense row uses this code and deletion is allowed.
            If e.Item.Cells(10).Text = "" OrElse e.Item.Cells(10).Text = "&nbsp;" Then
                ' The client confirm or alert decides whether the delete postback happens at all;
                ' returning false cancels the click.
                DirectCast(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick",
                    "return confirm('Are you sure you want to delete this item?');")
            Else
                DirectCast(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick",
                    "alert('The item is in use and therefore cannot be deleted.'); return false;")
            End If

        End If
    End Sub

    Public Sub fp_fillExpenseGrid()

        ' The LEFT JOIN brings in distinct account_code_ids from this client's time_expense rows,
        ' so IsUsed is null only for unused codes. ISNULL turns null flags into 0 for the
        ' checkboxes. CInt makes sure only an integer is concatenated into the SQL.
        Dim sql As String = "SELECT account_code_id, name, code, default_amount, default_quantity, " &
            "ISNULL(mark_up,0) AS mark_up, ISNULL(emp_reimbursable,0) AS emp_reimbursable, cost_rate" &
            ", TE.acid AS IsUsed" &
            " FROM account_code" &
            " LEFT JOIN (SELECT DISTINCT account_code_id acid FROM time_expense WHERE ol_client_id = " & CInt(Session("gs_ol_client")) & ") TE ON account_code_id = TE.acid" &
            " WHERE account_type = 'expense'" &
            " AND ol_client_id = " & CInt(Session("gs_ol_client")) &
            " order by name ASC;"

        Dim lobjData As DataTable

        ' Runs on the connection stored in the session under "cnGlobal".
        lobjData = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

        gridExpense.DataSource = lobjData
        gridExpense.DataBind()

    End Sub

    Private Sub gridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridExpense.SortCommand

        ' The grid is reloaded first because DataSource is not kept across postbacks, and the sort
        ' below needs a DataTable.
        fp_fillExpenseGrid() 'REFRESH THE GRID

        'Check to see if the sort direction has been set
        If Not ViewState.Item("sSortDir") Is Nothing AndAlso ViewState.Item("sSortDir").ToString = "Asc" Then
            ViewState.Item("sSortDir") = "Desc"
        Else
            'There is no pre-existing sort direction
            ViewState.Item("sSortDir") = "Asc"
        End If

        Dim dt As DataTable = TryCast(gridExpense.DataSource, DataTable)
        If dt IsNot Nothing Then
            'Sort the data
            Dim dv As New DataView(dt)
            ' For example, the expression becomes "name Desc".
            dv.Sort = e.SortExpression & " " & ViewState.Item("sSortDir").ToString
            gridExpense.DataSource = dv
            gridExpense.DataBind()
        End If


    End Sub
    ''' <summary>
    ''' pFromCode is True only when btnAddRecord_Click calls this method; then both the rebind and
    ''' the message are suppressed.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click

        Dim llngCtr As Integer
        Dim lobjData As account_code
        Dim lobjHdnField As HiddenField

        If gridExpense.Visible Then

            For llngCtr = 0 To gridExpense.Items.Count - 1
                lobjHdnField = DirectCast(gridExpense.Items(llngCtr).FindControl("hdnRowChanged"), HiddenField)
                If lobjHdnField.Value = "RowChanged" Then
                    'The row has been modified, so now update
                    lobjHdnField.Value = ""
                    ' one a row: a field left empty keeps the row's stored value, not the last row's
                    lobjData = New account_code

                    lobjData.name = DirectCast(gridExpense.Items(llngCtr).FindControl("txtName"), TextBox).Text
                    If Not String.IsNullOrEmpty(DirectCast(gridExpense.Items(llngCtr).FindControl("txtPrice"), TextBox).Text) Then
                        lobjData.default_amount = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(DirectCast(gridExpense.Items(llngCtr).FindControl("txtPrice"), TextBox).Text))
                    End If

                    If Not String.IsNullOrEmpty(DirectCast(gridExpense.Items(llngCtr).FindControl("txtCostRate"), TextBox).Text) Then
                        lobjData.cost_rate = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(DirectCast(gridExpense.Items(llngCtr).FindControl("txtCostRate"), TextBox).Text))
                    Else
                        ' An empty cost rate is written explicitly as 0, unlike an empty price or
                        ' quantity, which leave the field unset.
                        lobjData.cost_rate = 0.0
                    End If

                    ' Non-numeric quantity text is skipped. CInt rounds half to even, so "2.5"
                    ' becomes 2.
                    If IsNumeric(DirectCast(gridExpense.Items(llngCtr).FindControl("txtQuantity"), TextBox).Text) Then
                        lobjData.default_quantity = CInt(DirectCast(gridExpense.Items(llngCtr).FindControl("txtQuantity"), TextBox).Text)
                    End If
                    ' CInt(True) is -1 in VB, so Math.Abs stores 1 for checked and 0 for
                    ' unchecked.
                    lobjData.emp_reimbursable = Math.Abs(CInt(DirectCast(gridExpense.Items(llngCtr).FindControl("chkEmpReimb"), CheckBox).Checked))
                    lobjData.mark_up = Math.Abs(CInt(DirectCast(gridExpense.Items(llngCtr).FindControl("chkMarkup"), CheckBox).Checked))

                    ' Each changed row is written by its own Update call, keyed by the Guid in
                    ' Cells(0).
                    lobjData.Update(Guid.Parse(gridExpense.Items(llngCtr).Cells(0).Text))

                End If
            Next

            'now refresh the grid
            If Not pFromCode Then fp_fillExpenseGrid()

        End If

        ' The confirmation runs only for user-clicked saves. GetType(ContactEdit) serves only as
        ' the registration key type.
        If Not pFromCode Then
            'then display the update add message so user feels secured
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message",
                                                "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If

    End Sub


End Class

' Lets users maintain the entries of one value list at a time (descriptions and, for CSI codes,
' codes) in an editable DataGrid, with the list chosen in ddList and, for CSI codes, a 1995 or
' 2004 format. Every change runs through bindGrid, which works out the list id with
' fp_GetSelectedIndex and orders rows by ViewState("orderby"). Edits are not saved per keystroke:
' an onchange hook marks a row, and lnkSave_Click writes back only the marked rows along with the
' CSI format preference. Adding a row saves pending edits first, inserts a blank entry, rebinds
' and then selects that entry through the lsAddedRecord field.
Imports System.Data.SqlClient

Public Class ProjectSubmittals
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the new row's id as text after an insert; gridSubmittals_ItemDataBound replaces it
    ''' with that row's item index when the row is bound, and btnAddRecord_Click reads it back and
    ''' then clears it.
    ''' </summary>
    Dim lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored ID and the current session id ends the response here, so
        ' nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The default sort and the CSI format radio buttons are set only on first load; later
        ' requests keep them from ViewState and the controls' own state.
        If Not IsPostBack Then
            ViewState("orderby") = "description ASC"
            fp_SetOption()
            bindGrid()
        End If
    End Sub

    Private Sub ProjectRoles_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub

    Private Sub gridSubmittals_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridSubmittals.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.SelectedItem Then
            ' These hooks run fpSetRowChangedState when a cell is edited; lnkSave_Click saves only
            ' rows whose hdnRowChanged holds "RowChanged".
            DirectCast(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            DirectCast(e.Item.FindControl("txtCode"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")

            ' Cells(0) holds the vl_values_id text, so the row just inserted is recognised by id
            ' and lsAddedRecord becomes its item index, e.g. "3" if it is the fourth item on the
            ' page.
            If (lsAddedRecord & "") <> "" Then
                If lsAddedRecord = e.Item.Cells(0).Text Then
                    lsAddedRecord = e.Item.ItemIndex
                End If
            End If
        End If
    End Sub
    Private Sub btnAddRecord_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Saves pending edits first without rebinding or showing the message (pFromCode True), so
        ' typed changes are not lost when the grid is rebound below.
        lnkSave_Click(lnkSave, New EventArgs, True)
        Dim lo_values As New value_lists_values

        With lo_values
            .vl_values_id = Guid.NewGuid
            .sort_order = 0
            .description = ""
            .code = ""
            .ol_client_id = Session("gs_ol_client")
            .vl_id = fp_GetSelectedIndex()
            .Insert_value_lists_values()
            lsAddedRecord = .vl_values_id.ToString()
        End With

        bindGrid()
        If gridSubmittals.Items.Count > 0 Then
            ' If the new row was bound, lsAddedRecord is now numeric and that row is selected; if
            ' it was not found it is still a GUID string, and selection falls back to the first
            ' row.
            gridSubmittals.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            gridSubmittals.SelectedItem.FindControl("txtDescription").Focus()
        End If
        lsAddedRecord = ""
    End Sub

    Private Sub gridSubmittals_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridSubmittals.DeleteCommand
        Dim lo_values As New value_lists_values

        With lo_values
            ' Parses the row id from the first cell, which must contain a valid GUID text or
            ' Guid.Parse throws.
            .Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        End With

        bindGrid()
    End Sub
    Private Sub gridSubmittals_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridSubmittals.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub ddList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddList.SelectedIndexChanged
        ' Paging is turned on only for the CSI Codes list; the other lists show all rows on one
        ' page.
        gridSubmittals.AllowPaging = False
        If ddList.SelectedItem.Text = "CSI Codes" Then
            gridSubmittals.Columns(2).HeaderText = "Description"
            gridSubmittals.Columns(1).Visible = True
            gridSubmittals.AllowPaging = True
        End If

        If ddList.SelectedItem.Text = "Submittal Status" Then
            gridSubmittals.Columns(2).HeaderText = "Status"
            gridSubmittals.Columns(1).Visible = False
        End If

        If ddList.SelectedItem.Text = "Submittal Types" Then
            gridSubmittals.Columns(2).HeaderText = "Type"
            gridSubmittals.Columns(1).Visible = False
        End If

        If ddList.SelectedItem.Text = "Submitted By" Then
            gridSubmittals.Columns(2).HeaderText = "By"
            gridSubmittals.Columns(1).Visible = False
        End If

        ' Value 13 is the CSI list (see fp_GetSelectedIndex); reloading the saved format here
        ' makes the rebind use list 13 or 26 to match the stored preference.
        If ddList.SelectedItem.Value = 13 Then
            pnlCSI.Visible = True
            fp_SetOption()
        Else
            pnlCSI.Visible = False
        End If


        bindGrid()


    End Sub

    ''' <summary>
    ''' Changing the radio pair raises CheckedChanged on both buttons; only the one that became
    ''' checked rebinds, so the grid is bound once.
    ''' </summary>
    Private Sub opt2004_CheckedChanged(sender As Object, e As EventArgs) Handles opt2004.CheckedChanged
        If opt2004.Checked = True Then
            bindGrid()
        End If
    End Sub

    Private Sub opt1995_CheckedChanged(sender As Object, e As EventArgs) Handles opt1995.CheckedChanged
        If opt1995.Checked = True Then
            bindGrid()
        End If
    End Sub


    Private Sub gridSubmittals_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridSubmittals.PageIndexChanged
        gridSubmittals.CurrentPageIndex = e.NewPageIndex
        ' Passing True keeps the new page index, which bindGrid would otherwise reset to 0.
        bindGrid(True)
    End Sub

    Protected Sub bindGrid(Optional ByVal pPageIndexChanged As Boolean = False)
        Dim sqlQuery As String = ""
        Dim ldt_Table As DataTable
        Dim li_SelectedIndex As Integer

        li_SelectedIndex = fp_GetSelectedIndex()

        ' The ORDER BY text comes from ViewState("orderby"), which Page_Load or fp_Sort sets, for
        ' example "description ASC".
        sqlQuery = "Select [vl_values_id], [description], code FROM " & _
                    "[value_lists_values] " & _
                    "WHERE vl_id= " & li_SelectedIndex & " ORDER BY " & ViewState("orderby") & ";"

        gf_ExecuteQueryScalar("SELECT COUNT(*) FROM [value_lists_values] WHERE vl_id= " & li_SelectedIndex & ";", _
                                    HttpContext.Current.Session("cnGlobal"))

        ' Column 1 is the code column, shown only for CSI Codes.
        If ddList.SelectedItem.Text <> "CSI Codes" Then
            gridSubmittals.Columns(1).Visible = False
        End If

        ldt_Table = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlQuery)
        gridSubmittals.DataSource = ldt_Table

        ' The page index is kept only on a page change with at least 100 rows; e.g. paging through
        ' 150 rows keeps the new page, while 80 rows or any other rebind goes back to page 0.
        If pPageIndexChanged = False Or ldt_Table.Rows.Count < 100 Then
            gridSubmittals.CurrentPageIndex = 0
        End If
        gridSubmittals.DataBind()



    End Sub

    ''' <summary>
    ''' Repeated clicks on one header alternate its order: with "code", the first click gives "code
    ''' ASC", the second "code DESC", the third "code ASC" again.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        'The ViewState("orderby") storage variable is set so the system
        'will know how to sort the records when a user clicks on the grid's
        'header (it's also used by the bindGrid Sub to rebind the grid's data 
        'source). Please see the bindGrid Sub to understand how the 
        'ViewState("orderby") variable is being used.

        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            'if the user clicked on the header of the same column that was 
            'clicked before then look for the previous sort order; if the 
            'previous sort order was ASC then make the new sort order for 
            'that column DESC
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            'they clicked sort on a different column
            ViewState("orderby") = e.SortExpression.ToString & " ASC"
            'Under these condition this ViewState variable is acting as a trigger
            'that will let the sort routine know that the user clicked on a different
            'column so it needs to sort in ascending mode when that happens
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        bindGrid()
    End Sub


    Private Sub fp_SetOption()
        ' It's nice to have a default CSI option set.
        ' Try to get one, and if I don't find one, set the 1995 option
        ' Otherwise set the one that I do find.
        Dim sqlQuery As String = ""
        Dim ls_Option As String = ""

        ' A single quote in the client id is doubled so it stays inside the string literal.
        sqlQuery = "SELECT flag_csi_format FROM preferences WHERE ol_client_id = '" & _
            Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        ls_Option = gf_ExecuteQueryScalar(sqlQuery, HttpContext.Current.Session("cnGlobal"))

        ' No preferences row gives an empty result, which is treated like "0" as the 1995 format;
        ' lnkSave_Click writes 0 for 1995 and 1 for 2004.
        If ls_Option = "" Or ls_Option = "0" Then
            opt1995.Checked = True
            opt2004.Checked = False
        Else
            opt2004.Checked = True
            opt1995.Checked = False
        End If
    End Sub

    Private Function fp_GetSelectedIndex() As Integer
        ' Need to know what the selected table is.
        ' CSI codes are kept in one list per format: 13 for 1995, 26 for 2004.
        Dim li_SelectedIndex As Integer

        ' Example: CSI Codes with 2004 checked gives 26. For any other list, the dropdown value
        ' itself is the vl_id.
        If ddList.SelectedItem.Value = 13 Then
            If opt2004.Checked Then
                li_SelectedIndex = 26
            Else
                li_SelectedIndex = 13
            End If
        Else
            li_SelectedIndex = ddList.SelectedItem.Value
        End If

        Return li_SelectedIndex

    End Function

    Protected Sub btnDefaults_Click(sender As Object, e As EventArgs) Handles btnDefaults.Click
        Dim lo_preferences As New preferences
        Dim ls_Stmt As String
        Dim li_SelectedIndex As Integer

        li_SelectedIndex = fp_GetSelectedIndex()

        ' The current list's values are deleted before gp_LoadSystemDefaults is called with a
        ' filter on the same vl_id, and the rebind then shows what was loaded.
        ls_Stmt = "DELETE FROM value_lists_values WHERE vl_id = '" & li_SelectedIndex & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Stmt)


        lo_preferences.gp_LoadSystemDefaults("value_lists_values", "WHERE vl_id=" & li_SelectedIndex & "")

        bindGrid()
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        Dim lo_preferences As New preferences
        Dim ls_PrimayKey As String = ""
        Dim sqlQuery As String = ""

        ' The CSI format preference is saved together with the row edits, and it is written even
        ' when no row changed.
        If opt1995.Checked = True Then
            lo_preferences.flag_csi_format = 0
        Else
            lo_preferences.flag_csi_format = 1
        End If

        sqlQuery = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        ls_PrimayKey = gf_ExecuteQueryScalar(sqlQuery, HttpContext.Current.Session("cnGlobal"))
        ' With no preferences row for the client, one is inserted with a new GUID key; otherwise
        ' the existing row, found by its pref_id, is updated.
        If ls_PrimayKey = "" Then
            lo_preferences.ol_client_id = CInt(Session("gs_ol_client"))
            lo_preferences.pref_id = Guid.NewGuid
            lo_preferences.Insert_preferences()
        Else
            lo_preferences.Update_preferences(Guid.Parse(ls_PrimayKey))
        End If

        Dim lo_lists As New value_lists_values
        ' One value_lists_values object is reused: description and code are set again before each
        ' update, so no field carries over from a previous row.
        For intLoop = 0 To gridSubmittals.Items.Count - 1
            If DirectCast(gridSubmittals.Items(intLoop).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                ' The change flag is cleared so the row is not written again on a later save
                ' unless it is edited again.
                DirectCast(gridSubmittals.Items(intLoop).FindControl("hdnRowChanged"), HiddenField).Value = ""
                With lo_lists
                    .description = DirectCast(gridSubmittals.Items(intLoop).FindControl("txtDescription"), TextBox).Text
                    .code = DirectCast(gridSubmittals.Items(intLoop).FindControl("txtCode"), TextBox).Text
                    .Update_value_lists_values(Guid.Parse(gridSubmittals.Items(intLoop).Cells(0).Text))
                End With
            End If
        Next
        ' When called from btnAddRecord_Click, rebinding and the message are skipped because that
        ' handler rebinds after its insert.
        If Not pFromCode Then
            bindGrid()
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub

End Class

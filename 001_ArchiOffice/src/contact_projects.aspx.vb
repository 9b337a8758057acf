' Lists the projects linked to the contact held in the session and lets the user filter them by
' category and status, sort them, link another active project to the contact, or unlink one.
' Page_Load checks the session first. On the first request it restores the user's saved sort order
' into view state before binding the grid, because the grid query reads that order, and then it
' fills the dropdowns. Filter, paging, sort, add and delete actions rebuild the grid through
' fp_getprojectdetails, which reads the session contact and client ids plus the current filter and
' sort state. Sort choices are saved per user as "column|css class|order by" and read back on the
' next visit.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Math
Imports System.Management
Imports ArchiOffice.AOCulture
Public Class contact_projects
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lbl_category As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DDcategory As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lbl_projstatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DDproj_status As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lbl_proj As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddprjno As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddprjname As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnknew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmd_addProject As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkcmd_mylist As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkfind As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridproject As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents hdnCanCreatePro As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Scratch query text shared by the query-building methods; each assigns it afresh with =
    ''' before appending, so no earlier query leaks in.
    ''' </summary>
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet
    Dim sql_native As SQLNative
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session is treated as live only when the stored ID matches the current session id;
        ' otherwise the timeout message is written and Response.End stops the request before any
        ' data access.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Registered on every request, postbacks included, so client script always finds these
        ' hidden fields.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then

            ' Position 36 of the session security array grants project creation; client script
            ' reads the result from the hidden field.
            If Session("SecContact")(36).ToString = "1" Then
                hdnCanCreatePro.Value = True
            Else
                hdnCanCreatePro.Value = False
            End If
            'get the project details of particular user and the project specific to client alone
            fp_getGridSortOrder()
            ' fp_getGridSortOrder must run before this call because it sets ViewState("OrderBy"),
            ' which supplies the ORDER BY clause of the grid query.
            fp_getprojectdetails()
            fp_populatefilterdropdowns()
            'Log the project page  View
            gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Projects", Session("Contactid"))
        ElseIf Request.Form(postEventSourceID).Trim = "delete" And Not Request.Form(postEventArgumentID) & "" = String.Empty Then
            ' A postback whose event target is "delete" carries the project id as its argument; an
            ' empty argument is ignored.
            gridproject_DeleteCommand(Request.Form(postEventArgumentID))
        End If

        ' ListItem attributes are not kept in view state, so the Title tooltips showing each full
        ' project name are re-added on every request, and only while a project name is selected.
        If ddprjname.Text IsNot Nothing Then
            If ddprjname.Text <> "" Then
                For Each ddlItem As ListItem In ddprjname.Items
                    ddlItem.Attributes.Add("Title", ddlItem.Text)
                Next
            End If
        End If

    End Sub
    Private Sub fp_getprojectdetails()
        Try
            sql_native = New SQLNative
            ' Because Nothing & "" is empty, the query runs only when a contact id is in session;
            ' otherwise the grid is left unbound.
            If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
                ' Selects the distinct projects linked to the session contact within the session
                ' client; category, status and sort are appended below in that order, so ORDER BY
                ' stays last.
                ls_SQL = " SELECT DISTINCT PJ.project_id,PJ.project_number,PJ.project_name,pj.status," &
                 "PJ.project_type_display as clc_category,PJ.project_leader_id,PJ.principle_id,PJ.clc_project_type_name" &
                 "   from project PJ inner join project_contact pc on pc.project_id = PJ.project_id AND PJ.project_id IN (SELECT DISTINCT(pc.project_id) FROM project_contact pc " & _
                 " WHERE pc.contact_id = '" & Session("ContactId").ToString & "' " & _
                 " AND PJ.ol_client_id =" & Session("gs_ol_client").ToString & ")"

                ' Index 0 is the blank entry inserted by fp_populatefilterdropdowns and means no
                ' filter, so only a real choice adds a condition.
                If DDcategory.SelectedIndex > 0 Then
                    ls_SQL += " AND pj.project_type_display='" & DDcategory.SelectedItem.Text.ToString.Replace("'", "''") & "'"
                End If
                If DDproj_status.SelectedIndex > 0 Then
                    ls_SQL += " AND pj.status ='" & DDproj_status.SelectedItem.Text.ToString.Replace("'", "''") & "'"
                End If
                If Me.ViewState("OrderBy") IsNot Nothing Then
                    ' OrderBy holds a column name with an optional ASC or DESC, such as
                    ' "project_name DESC".
                    ls_SQL += " ORDER BY  " & Me.ViewState("OrderBy") & ""
                End If
                Dim projects As DataTable = sql_native.ExecuteSqlDatatable(ls_SQL)

                gridproject.DataSource = projects
                gridproject.DataBind()
            End If

        Catch ex As HttpException When gridproject.CurrentPageIndex > 0
            ' DataGrid throws when the current page index is past the last page, for example after
            ' unlinking the only row on the last page. With ten rows per page, going from 11 rows
            ' to 10 on page index 1 leaves only page 0, so the index steps back one and the grid
            ' rebinds.
            gridproject.CurrentPageIndex -= 1
            gridproject.DataBind()
        End Try
    End Sub
    Private Sub gridproject_DeleteCommand(ByVal pid As String)
        ' Position 37 of the session security array grants deletion; without it the request
        ' returns silently, matching the client-side message set in gridproject_ItemDataBound.
        If Session("SecContact")(37).ToString <> "1" Then
            Exit Sub
        End If
        Dim proj_contact As New project_contact
        ' Guid.Parse throws on a malformed id, so only a well-formed project id and contact id
        ' reach the delete.
        proj_contact.Delete_project_contact(Guid.Parse(pid), Guid.Parse(Session("ContactId")))
        fp_getprojectdetails()
    End Sub
    Private Sub fp_populatefilterdropdowns()
        sql_native = New SQLNative
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ' Categories come only from projects already linked to the contact, so the filter
            ' offers only values that can match rows in the grid.
            ls_SQL = " SELECT DISTINCT P.project_type_display  as clc_category" & _
                     " FROM project P inner join project_contact pc on pc.project_id = p.project_id" & vbTab & _
                     "WHERE pc.contact_id ='" & Session("ContactId").ToString & "' " & _
                     " AND P.ol_client_id =" & Session("gs_ol_client").ToString & _
                     " ORDER BY P.project_type_display ASC "
            Dim table As DataTable = sql_native.ExecuteSqlDatatable(ls_SQL)
            ' With no rows the dropdown is not rebound and keeps whatever items it already had.
            If table.Rows.Count > 0 Then
                DDcategory.DataSource = table
                DDcategory.DataTextField = table.Columns("clc_category").ToString()
                DDcategory.DataValueField = table.Columns("clc_category").ToString()
                DDcategory.DataBind()
                ' The string "0" converts to index 0; the blank first item is what the
                ' SelectedIndex > 0 checks treat as no filter.
                DDcategory.Items.Insert("0", "")
                ls_SQL = String.Empty
                table = Nothing
            End If

            ls_SQL = " select DISTINCT PJ.status " & _
                    " from project PJ inner join project_contact pc on pc.project_id = PJ.project_id  " & _
                    "where PC.contact_id ='" & Session("ContactId").ToString & "'" & _
                    " AND PJ.ol_client_id =" & Session("gs_ol_client").ToString & "" & _
                    " ORDER BY PJ.status ASC "
            table = sql_native.ExecuteSqlDatatable(ls_SQL)
            If table.Rows.Count > 0 Then
                DDproj_status.DataSource = table
                DDproj_status.DataTextField = table.Columns("status").ToString()
                DDproj_status.DataValueField = table.Columns("status").ToString()
                DDproj_status.DataBind()
                DDproj_status.Items.Insert("0", "")
                ls_SQL = String.Empty
                table = Nothing
            End If

            ' Unlike the filters, the project lists offer every Active project of the client,
            ' whether or not it is already linked to the contact.
            ls_SQL = " select DISTINCT P.project_name, P.project_number,P.project_id from project P " & _
                     " where P.ol_client_id=" & Session("gs_ol_client").ToString & "  AND P.status ='Active'  " & _
                     " ORDER BY P.project_name ASC "
            table = sql_native.ExecuteSqlDatatable(ls_SQL)
            If table.Rows.Count > 0 Then
                ' Binding a DataTable uses its DefaultView, so this sort orders ddprjno by number.
                ' Its items are copied during DataBind, which is why re-sorting afterwards affects
                ' only ddprjname.
                table.DefaultView.Sort = "project_number"
                ddprjno.DataSource = table
                ddprjno.DataTextField = table.Columns("project_number").ToString()
                ddprjno.DataValueField = table.Columns("project_id").ToString()
                ddprjno.DataBind()
                ddprjno.Items.Insert("0", "")

                ' Both lists use project_id as the value, which lets the two SelectedIndexChanged
                ' handlers keep them pointing at the same project.
                table.DefaultView.Sort = "project_name"
                ddprjname.DataSource = table
                ddprjname.DataTextField = table.Columns("project_name").ToString()
                ddprjname.DataValueField = table.Columns("project_id").ToString()
                ddprjname.DataBind()
                ddprjname.Items.Insert("0", "")
                ls_SQL = String.Empty
                table = Nothing
            End If
        End If
    End Sub

    Private Sub DDcategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDcategory.SelectedIndexChanged
        fp_getprojectdetails()
    End Sub
    Private Sub ddprjno_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddprjno.SelectedIndexChanged
        ' Both project lists share the same project_id values and the blank entry, so the other
        ' list can always select the same project. The index the post gave it goes first: Mono keeps it
        ' beside the value, and the lists' rebind after a save would find the two apart.
        ddprjname.SelectedIndex = -1
        ddprjname.SelectedValue = ddprjno.SelectedItem.Value
        fp_getprojectdetails()
        If ddprjname.SelectedItem IsNot Nothing Then
            ddprjname.ToolTip = ddprjname.SelectedItem.Text
        End If
    End Sub

    Private Sub DDproj_status_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDproj_status.SelectedIndexChanged
        fp_getprojectdetails()
    End Sub
    Private Sub ddprjname_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddprjname.SelectedIndexChanged
        ddprjno.SelectedIndex = -1
        ddprjno.SelectedValue = ddprjname.SelectedItem.Value
        ' Mirrors ddprjno_SelectedIndexChanged in the other direction. The grid rebind applies
        ' only the category and status filters, not the chosen project.
        fp_getprojectdetails()
        If ddprjno.SelectedItem IsNot Nothing Then
            ddprjno.ToolTip = ddprjno.SelectedItem.Text
        End If
    End Sub
    Protected Sub cmd_addProject_Click(sender As Object, e As EventArgs) Handles cmd_addProject.Click
        If ddprjno.SelectedItem IsNot Nothing Then
            If ddprjno.SelectedItem.Value.Trim() <> "" Then
                ' Counts existing links between this contact and the chosen project; any nonzero
                ' count blocks a duplicate link and shows an alert instead.
                Dim lsQuery As String = "SELECT COUNT(project_id) FROM project_contact WHERE contact_id='" + Guid.Parse(Session("ContactId")).ToString + "' AND project_id='" + Guid.Parse(ddprjno.SelectedItem.Value).ToString + "'"
                Dim liCount As Integer = gf_ExecuteQueryScalar(lsQuery, HttpContext.Current.Session("cnGlobal"))
                If liCount <> 0 Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alertme", "alert('This contact has already been added to the selected project')", True)
                Else
                    Dim proj_contact As New project_contact
                    proj_contact.project_contact_id = Guid.NewGuid()
                    proj_contact.is_active = 1
                    proj_contact.contact_id = Guid.Parse(Session("ContactId"))
                    proj_contact.project_number = ddprjno.SelectedItem.Text
                    proj_contact.project_id = Guid.Parse(ddprjno.SelectedItem.Value)
                    proj_contact.ol_client_id = Session("gs_ol_client").ToString
                    proj_contact.Insert_project_contact()

                    ' Both refreshes are needed: the grid shows the new link, and the filter lists
                    ' may gain the new project's category or status.
                    fp_getprojectdetails()
                    fp_populatefilterdropdowns()
                End If
            End If
        End If
    End Sub
    Private Sub gridproject_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridproject.ItemDataBound
        Dim lsQuery As String = ""
        If e.Item.ItemType = ListItemType.Header Then
            ' Header cells with text get a "Sort by" tooltip; the cell index matches the column
            ' index.
            For icount = 0 To gridproject.Columns.Count - 1
                If gridproject.Columns(icount).HeaderText <> "" Then
                    e.Item.Cells(icount).ToolTip = "Sort by " & gridproject.Columns(icount).HeaderText
                End If
            Next
        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' name display
            If e.Item.Cells(7).Text & "" <> "" Then
                ' Cells 7 and 8 arrive holding user ids. Each is looked up as a contact name, then
                ' shortened with TruncateString to 15 characters for cell 7 and 14 for cell 8.
                lsQuery = "SELECT contact_name from contact where user_id = '" & e.Item.Cells(7).Text.Replace("'", "''") & "'"
                e.Item.Cells(7).Text = TypeHelper.TruncateString(gf_ExecuteQueryScalar(lsQuery, HttpContext.Current.Session("cnGlobal")), 15, True)
            End If
            If e.Item.Cells(8).Text & "" <> "" Then
                lsQuery = "SELECT contact_name from contact where user_id = '" & e.Item.Cells(8).Text.Replace("'", "''") & "'"
                e.Item.Cells(8).Text = TypeHelper.TruncateString(gf_ExecuteQueryScalar(lsQuery, HttpContext.Current.Session("cnGlobal")), 14, True)

            End If
            e.Item.Attributes.Add("onmouseover", "javascript:this.style.cursor='pointer';")
            ' The same position-37 permission flag decides whether the delete button runs
            ' fp_Delete or only shows the security message and cancels the click.
            If Session("SecContact")(37).ToString = "1" Then
                CType(e.Item.FindControl("cmdDelete"), ImageButton).Attributes.Add("onclick", "javascript: fp_Delete(this)")
            Else
                CType(e.Item.FindControl("cmdDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Projects'); return false;")
            End If
        End If
    End Sub
    Private Sub gridproject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridproject.PageIndexChanged
        gridproject.CurrentPageIndex = e.NewPageIndex
        fp_getprojectdetails()
    End Sub
    Protected Sub gridproject_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridproject.SortCommand
        '\-- Handles sorting of data grid columns
        Dim ls_grid_cellno As String
        ' Clicking the last sorted field toggles ASC and DESC, and a new field starts at DESC. The
        ' loop below can then overwrite OrderBy from the header's CSS state.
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
        ' Column 0 is skipped. The clicked column's header class cycles from no sort or ASC to
        ' DESC, and from DESC to ASC, and that class sets the final direction; every other
        ' sortable column is reset to no sort. For example, clicking project_name while its header
        ' is gridHeaderSortDESC yields "project_name ASC".
        For intColumns = 1 To gridproject.Columns.Count - 1
            If gridproject.Columns(intColumns).SortExpression <> "" Then
                If e.SortExpression = gridproject.Columns(intColumns).SortExpression Then
                    If gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_grid_cellno = CStr(intColumns) & "|" & "gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_grid_cellno = CStr(intColumns) & "|" & "gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderSortASC"
                        ls_grid_cellno = CStr(intColumns) & "|" & "gridHeaderSortASC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    Else
                        gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridproject.Columns(intColumns).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        Dim ls_setting_header As String
        Dim ls_settings As String
        ls_setting_header = "ContactProjectSortOrder" & "|" & Session("gs_user_Id").ToString
        ' Saved per user under "ContactProjectSortOrder|<user id>", for example
        ' "3|gridHeaderSortASC|project_name ASC", the layout fp_getGridSortOrder splits on "|".
        ls_settings = ls_grid_cellno & "|" & Me.ViewState("OrderBy")
        gf_WriteSettings("", ls_setting_header, ls_settings)
        ' The grid is rebound here only when view state holds no "griddatasource" entry.
        If Me.ViewState("griddatasource") Is Nothing Then
            fp_getprojectdetails()
        End If
    End Sub
    Private Sub fp_getGridSortOrder()
        Try
            Dim ls_grid_sort As String
            ' With no saved setting, the grid falls back to ascending project_name order.
            ls_grid_sort = gf_GetSettings("", "ContactProjectSortOrder" + "|" + Session("gs_user_Id"), "", "String")
            If ls_grid_sort = "" Then
                Me.ViewState("OrderBy") = "project_name"
            Else
                ' Field 2 is the ORDER BY text, field 0 the column index and field 1 that header's
                ' CSS class. Any failure while reading or parsing is swallowed, so the page still
                ' loads with whatever order was set before the failure.
                Me.ViewState("OrderBy") = ls_grid_sort.Split("|")(2)
                Dim gridCellNo As Integer = CType(ls_grid_sort.Split("|")(0), Integer)
                gridproject.Columns(gridCellNo).HeaderStyle.CssClass = ls_grid_sort.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

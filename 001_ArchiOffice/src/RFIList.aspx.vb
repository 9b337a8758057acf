Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Shows RFIs in grid_RFIList, with each request choosing the rows by query string and ViewState
''' flags. The grid is rebound on every paging, sorting or find action, and each user's last sort
''' column is kept in saved settings.
''' </summary>
Public Class RFIList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The text ends in " from ", so callers append the table alias " Rfi ", then gs_JoinClaus,
    ''' then an optional WHERE. Days_Overdue is the due date minus today, and it is null once
    ''' date_returned is set. For example, due in 3 days gives 3 and due 2 days ago gives -2.
    ''' </summary>
    Public Shared gs_SQL As Object = "select rfi_project.project_id,rfi.rfi_number,rfi.date_received,rfi.date_returned,rfi.created_by_id,vlv.description as status,rfi.rfi_id,rfi.clc_due_date,project.project_number,project.project_name,rfi.description, CASE WHEN date_returned IS NULL THEN DATEDIFF(day, GETDATE(), clc_due_date) ELSE NULL END AS 'Days_Overdue' from "
    ''' <summary>
    ''' The left join to rfi_contact can repeat an RFI once per contact. The inner join drops RFIs
    ''' whose status_id has no value_lists_values row. The alias rc is what the Contact_Id filter
    ''' refers to.
    ''' </summary>
    Public Shared gs_JoinClaus As Object = " left outer join rfi_project on rfi_project.rfi_id=rfi.rfi_id left outer join rfi_contact rc on rc.rfi_id=rfi.rfi_id left Outer Join Project on rfi_project.project_id=project.project_id  INNER join value_lists_values vlv on rfi.status_id = vlv.vl_values_id "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID gets the expiry message,
        ' and Response.End stops the request before anything below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on postbacks too, not only on the first load.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If (Not Page.IsPostBack) Then

            ' Each security string is fetched once per session and then reused. Later checks read
            ' single characters of it by position.
            If Session("RFISec") Is Nothing Then
                Session("RFISec") = Security.gf_getSecurity(Security.SecModules.RFIs)
            End If

            If Session("ProjectSec") Is Nothing Then
                Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
            End If

            ' The first load never uses find-all or quick find, so the query string alone picks
            ' the rows.
            lf_BindGrid(False)

        End If

    End Sub
    ''' <summary>
    ''' Picks one row source: find-all, the pid/Contact_Id filtered list, quick find on txtFind, or
    ''' the search-result path. It then restores the saved sort style and sends the row count to the
    ''' client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)
        Dim sProjectSql As String = ""
        Dim sConSQL As String = ""
        Dim lsOnlyMine As String
        If Not Request.QueryString("pid") Is Nothing Then
            If Request.QueryString("pid").ToString <> "" Then
                ' Doubling apostrophes keeps a quoted value inside the SQL literal.
                sProjectSql = " WHERE rfi_project.project_id='" & Request.QueryString("pid").Replace("'", "''") & "'"
            End If
        End If

        If Not Request.QueryString("Contact_Id") Is Nothing Then
            If Request.QueryString("Contact_Id").ToString <> "" Then
                ' This assigns sProjectSql rather than appending to it, so Contact_Id replaces the
                ' pid filter when both are present.
                sProjectSql = " WHERE rc.contact_id='" & Request.QueryString("Contact_Id").Replace("'", "''") & "'"
            End If
        End If

        ' Stays 0 when the grid has no DataSource, and the client then gets 0 as the total.
        Dim ilRowCount As Single
        If _findAll = True Then
            Dim sOnlyMine As String = String.Empty
            ' Find-all ignores pid and Contact_Id. When the flag at index 56 of the project
            ' security string is "0", it keeps only the current user's RFIs.
            If Session("ProjectSec")(56) = "0" Then
                sOnlyMine = " Where Rfi.created_by_id='" & Session("gs_user_id").ToString() & "'"
            End If
            Search.gf_BindGrid(Me, grid_RFIList, "Rfi", True, gs_SQL + " Rfi " + gs_JoinClaus + sOnlyMine, 15)
        Else
            ' `And` evaluates both sides. This branch is the normal filtered list, taken when the
            ' page was not opened from search and no quick find is active.
            If Me.Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
                Search.gf_BindGrid(Me, grid_RFIList, "Rfi", True, gs_SQL + " Rfi " + gs_JoinClaus + sProjectSql, 15)
            ElseIf pFind = True Then
                ' Bounds of 2 give three elements, indexes 0 to 2.
                Dim sSearchFields(2) As String
                sSearchFields(0) = "project_number"
                sSearchFields(1) = "project.project_name"
                sSearchFields(2) = "rfi.description"
                ' Quick find searches the three columns with the trimmed text, binds the result
                ' directly and skips Search.gf_BindGrid.
                grid_RFIList.DataSource = gf_QuickSearchTable(gs_SQL + " Rfi " + gs_JoinClaus, " Rfi", sSearchFields, txtFind.Text.Trim)
                grid_RFIList.DataBind()

            Else

                Search.gf_BindGrid(Me, grid_RFIList, "Rfi", False, String.Empty, 15)
            End If
        End If
        ' Runs after binding so that the header CSS restored from settings is applied to the grid
        ' just bound.
        fp_getGridSortOrder()

        If Not grid_RFIList.DataSource Is Nothing Then
            Dim dt As New DataTable
            ' The row count assumes DataSource is a DataTable.
            dt = grid_RFIList.DataSource
            ilRowCount = dt.Rows.Count
        End If
        ' Passes the row count and the number 25 to the client function.
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "Tot", "gf_SetGridTotalRecords('grid_RFIList', " & ilRowCount & ", 25)", True)

    End Sub
    Private Sub grid_RFIList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid_RFIList.DataBinding
        With grid_RFIList
            ' Stores the bound rows' rfi_id values under the session key rfiIDs with a comma
            ' separator. The print handler puts that value inside an IN (...) list, so it follows
            ' the most recent binding.
            TypeHelper.gf_SetSessionListID(.DataSource, "rfi_id", "rfiIDs", ",")
        End With
    End Sub
    Private Sub grid_RFIList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_RFIList.PageIndexChanging
        grid_RFIList.PageIndex = e.NewPageIndex
        ' An unset ViewState entry compared with True gives False, so before any button click
        ' paging rebinds the normal list.
        lf_BindGrid(ViewState("FindAll") = True, ViewState("QuickFind") = True)
    End Sub
    Private Sub grid_RFIList_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_RFIList.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' The hidden field invoiceid holds the row's RFI id.
            Dim rfiID As String = DirectCast(e.Row.FindControl("invoiceid"), WebControls.HiddenField).Value
            ' The flags at indexes 10 and 11 of the RFI security string gate the user's own RFIs
            ' and other users' RFIs. A "0" makes the icon show a security message instead of
            ' opening the record.
            If Session("RFISec")(10) = "0" And Session("gs_user_id") = DirectCast(e.Row.FindControl("hdnRFIuserid"), WebControls.HiddenField).Value Then
                DirectCast(e.Row.FindControl("selectedrfi"), WebControls.Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View RFI (Personal)','RFI');return false;")
            ElseIf Session("RFISec")(11) = "0" And Session("gs_user_id") <> DirectCast(e.Row.FindControl("hdnRFIuserid"), WebControls.HiddenField).Value Then
                DirectCast(e.Row.FindControl("selectedrfi"), WebControls.Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View RFI (Others)','RFI');return false;")
            Else
                ' The project id comes from the text of cell 0, so the grid's first column must
                ' hold it.
                DirectCast(e.Row.FindControl("selectedrfi"), WebControls.Image).Attributes.Add("onclick", "window.open('../Project/ProjectRFIDetailview.aspx?LogPage=Project&FromList=true&Project_ID=" + e.Row.Cells(0).Text + "&RFI_ID=" + rfiID + "&createUserID=" + DirectCast(e.Row.FindControl("hdnRFIuserid"), WebControls.HiddenField).Value + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=675,width=1120,left=80,top=10');")
            End If
            If DirectCast(e.Row.FindControl("lblDaysOverdue"), WebControls.Label).Text <> "" Then
                ' A negative value means the due date has passed, so -2 turns red. An empty label
                ' is a returned RFI and is never converted with CDbl.
                If CDbl(DirectCast(e.Row.FindControl("lblDaysOverdue"), WebControls.Label).Text) < 0 Then DirectCast(e.Row.FindControl("lblDaysOverdue"), WebControls.Label).ForeColor = System.Drawing.Color.Red
            End If
        End If
    End Sub

    Private Sub lnkbtnFindAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click
        ' Only FindAll is set here. If QuickFind is still True, paging passes both flags, and
        ' lf_BindGrid tests find-all first, so find-all wins.
        lf_BindGrid(True)
        ViewState("FindAll") = True
    End Sub

    Private Sub lnk_return_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnk_return.Click
        ' Query string keys are case-insensitive, so this also matches Contact_Id. A contact
        ' origin takes precedence over search and project.
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Request.QueryString("Contact_id") & "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlRFI")
            Exit Sub
        End If
        If Not Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/RFISearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/RFISearch.aspx?Page=Project")
            End If
        ElseIf Not Request.QueryString("pid") Is Nothing Then
            ' With none of the three keys present, the click does nothing.
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Request.QueryString("pid") & "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlRFI")
        End If
    End Sub
    Private Sub grid_RFIList_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_RFIList.Sorting
        Dim sGridSetting As String
        ' Rebinds first in the current mode so DataSource holds a fresh DataTable for the DataView
        ' below.
        If ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            lf_BindGrid(False, ViewState("QuickFind") = True)
        End If

        ' This simple toggle is overwritten for the clicked column by the header-style logic
        ' below.
        If Not ViewState("sSortDir") Is Nothing Then
            If ViewState("sSortDir").ToString = "Asc" Then
                ViewState("sSortDir") = "Desc"
            Else
                ViewState("sSortDir") = "Asc"
            End If
        Else
            ViewState("sSortDir") = "Asc"
        End If

        ViewState("sortBy") = e.SortExpression
        Dim sCurStyle, sGridSettingsVal, sGridSettingsName As String
        ' Starting at 1 means column 0 never gets a sort style. The header style cycles as
        ' follows: no sort or ascending goes to descending, and descending goes to ascending. So a
        ' first click on a column sorts descending.
        For i As Integer = 1 To grid_RFIList.Columns.Count - 1
            If Not grid_RFIList.Columns(i).SortExpression = "" Then
                If e.SortExpression = grid_RFIList.Columns(i).SortExpression Then
                    If grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ' The format is "columnIndex|cssClass", which becomes the first two parts
                        ' of the saved setting.
                        sCurStyle = i & "|gridHeaderSortDESC"
                        ViewState("sSortDir") = "Desc"
                    ElseIf grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sCurStyle = i & "|gridHeaderSortDESC"
                        ViewState("sSortDir") = "Desc"
                    ElseIf grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sCurStyle = i & "|gridHeaderSortASC"
                        ViewState("sSortDir") = "Asc"
                    Else
                        grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid_RFIList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If

            End If
        Next

        'Select Id/Name After |, Store frist value in Above String After |, While Store in value declaration this string will Come Before second
        sGridSettingsName = "ListRfiListSortOrder|" & Session("gs_user_Id").ToString
        ' The saved value has the form "3|gridHeaderSortDESC|rfi_number", and fp_getGridSortOrder
        ' reads it back as parts 0, 1 and 2.
        sGridSettingsVal = sCurStyle & "|" & ViewState("sortBy")
        gf_WriteSettings("", sGridSettingsName, sGridSettingsVal)

        Dim dv As DataView
        dv = New DataView(TryCast(grid_RFIList.DataSource, DataTable))
        ' The direction is taken from ViewState as set by the header logic, for example
        ' "rfi_number Desc".
        dv.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString

        grid_RFIList.DataSource = dv
        grid_RFIList.DataBind()
    End Sub
    Private Sub RfiList_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' When page is missing, concatenation with Nothing leaves just "page=", but the check
        ' below skips any use of it.
        Dim startofKey As String = "page=" + Request.QueryString("page")
        If Not Request.QueryString("page") Is Nothing Then
            If rfiListFindLink.HRef().IndexOf(startofKey) = -1 Then
                If rfiListFindLink.HRef().IndexOf("?") = -1 Then
                    ' Appends page without duplicating it and picks ? or & by the existing query.
                    ' For example, a bare link with page=Project gains "?page=Project".
                    rfiListFindLink.HRef() = rfiListFindLink.HRef() + "?page=" + Request.QueryString("Page")
                Else
                    rfiListFindLink.HRef() = rfiListFindLink.HRef() + "&page=" + Request.QueryString("Page")

                End If
            End If

            If rfiListReFindLink.HRef().IndexOf(startofKey) = -1 Then
                If rfiListReFindLink.HRef().IndexOf("?") = -1 Then
                    rfiListReFindLink.HRef() = rfiListReFindLink.HRef() + "?page=" + Request.QueryString("Page")
                Else
                    rfiListReFindLink.HRef() = rfiListReFindLink.HRef() + "&page=" + Request.QueryString("Page")

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the current user's saved sort setting. An empty setting falls back to sorting by
    ''' note_comment. Any error is swallowed and leaves the grid headers unchanged, such as too few
    ''' parts, a non-numeric index or a column index out of range.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim lsGridSetting As String
            Dim lsCurStyle As String
            Dim lsPFilter As String = ""
            Dim lsGridSettingsName As String = "ListRfiListSortOrder|" + Session("gs_user_Id")
            lsGridSetting = gf_GetSettings(lsPFilter, lsGridSettingsName, "", "String")

            If lsGridSetting = "" Then
                ViewState("sortBy") = "note_comment"
            Else

                ViewState("sortBy") = lsGridSetting.Split("|")(2)
                Dim num As Integer = CInt(lsGridSetting.Split("|")(0))
                grid_RFIList.Columns(num).HeaderStyle.CssClass = lsGridSetting.Split("|")(1)

            End If
        Catch ex As Exception

        End Try

    End Sub



    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' Clearing FindAll and setting QuickFind keeps later paging and sorting in quick-find
        ' mode.
        lf_BindGrid(False, True)
        ViewState("FindAll") = False
        ViewState("QuickFind") = True
    End Sub

    Private Sub lnkPrintRFIlist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintRFIlist.Click
        'Used for printing button on grid to print  selected rfis

        Dim ReportName As String
        Dim ReportFilter As String
        Dim CommandLine As String
        Dim ReportActive As Boolean
        Dim sessionName As String
        Try

            ReportName = "Request for Information (RFI) Log"
            ' Session("rfiIDs") comes from the grid's last DataBinding, so the report covers the
            ' rows bound most recently.
            CommandLine = "RFIID IN (" & Session("rfiIDs") & ")"

            sessionName = "ReportDocument_" & ReportName

            ' An empty return string from PrintReport counts as success.
            ReportActive = report.PrintReport(ReportName, 0, ReportFilter, Nothing, Nothing, Nothing, False, CommandLine, "") = String.Empty

            ' The report window opens only on success and only when the session holds the report
            ' document under "ReportDocument_" plus the report name.
            If ReportActive = True AndAlso Session(sessionName) IsNot Nothing Then

                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(sessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            End If

        Catch ex As Exception
            ' Any exception during printing shows a client alert instead of an error page.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "PrintErr", "alert('Unable to print the RFI log.');", True)
        End Try

    End Sub
End Class

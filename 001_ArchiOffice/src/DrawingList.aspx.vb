Imports ArchiOffice
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data

Partial Public Class DrawingList


    Inherits System.Web.UI.Page
    Public Shared gs_SQL = "select distinct Drawing.drawing_id,Project.project_id,Drawing.create_date,right(convert(varchar,Drawing.create_date,100),7) as create_Time,Drawing.created_by_id, [user_table].clc_user_Name ,Project.project_number,Project.project_name,Drawing.drawing_nr, Drawing.title,Drawing.date_issued from "
    ''' <summary>
    ''' The join clause starts at the first LEFT JOIN, so callers must put " Drawing " between
    ''' gs_SQL and it. LEFT joins keep drawings that have no project, contact or creator row. The
    ''' alias DC is what the Contact_Id filter in lf_BindGrid refers to, so renaming it breaks that
    ''' filter.
    ''' </summary>
    Public Shared gs_JoinClaus = " LEFT JOIN Drawing_Project  on Drawing_Project.drawing_id=DRAWING.DRAWING_id LEFT JOIN project ON Drawing_Project.project_id = project.project_id " &
                                " LEFT JOIN Drawing_Contact DC ON  DC.drawing_id=DRAWING.DRAWING_id " &
                                " Left Outer Join [user_table] on [user_table].user_id=DRAWING.created_by_id "

    ''' <summary>
    ''' Checks the session, exposes product settings to client script, and on the first request
    ''' caches drawing security and fills the grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored ID that differs from the current session ID means the session has expired. The
        ' timeout text is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on every request, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        'store security as array in a session
        If Not (Page.IsPostBack) Then

            ' Security is cached only on the first request. grddring_RowDataBound reads entries 10
            ' and 11 of this array, so it must exist before the first bind.
            Session("DrawingSec") = Security.gf_getSecurity(Security.SecModules.Drawings)   'Drawing

            lf_BindGrid()
        End If
    End Sub
    ''' <summary>
    ''' The grid is bound in one of four ways: all drawings, drawings filtered by the query string,
    ''' a quick text search, or the criteria kept by the search page. Sort header state is then
    ''' restored and the row total is sent to the client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)
        Dim lsFilter As String = ""
        ' Single quotes in the value are doubled before it is placed inside the quoted SQL
        ' literal.
        If Not Request.QueryString("pid") Is Nothing AndAlso Request.QueryString("pid").ToString <> "" Then
            lsFilter = " WHERE drawing_project.project_id='" & Replace(Request.QueryString("pid"), "'", "''") & "'"
        End If
        ' This check runs second, so it replaces a pid filter. For example, ?pid=5&Contact_Id=9
        ' yields only " WHERE DC.contact_id='9'".
        If Not Request.QueryString("Contact_Id") Is Nothing AndAlso Request.QueryString("Contact_Id").ToString <> "" Then
            lsFilter = " WHERE DC.contact_id='" & Replace(Request.QueryString("Contact_Id"), "'", "''") & "'"
        End If

        ' This stays 0 when the grid ends up without a DataSource, so the client total shows 0.
        Dim rowCount As Single

        ' Find All ignores both query-string filters. Without requestFromSearch or a quick find,
        ' the filter is applied. The last branch passes False and an empty query, leaving the
        ' search to gf_BindGrid.
        If _findAll Then
            Search.gf_BindGrid(Me, grddring, "Drawing", True, gs_SQL + " Drawing " + gs_JoinClaus, 15)
        ElseIf Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
            Search.gf_BindGrid(Me, grddring, "Drawing", True, gs_SQL + " Drawing " + gs_JoinClaus + lsFilter, 15)
        Else
            If pFind Then

                Dim fields As String() = {"user_table.clc_user_Name", "Project.project_number", "Project.project_name", "Drawing.drawing_nr", "Drawing.title"}

                ' The trimmed find text is matched against the five columns listed in fields.
                grddring.DataSource = gf_QuickSearchTable(gs_SQL + " Drawing " + gs_JoinClaus, " Drawing", fields, txtFind.Text.Trim)
                grddring.DataBind()
            Else
                Search.gf_BindGrid(Me, grddring, "Drawing", False, "", 15)
            End If

        End If

        ' This runs after every bind and resets ViewState("sortBy") from saved settings.
        ' grddring_Sorting overwrites it afterwards, so a header click still wins.
        fp_getGridSortOrder()
        If Not grddring.DataSource Is Nothing Then
            Dim dt As New DataTable
            ' The cast needs a DataTable here. That holds because grddring_Sorting swaps in a
            ' DataView only after this method has returned.
            rowCount = CType(grddring.DataSource, DataTable).Rows.Count
        End If
        ' The total is passed with 25 to the client function. The fixed key "Tot" registers the
        ' script once per response.
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "Tot", "gf_SetGridTotalRecords('grddring', " & rowCount & ", 25)", True)
    End Sub

#Region "Grid Events"
    Private Sub grddring_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grddring.DataBinding
        ' On each bind, the drawing_id values of the data source are stored as a comma list in
        ' Session("DrawingIDs"). lnkPrintDrawinglist_Click turns that list into an IN filter.
        TypeHelper.gf_SetSessionListID(grddring.DataSource, "drawing_id", "DrawingIDs", ",")
    End Sub

    Private Sub grddring_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grddring.PageIndexChanging
        grddring.PageIndex = e.NewPageIndex
        ' Paging rebinds in the mode that produced the current rows. While a ViewState flag is
        ' still Nothing, comparing it with True gives False, so the query-string path is used.
        lf_BindGrid(Me.ViewState("FindAll") = True, Me.ViewState("QuickFind") = True)
    End Sub

    Private Sub grddring_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grddring.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim drawing_id As String = CType(e.Row.FindControl("hdndrwid"), HiddenField).Value
            ' Entry 10 governs rows created by the current user and entry 11 rows created by
            ' others; "0" blocks opening. For example, entry 10 = "0" and hdnuserid equal to the
            ' user's id blocks that row.
            If (Session("DrawingSec")(10) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Or (Session("DrawingSec")(11) = "0" And Not Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Then
                If (Session("DrawingSec")(10) = "0") Then
                    CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawings (Personal)','Drawings');return false;")
                Else
                    CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawing (Others)','Drawings');return false;")
                End If
            Else
                ' Permitted rows open the detail popup. Project_ID is read from the first cell's
                ' text, so column 0 must render the project id as plain text.
                CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectDrawingDetailView.aspx?LogPage=Project&FromList=true&drawingID=" & drawing_id & "&Project_ID=" & e.Row.Cells(0).Text & "&createUserID=" & CType(e.Row.FindControl("hdnuserid"), HiddenField).Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If
        End If
    End Sub

    Private Sub grddring_RowDeleted(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeletedEventArgs) Handles grddring.RowDeleted

    End Sub

    ''' <summary>
    ''' Rebinds in the current mode, flips the direction, restyles the headers, saves the sort per
    ''' user, then rebinds through a sorted DataView.
    ''' </summary>
    Protected Sub grddring_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grddring.Sorting
        If Me.ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            lf_BindGrid(False, Me.ViewState("QuickFind") = True)
        End If

        ' The direction alternates on every click whatever column is clicked, starting with "desc"
        ' on the first click.
        If Not Me.ViewState("Sortgrid") Is Nothing Then
            If (Me.ViewState("Sortgrid").ToString = "desc") Then
                Me.ViewState("Sortgrid") = "Asc"
            Else
                Me.ViewState("Sortgrid") = "desc"
            End If
        Else
            Me.ViewState("Sortgrid") = "desc"
        End If
        Me.ViewState("sortBy") = e.SortExpression

        Dim sNewSortOrder As String
        Dim sSortList_Cookie As String
        Dim lsSortList As String
        ' The loop starts at 1, so column 0 is never restyled or saved as the sort column.
        For index As Integer = 1 To grddring.Columns.Count - 1
            If Not grddring.Columns(index).SortExpression = "" Then
                If e.SortExpression = grddring.Columns(index).SortExpression Then
                    ' The clicked column cycles: NoSort becomes DESC, ASC becomes DESC, DESC
                    ' becomes ASC. Every other sortable column is reset to NoSort.
                    If grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sNewSortOrder = index & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sNewSortOrder = index & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sNewSortOrder = index & "|" & "gridHeaderSortASC"
                        Me.ViewState("sSortDir") = "Asc"
                    Else
                        grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grddring.Columns(index).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If

        Next index
        ' The key includes the user id, so each user's sort is kept apart. The saved value has the
        ' form "3|gridHeaderSortDESC|title", which fp_getGridSortOrder splits at positions 0, 1
        ' and 2.
        sSortList_Cookie = "ListDrawingListSortOrder" & "|" & Session("gs_user_Id").ToString()
        lsSortList = sNewSortOrder & "|" & Me.ViewState("sortBy")
        gf_WriteSettings("", sSortList_Cookie, lsSortList)


        Dim dtData As DataTable = TryCast(grddring.DataSource, DataTable)
        Dim dataView As New DataView(dtData)
        ' The order comes from Sortgrid, not from the header class, so the arrow shown and the
        ' actual direction are toggled independently.
        dataView.Sort = e.SortExpression + " " + Me.ViewState("Sortgrid").ToString
        grddring.DataSource = dataView
        grddring.DataBind()
    End Sub

    Private Sub lnkbtnFindAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnFindAll.Click
        lf_BindGrid(True)
        ' The flag is set after binding. Later paging and sorting read it to stay in Find All
        ' mode.
        Me.ViewState("FindAll") = True
    End Sub
#End Region

#Region " Toolbar Commands"
    Private Sub lnk_return_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnk_return.Click
        ' Return targets are checked in this order: contact, then search page, then project. With
        ' none of them present, no redirect happens.
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Request.QueryString("Contact_id") & "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlDrawing")
        ElseIf Not Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/DrawingSearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/DrawingSearch.aspx?Page=Project")
            End If

        ElseIf Not Request.QueryString("pid") Is Nothing Then
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Request.QueryString("pid") & "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlDrawing")
        End If
    End Sub

#End Region

    Private Sub DrawingList_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim lsQSVar As String = "page=" + Request.QueryString("page")

        If Not Request.QueryString("page") Is Nothing Then
            ' The parameter is appended only when absent from the href, so repeated postbacks do
            ' not add it twice. "?" or "&" is chosen by whether a query string already exists.
            If drawingListFindLink.HRef.IndexOf(lsQSVar) = -1 Then
                If drawingListFindLink.HRef.IndexOf("?") = -1 Then
                    drawingListFindLink.HRef = drawingListFindLink.HRef + "?page=" + Request.QueryString("Page")
                Else
                    drawingListFindLink.HRef = drawingListFindLink.HRef + "&page=" + Request.QueryString("Page")
                End If
            End If
            If drawingListReFindLink.HRef.IndexOf(lsQSVar) = -1 Then
                If drawingListReFindLink.HRef.IndexOf("?") = -1 Then
                    drawingListReFindLink.HRef = drawingListReFindLink.HRef + "?page=" + Request.QueryString("Page")
                Else
                    drawingListReFindLink.HRef = drawingListReFindLink.HRef + "&page=" + Request.QueryString("Page")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Restores the sort column expression and the header style saved by grddring_Sorting for the
    ''' current user.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim lsSortList As String
            Dim lsSortList_Cookie As String
            Dim lsDefault As String = ""

            lsSortList_Cookie = "ListDrawingListSortOrder" + "|" + Session("gs_user_Id")
            lsSortList = gf_GetSettings(lsDefault, lsSortList_Cookie, "", "String")


            ' With nothing saved, the sort falls back to title and header classes are left
            ' unchanged.
            If lsSortList = "" Then
                ViewState("sortBy") = "title"
            Else
                ViewState("sortBy") = lsSortList.Split("|")(2)
                ' A malformed saved value throws here. The empty Catch swallows it, keeping
                ' whatever was already assigned.
                Dim liSortColumn As Integer = lsSortList.Split("|")(0)
                grddring.Columns(liSortColumn).HeaderStyle.CssClass = lsSortList.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Quick find clears Find All, so later paging and sorting repeat the text search.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        lf_BindGrid(False, True)
        Me.ViewState("FindAll") = False
        Me.ViewState("QuickFind") = True
    End Sub

    Private Sub lnkPrintDrawinglist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintDrawinglist.Click
        ' Exceptions during printing are swallowed and nothing is shown to the user.
        Try

            Dim layout As String
            layout = "Drawing Register"

            'build variables for print procedure
            Dim DrawingID As String = "DRAWINGID" & " IN (" & Session("DrawingIDs") & ")"
            Dim filename As String
            Dim reportTitle As String = "ReportDocument_" & layout

            Dim rptname As String = layout
            ' The filter is "DRAWINGID IN (...)" built from the ids of the last bound grid. An
            ' empty return is treated as success. The report window opens only if a session entry
            ' named "ReportDocument_Drawing Register" exists, with that name URL-encoded in the
            ' link.
            If report.PrintReport(rptname, 0, filename, Nothing, Nothing, Nothing, False, DrawingID, "") = String.Empty Then
                If Session(reportTitle) IsNot Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>" _
                                    & "window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(reportTitle) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');" _
                                    & "</script>")
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic

Partial Public Class SubmittalsList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Select list shared by every query on this page; it ends in "from", so callers append "
    ''' submittal " and then the join clause. DISTINCT is needed because the join to
    ''' submittal_contact yields one row per contact, and no contact column is selected, so those
    ''' rows would otherwise repeat the same submittal.
    ''' </summary>
    Public Shared gs_SQL = " select distinct " & _
                           " submittal.created_by_id,submittal.csi_nr,submittal.submittal_id,submittal.date_returned,submittal.received_date,submittal.submittal_nr,value_lists_values.description as submittal_type,submittal.clc_event_description,v1.description as SubStatus, " & _
                           "  project.project_number, " & _
                           " project.project_name, [user_table].clc_user_Name from "

    ''' <summary>
    ''' value_lists_values is joined twice: unaliased for the submittal type and as v1 for the
    ''' status. The alias sc1 exists so the Contact_Id filter in lf_BindGrid can refer to it.
    ''' </summary>
    Public Shared gs_JoinClaus = " left Outer join submittal_project on submittal_project.submittal_id=submittal.submittal_id " & _
                                 "left Outer join submittal_contact sc1 on sc1.submittal_id=submittal.submittal_id " & _
                                 "Left Outer join project on submittal_project.project_id=project.project_id  " & _
                                 " Left Outer Join [user_table] on [user_table].user_id=submittal.created_by_id  " & _
                                 "Left Outer Join value_lists_values  on value_lists_values.vl_values_id=submittal.submittal_type_id  " & _
                                 "Left Outer Join value_lists_values v1 on v1.vl_values_id=submittal.status_id "

    ''' <summary>
    ''' The grid is bound here only on the first request; later postbacks rebind through the paging,
    ''' sorting and find handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Add Session check to prevent direct access
        If Not Session("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request, so neither the rest of this handler nor any control
            ' event runs for an expired session.
            Response.End()
        End If

        'Added to detect product mode
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        ' These hidden fields are registered on every request, postbacks included.
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The security row is cached in Session here and read for every row by
        ' GridSubmittalsList_RowDataBound.
        If Not Page.IsPostBack Then
            'Allow button control from user group AO security setup
            Session("Submittal") = gf_getSecurity(SecModules.Submittals)

            lf_BindGrid()
            '<-- keep this the last code entry in page load event

        End If
    End Sub

    ''' <summary>
    ''' Picks one of four data sources. With _findAll it uses the unfiltered list. With no
    ''' requestFromSearch and no quick find it uses the list filtered by pid or Contact_Id. With
    ''' pFind it runs a text search over six columns. Otherwise it calls gf_BindGrid with False and
    ''' no SQL. Afterwards it restores the saved header style and sends the row count to the client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)
        Dim lsFilter As String = ""
        If Not Request.QueryString("pid") Is Nothing Then
            If Not Request.QueryString("pid").ToString = "" Then
                ' For pid=12 the filter becomes " WHERE submittal_project.project_id='12'"; single
                ' quotes in the value are doubled.
                lsFilter = " WHERE submittal_project.project_id=" & "'" & Request.QueryString("pid").Replace("'", "''") & "'"
            End If
        End If

        If Not Request.QueryString("Contact_Id") Is Nothing Then
            If Not Request.QueryString("Contact_Id").ToString = "" Then
                ' This assignment replaces the pid filter, so when both parameters are present,
                ' the contact filter wins.
                lsFilter = " WHERE sc1.contact_id=" & "'" & Request.QueryString("Contact_Id").Replace("'", "''") & "'"
            End If
        End If

        Dim totalRecords As Single

        ' Any pid or Contact_Id filter is ignored in this mode.
        If _findAll Then
            Search.gf_BindGrid(Me, GridSubmittalsList, "submittal", True, gs_SQL & " submittal " & gs_JoinClaus, 15)
        ElseIf Me.Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
            Search.gf_BindGrid(Me, GridSubmittalsList, "submittal", True, gs_SQL & " submittal " & gs_JoinClaus & lsFilter, 15)
        ElseIf pFind = True Then
            Dim fieldsArray() As String = {"user_table.clc_user_Name", "submittal.submittal_nr", "value_lists_values.description", _
                                           "project.project_number", "project.project_name", "submittal.clc_event_description"}
            Dim fromSql As String = gs_SQL & " submittal " & gs_JoinClaus
            Dim joinClause As String = " submittal"
            ' The typed text is trimmed before the search; the result is bound directly rather
            ' than through gf_BindGrid.
            GridSubmittalsList.DataSource = gf_QuickSearchTable(fromSql, joinClause, fieldsArray, txtFind.Text.Trim)
            GridSubmittalsList.DataBind()

        Else
            Search.gf_BindGrid(Me, GridSubmittalsList, "submittal", False, String.Empty, 15)
        End If

        ' This sets only ViewState("sortBy") and a header style; the rows keep the order they were
        ' bound in.
        fp_getGridSortOrder()

        ' If no data source was set, totalRecords stays 0. The data source is assumed to be a
        ' DataTable, which Sorting also relies on.
        If Not (GridSubmittalsList.DataSource Is Nothing) Then
            Dim dt As New DataTable
            dt = GridSubmittalsList.DataSource
            totalRecords = dt.Rows.Count

        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "Tot", "gf_SetGridTotalRecords('GridSubmittalsList', " & totalRecords & ", 25)", True)
    End Sub

    ''' <summary>
    ''' Each bind stores the comma-joined submittal_id values in Session("SubmittalIDs"), which
    ''' lnkPrintSubmittallist_Click turns into the report's IN criteria. This makes the printed
    ''' report follow whatever list was last bound.
    ''' </summary>
    Private Sub GridSubmittalsList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSubmittalsList.DataBinding
        With GridSubmittalsList
            TypeHelper.gf_SetSessionListID(.DataSource, "submittal_id", "SubmittalIDs", ",")
        End With
    End Sub

    Private Sub GridSubmittalsList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GridSubmittalsList.PageIndexChanging
        GridSubmittalsList.PageIndex = e.NewPageIndex
        ' The mode flags saved in ViewState decide which data set each page is taken from. An
        ' unset flag compares as False, which sends the rebind to the filtered list.
        lf_BindGrid(Me.ViewState("FindAll") = True, Me.ViewState("QuickFind") = True)

    End Sub

    ''' <summary>
    ''' Sets the click behaviour of each row's image. Position 12 of the cached security row governs
    ''' submittals the current user created, and position 13 governs everyone else's. A "0" there
    ''' swaps the detail popup for a security message.
    ''' </summary>
    Private Sub GridSubmittalsList_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridSubmittalsList.RowDataBound
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            Dim lsSubId As String = CType(e.Row.FindControl("hdnsubmittalid"), HiddenField).Value
            Dim lsuserid As String = CType(e.Row.FindControl("hdnSubmuserid"), HiddenField).Value
            ' Example: the user is 7, the row was created by 7 and position 12 is "0", so clicking
            ' shows 'View Submittal (Personal)' and the popup handler is never attached.
            If Session("Submittal")(12) = "0" And Session("gs_user_id") = lsuserid Then
                CType(e.Row.FindControl("selectedsubmittal"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittal (Personal)','Submittal');return false;")
                Exit Sub
            End If
            If Session("Submittal")(13) = "0" And (Not Session("gs_user_id") = lsuserid) Then
                CType(e.Row.FindControl("selectedsubmittal"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittal (Others)','Submittal');return false;")
                Exit Sub
            End If

            ' The submittal id and creator id come from the row's hidden fields and are passed to
            ' the detail page.
            CType(e.Row.FindControl("selectedsubmittal"), Image).Attributes.Add("onclick", "window.open('../Project/ProjectSubmittalDetailview.aspx?LogPage=Project&FromList=true&submittalID=" & lsSubId & "&createUserID=" & lsuserid & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=666,width=1108,left=80,top=10');")
        End If
    End Sub

    ''' <summary>
    ''' The grid is rebound first so that .DataSource holds a fresh DataTable in the current mode.
    ''' The clicked column's header style then decides the direction, the choice is saved per user,
    ''' and the data is sorted through a DataView.
    ''' </summary>
    Protected Sub GridSubmittalsList_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridSubmittalsList.Sorting
        If Me.ViewState("FindAll") = True Then
            'Do it your self
            lf_BindGrid(True)
        Else
            lf_BindGrid(False, Me.ViewState("QuickFind") = True)
        End If

        ' This plain toggle is overwritten below whenever the clicked column's header has one of
        ' the three known styles.
        If Not Me.ViewState("sSortDir") Is Nothing Then
            If Me.ViewState("sSortDir").ToString = "Asc" Then
                Me.ViewState("sSortDir") = "Desc"
            Else
                Me.ViewState("sSortDir") = "Asc"
            End If
        Else
            Me.ViewState("sSortDir") = "Asc"
        End If
        Me.ViewState("sortBy") = e.SortExpression

        Dim s_Settings As String
        ' The loop starts at 1, so column 0 never changes style. Example: a header on
        ' gridHeaderNoSort becomes gridHeaderSortDESC, so the first click on a column sorts
        ' descending and the next click sorts ascending.
        For i = 1 To GridSubmittalsList.Columns.Count - 1
            If GridSubmittalsList.Columns(i).SortExpression <> "" Then
                If e.SortExpression = GridSubmittalsList.Columns(i).SortExpression Then
                    If GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        s_Settings = i & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        s_Settings = i & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        s_Settings = i & "|" & "gridHeaderSortASC"
                        Me.ViewState("sSortDir") = "Asc"
                    Else
                        GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' The saved value has the form "column|style|expression", for example
        ' "3|gridHeaderSortDESC|submittal_nr", and fp_getGridSortOrder reads it back on the next
        ' bind.
        Dim sKey As String = String.Concat("ListSubmittalListSortOrder|", Session("gs_user_Id").ToString)
        Dim sValue As String = s_Settings & "|" & Me.ViewState("sortBy")
        gf_WriteSettings(String.Empty, sKey, sValue)

        With GridSubmittalsList
            ' Binding the DataView raises DataBinding again, so the stored id list is refreshed
            ' from the sorted source.
            Dim dv As New DataView(TryCast(.DataSource, DataTable))
            dv.Sort() = e.SortExpression & " " & Me.ViewState("sSortDir").ToString
            .DataSource = dv
            .DataBind()
        End With
    End Sub

    ''' <summary>
    ''' The flag is set after binding, so later paging and sorting repeat the unfiltered list until
    ''' cmdFind_Click clears it.
    ''' </summary>
    Private Sub lnkbtnFindAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click
        'Do it your self
        lf_BindGrid(True)
        Me.ViewState("FindAll") = True
    End Sub

    Private Sub lnk_return_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnk_return.Click
        ' Query-string keys are matched case-insensitively, so this also sees the Contact_Id used
        ' by lf_BindGrid. The contact route comes first, then the search page, then the project;
        ' with none of these parameters there is no redirect.
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Request.QueryString("Contact_id") & "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlSubmitals")
        ElseIf Not Me.Page.Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/SubmittalsSearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/SubmittalsSearch.aspx?Page=Project")
            End If
        Else
            If Not Request.QueryString("pid") Is Nothing Then Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Request.QueryString("pid") & "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlSubmitals")
        End If
    End Sub

    ''' <summary>
    ''' Carries the incoming page parameter onto both find links, adding "?" or "&amp;" depending on
    ''' whether the link already has a query string. A link that already contains
    ''' "page=&lt;value&gt;" is left alone, which prevents appending it twice.
    ''' </summary>
    Private Sub SubmittalsList_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'added for maintaining page in find links
        Dim str As String = "page=" & Request.QueryString("page")
        If Not Request.QueryString("page") Is Nothing Then
            If Not submittalsListFindLink.HRef.IndexOf(str) <> -1 Then
                If submittalsListFindLink.HRef.IndexOf("?") = -1 Then
                    submittalsListFindLink.HRef = submittalsListFindLink.HRef & "?page=" & Request.QueryString("Page")
                Else
                    submittalsListFindLink.HRef = submittalsListFindLink.HRef & "&page=" & Request.QueryString("Page")
                End If
            End If
            If Not submittalsListReFindLink.HRef.IndexOf(str) <> -1 Then
                If submittalsListReFindLink.HRef.IndexOf("?") = -1 Then
                    submittalsListReFindLink.HRef = submittalsListReFindLink.HRef & "?page=" & Request.QueryString("Page")
                Else
                    submittalsListReFindLink.HRef = submittalsListReFindLink.HRef & "&page=" & Request.QueryString("Page")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads this user's saved sort setting. If none is stored, sortBy defaults to "note_comment".
    ''' Any error in splitting or applying the value, such as too few parts, a non-numeric column or
    ''' a column out of range, is swallowed and the current state is kept.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim keyValue As String
            'Get the saved sort order and if needed and there are settings, bind again and exit routine
            Dim sVal As String = ""
            Dim sString As String = "ListSubmittalListSortOrder|" + Session("gs_user_Id")
            keyValue = gf_GetSettings(sVal, sString, "", "String")

            If keyValue = "" Then
                ViewState("sortBy") = "note_comment"
            Else
                'Set the grid sort order
                ViewState("sortBy") = keyValue.Split("|")(2)
                Dim col As Integer = CType(keyValue.Split("|")(0), Integer)
                ' Only the header style of the saved column is restored here; the sort direction
                ' in ViewState is not.
                GridSubmittalsList.Columns(col).HeaderStyle.CssClass = keyValue.Split("|")(1)
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Exit Sub
    End Sub
    ''' <summary>
    ''' The flags are set after binding, so paging and sorting keep using the same search text
    ''' through the quick-find branch.
    ''' </summary>
    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click

        'Find searched data
        lf_BindGrid(False, True)

        Me.ViewState("FindAll") = False
        Me.ViewState("QuickFind") = True
    End Sub

    Private Sub lnkPrintSubmittallist_Click(sender As Object, e As EventArgs) Handles lnkPrintSubmittallist.Click
        Try
            Dim reportName As String = "Submittal List"
            ' The criteria lists the ids from the last bind, for example "SUBMITTALID IN
            ' (4,9,15)".
            Dim criteria As String = "SUBMITTALID IN (" & Session("SubmittalIDs") & ")"
            'Open Report
            Dim _sessionName As String = "ReportDocument_" & reportName


            ' The report window opens only when PrintReport returns an empty string and the report
            ' document is found in Session under _sessionName. Any exception is swallowed, so
            ' nothing is shown in that case.
            If report.PrintReport(reportName, 0, Nothing, Nothing, Nothing, Nothing, False, criteria, "") = String.Empty Then
                If Not Session(_sessionName) Is Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(_sessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

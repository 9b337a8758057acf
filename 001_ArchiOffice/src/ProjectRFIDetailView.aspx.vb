''' <summary>
''' Shows a filterable grid of RFIs for one project, or for all projects when no project is
''' supplied, and lets a permitted user delete the selected RFI. On the first load, Page_Load checks
''' the session, takes the RFI and project IDs from the query string or session, and works out the
''' delete flags from RFI security. It then binds the creator and status dropdowns before the grid,
''' because the grid query reads the dropdowns' selected items. Every postback, including a dropdown
''' change, rebuilds the grid SQL from ViewState("Project_ID"), the date range and both dropdowns.
''' Each refresh also queues the client-side RefreshbottomGrid call for the current project and RFI.
''' </summary>
Public Class ProjectRFIDetailView
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An expired or foreign session renders only the timeout message, and Response.End stops
        ' the rest of the page from running.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        'set version in hiddenfield to be accessed by JavaScript 
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        'set archiOffice Mode in hiddenfield to be accessed by JavaScript 
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        hdnAOMode.Value = Session("Mode")

        Try
            Session("_currwindowLog") = "pnlRFI"
            If Not IsPostBack Then
                ' Project context in the session is cleared unless the page was opened from a
                ' project, so a stale project from an earlier page cannot leak into the filter.
                If Request.QueryString("Page") <> "Project" And Request.QueryString("LogPage") <> "Project" Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If

                Session("RFISec") = Security.gf_getSecurity(Security.SecModules.RFIs)
                ' Index 3 of the RFI security array controls deleting one's own RFIs and index 4
                ' controls deleting other users' RFIs, matching the server-side check in
                ' LnkDel_Click; these flags only drive the client UI.
                If Session("RFISec")(3) = 0 And Session("gs_user_id") = Request.QueryString("createUserID") Then
                    hdnDelRfi.Value = "false"
                Else
                    hdnDelRfi.Value = "true"
                End If

                If Session("RFISec")(4) = 0 And Not Session("gs_user_id") = Request.QueryString("createUserID") Then
                    hdnDelRfiall.Value = "false"
                Else
                    hdnDelRfiall.Value = "true"
                End If

                Me.ViewState("RFI_ID") = Request.QueryString("RFI_ID")
                Session("RFI_ID") = Request.QueryString("RFI_ID")
                hdn_RFIID.Value = ViewState("RFI_ID")

                ' The project comes from the query string first, then Session("pid"), and defaults
                ' to an empty string so later ToString and Replace calls do not fail on Nothing.
                If Request.QueryString("Project_ID") <> Nothing Then
                    Me.ViewState("Project_ID") = Request.QueryString("Project_ID")
                Else
                    Me.ViewState("Project_ID") = Session("pid")
                End If

                If Me.ViewState("Project_ID") Is Nothing Then
                    Me.ViewState("Project_ID") = ""
                End If

                ' The order matters: fp_FillGridRFI reads SelectedItem on both dropdowns, which
                ' would be Nothing if they had not been bound yet.
                fp_fillCombo()
                fp_FillGridRFI()

                ' Session("pid") is switched only after the grid has been filled, so this load
                ' still lists RFIs for the project taken above.
                If Request.QueryString("oldProjectId") <> Nothing Then
                    Session("pid") = Request.QueryString("oldProjectId")
                    Session("new_pid") = Request.QueryString("newProjectId")
                End If

                ' In VB a null string concatenated with "" gives "", which compares equal to
                ' Nothing, so a missing RFI_ID becomes String.Empty and the ToString in the
                ' startup script is safe.
                If ViewState("RFI_ID") & "" = Nothing Then
                    ViewState("RFI_ID") = String.Empty
                End If

                If Request.QueryString("LogPage") = "Project" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                ElseIf Request.QueryString("LogPage") = "Contact" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                End If

                ' Both IDs are JavaScript-encoded before being placed inside single-quoted
                ' literals in the generated call.
                ScriptManager.RegisterStartupScript(Me, [GetType](), "_func", "RefreshbottomGrid('" & System.Web.HttpUtility.JavaScriptStringEncode(ViewState("Project_ID").ToString()) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(ViewState("RFI_ID").ToString()) & "')", True)
                drRFI.PostBackRequired = True
            Else
                fp_FillGridRFI()

                ' On postbacks the RFI ID comes from the hidden field rather than ViewState, so
                ' the client can change which RFI the bottom grid shows.
                ScriptManager.RegisterStartupScript(Me, [GetType](), "_func2", "RefreshbottomGrid('" & System.Web.HttpUtility.JavaScriptStringEncode(Me.ViewState("Project_ID").ToString()) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(hdn_RFIID.Value) & "');", True)
            End If
            Call AOCulture.gf_AddDateFormatInfo(Me)
        Catch ex As Exception
            Throw
        End Try

        Call AOCulture.gf_AddDateFormatInfo(Me)
    End Sub
    ''' <summary>
    ''' The permission check here repeats the Page_Load rule, but it takes the creator from the
    ''' database instead of the createUserID query parameter.
    ''' </summary>
    Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkDel.Click
        Dim rfi As New rfi
        Dim objevent As New clsEvents
        Dim rfi_project As New rfi_project
        Dim rfi_contact As New rfi_contact
        Dim RFI_ID_DEL = hdn_RFIID.Value
        Dim cnOwner As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
        ' Guid.Parse throws on a malformed hidden-field value, so only a well-formed GUID reaches
        ' the SQL text.
        Dim dt_owner As DataTable = gf_GetDataTable2(cnOwner, "SELECT created_by_id FROM rfi WHERE rfi_id = '" & System.Guid.Parse(RFI_ID_DEL).ToString() & "'")
        ' An RFI that no longer exists ends the handler without deleting anything.
        If dt_owner.Rows.Count = 0 Then Exit Sub
        ' The IDs are compared as strings ignoring case, so a GUID stored in upper case still
        ' matches the same GUID in lower case.
        Dim isCreator As Boolean = String.Equals(Convert.ToString(dt_owner.Rows(0)(0)), Convert.ToString(Session("gs_user_id")), StringComparison.OrdinalIgnoreCase)
        dt_owner.Dispose()
        If (isCreator And Session("RFISec")(3) = 0) Or (Not isCreator And Session("RFISec")(4) = 0) Then Exit Sub
        ' The event entry, the RFI, and its project and contact links are removed one after
        ' another.
        objevent.DeleteEntry(Session("event_ID"))
        rfi.Delete_rfi(System.Guid.Parse(RFI_ID_DEL))
        rfi_project.Delete_rfi_project(System.Guid.Parse(RFI_ID_DEL))
        rfi_contact.Delete_rfi_contact(System.Guid.Parse(RFI_ID_DEL))
        ' The popup closes itself, and the opener's refresh is wrapped in try/catch so a missing
        ' opener or refreshPage function raises no script error.
        ScriptManager.RegisterStartupScript(Me, [GetType](), "closeme", "window.close();try{window.opener.window.refreshPage('RFI');}catch(e){}", True)
    End Sub
    Private Sub fp_FillGridRFI()
        Try
            Dim ls_SQL As String
            Dim ls_filter As String = ViewState("Project_ID")
            ' An empty grid cell renders as "&nbsp;", so that value, null and Guid.Empty all mean
            ' no project filter.
            Dim isNothing As Boolean = (ls_filter = Nothing Or ls_filter = "&nbsp;")
            Dim empty = Guid.Empty
            If isNothing Or ls_filter = empty.ToString Then
                ls_filter = ""
            End If

            ls_SQL = "SELECT  r.rfi_id,r.create_date,vlv.description as status,"
            ls_SQL = ls_SQL & "ut.clc_user_name,"
            ls_SQL = ls_SQL & "r.description from rfi r "
            ls_SQL = ls_SQL & " LEFT OUTER JOIN [user_table] ut on r.created_by_id = ut.user_id "
            ls_SQL = ls_SQL & "INNER JOIN  value_lists_values vlv on r.status_id=vlv.vl_values_id "
            ls_SQL = ls_SQL & " LEFT OUTER join rfi_project rp on r.rfi_id = rp.rfi_id "
            If ls_filter.Trim() <> "" Then
                ls_SQL = ls_SQL & " WHERE rp.project_id='" & ls_filter.Replace("'", "''") & "'"
            Else
                ' WHERE 1 = 1 lets every later condition start with AND whether or not a project
                ' filter was added.
                ls_SQL = ls_SQL & " WHERE 1 = 1"
            End If

            Dim FromDate As Date
            If Not String.IsNullOrEmpty(Convert.ToString(drRFI.FromDate)) Then
                FromDate = CDate(Convert.ToString(drRFI.FromDate).Trim)
            Else
                ' Without a from-date, the lower bound is fixed far enough back to cover every
                ' record.
                FromDate = CDate("01/01/1990")
            End If

            Dim ToDate As Date
            If Not String.IsNullOrEmpty(Convert.ToString(drRFI.ToDate)) Then
                ToDate = CDate(Convert.ToString(drRFI.ToDate).Trim)
            Else
                ToDate = gf_GetMeDate(DateAdd(DateInterval.Day, 1, DateTime.Today).ToString())
            End If
            ' The dates are sent in yyyyMMdd with the invariant culture so SQL Server reads them
            ' the same way under any locale. The upper bound is exclusive and set one day past
            ' ToDate, so a to-date of the 5th becomes "< the 6th" and RFIs created at any time on
            ' the 5th are still included.
            ls_SQL = ls_SQL & " AND r.create_date >= '" & FromDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND r.create_date < '" & ToDate.Date.AddDays(1).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "'"

            ' The first item in each dropdown is the blank placeholder inserted by fp_fillCombo,
            ' so empty text means no filter on that column.
            If ddlfilterStatus.SelectedItem.Text <> "" Then
                ls_SQL = ls_SQL & " AND R.status_id = '" & ddlfilterStatus.SelectedItem.Value.Replace("'", "''") & "' "
            End If
            If ddlfilterCreatedBy.SelectedItem.Text <> "" Then
                ls_SQL = ls_SQL & " AND R.created_by_id = '" & ddlfilterCreatedBy.SelectedItem.Value.Replace("'", "''") & "' "
            End If
            ls_SQL = ls_SQL & "ORDER BY  r.create_date Asc;"

            Dim ds_RFI As New DataTable
            Dim cnTemp As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            ds_RFI = gf_GetDataTable2(cnTemp, ls_SQL)
            gridRFI.DataSource = ds_RFI
            gridRFI.DataBind()
            ds_RFI.Dispose()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub ProjectRFIDetailView_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The hidden value becomes a query string for the client. Opening from the list also adds
        ' the RFI list page as the return target, and if neither parameter is present the value is
        ' left unchanged.
        If Request.QueryString("FromList") IsNot Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/RFIList.aspx"
        Else
            If Request.QueryString("LogPage") IsNot Nothing Then
                hdnModule.Value = "?page=" & Request.QueryString("LogPage")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Both dropdowns are filled only with creators and statuses that actually occur on RFIs for
    ''' the current project, restricted to ol_client_id 1.
    ''' </summary>
    Private Sub fp_fillCombo()
        Try
            Dim ls_filter As String = ViewState("Project_ID")
            If ls_filter = Nothing Or ls_filter = "&nbsp;" Then
                ls_filter = ""
            End If

            'created from User Filter
            Dim ls_SQL As String = ""

            ls_SQL = "SELECT DISTINCT U.clc_user_name , R.created_by_id FROM rfi R " &
                                      "INNER JOIN [user_table] U ON R.created_by_id = U.user_id " &
                                      "INNER JOIN rfi_project RP ON R.rfi_id = RP.rfi_id " &
                                      "LEFT JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id " &
                                      "WHERE R.ol_client_id = 1  "

            If ls_filter <> "" Then
                ls_SQL = ls_SQL & "AND RP.project_id = '" & ls_filter.Replace("'", "''") & "' "
            Else
                ls_SQL = ls_SQL & "AND RP.project_id is NULL "
            End If
            ls_SQL = ls_SQL & "ORDER BY U.clc_user_name ASC;"
            Dim ds_creator As New DataTable
            Dim dr_creator As DataRow
            Dim cnTemp As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            ds_creator = gf_GetDataTable2(cnTemp, ls_SQL)

            ' A blank row with value Guid.Empty is put at index 0 to act as the "no filter" choice
            ' that fp_FillGridRFI detects by its empty text.
            dr_creator = ds_creator.NewRow()
            dr_creator(1) = Guid.Empty
            dr_creator(0) = ""
            ds_creator.Rows.InsertAt(dr_creator, 0)
            ddlfilterCreatedBy.DataSource = ds_creator
            ddlfilterCreatedBy.DataTextField = "clc_user_name"
            ddlfilterCreatedBy.DataValueField = "created_by_id"
            ddlfilterCreatedBy.DataBind()
            ds_creator.Dispose()

            'Fill Combo with Status Names
            ls_SQL = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM rfi R " &
                     "INNER JOIN rfi_project RP ON R.rfi_id = RP.rfi_id " &
                     "INNER JOIN value_lists_values VLV ON R.status_id = VLV.vl_values_id " &
                     "WHERE R.ol_client_id = 1 "
            If ls_filter <> "" Then
                ls_SQL = ls_SQL & "AND RP.project_id = '" & ls_filter.Replace("'", "''") & "' "
            Else
                ls_SQL = ls_SQL & "AND RP.project_id is NULL "
            End If
            ls_SQL = ls_SQL & "ORDER BY VLV.description ASC;"

            Dim ds_Status As DataTable
            Dim dr_status As DataRow
            cnTemp = HttpContext.Current.Session("cnGlobal")
            ds_Status = gf_GetDataTable2(cnTemp, ls_SQL)
            ' The status list gets the same blank Guid.Empty placeholder at the top as the creator
            ' list.
            dr_status = ds_Status.NewRow()

            dr_status(0) = ""
            dr_status(1) = Guid.Empty
            ds_Status.Rows.InsertAt(dr_status, 0)
            ddlfilterStatus.Items.Add("")
            ddlfilterStatus.DataSource = ds_Status
            ddlfilterStatus.DataTextField = "description"
            ddlfilterStatus.DataValueField = "vl_values_id"
            ddlfilterStatus.DataBind()
            ds_Status.Dispose()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The grid is re-queried with the new creator filter, and the bottom grid is asked to refresh
    ''' for the same project and RFI.
    ''' </summary>
    Protected Sub ddlfilterCreatedBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlfilterCreatedBy.SelectedIndexChanged
        fp_FillGridRFI()

        ' ScriptManager registers a given type and key only once per request, so this has no
        ' effect if Page_Load already registered "_func2" on this postback.
        ScriptManager.RegisterStartupScript(Me, [GetType](), "_func2", "RefreshbottomGrid('" & System.Web.HttpUtility.JavaScriptStringEncode(Me.ViewState("Project_ID").ToString()) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(hdn_RFIID.Value) & "');", True)
    End Sub
    ''' <summary>
    ''' Handled the same way as a creator change, but for the status filter.
    ''' </summary>
    Protected Sub ddlfilterStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlfilterStatus.SelectedIndexChanged
        fp_FillGridRFI()

        ScriptManager.RegisterStartupScript(Me, [GetType](), "_func2", "RefreshbottomGrid('" & System.Web.HttpUtility.JavaScriptStringEncode(Me.ViewState("Project_ID").ToString()) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(hdn_RFIID.Value) & "');", True)
    End Sub
End Class

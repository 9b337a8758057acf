Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports System.Web
''' <summary>
''' Shows the drawings linked to one project in a grid, filtered by creator, status and issued-date
''' range, and lets the user delete the drawing whose id came in the query string. Page_Load checks
''' the session first. On first load it sets the delete flags from the drawing security array,
''' stores the project id in ViewState, fills the two filter dropdowns and then binds the grid. On
''' postback it rebuilds the grid from the current filter values. Each path registers the same
''' "_func" script so the client refreshes its bottom grid for the project. Deletion checks the
''' drawing's owner again in the database before it removes anything.
''' </summary>
Public Class ProjectDrawingDetailView
    Inherits System.Web.UI.Page


#Region "Page Load"

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'put user code to initialize the page here

        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'if you want to add script in server side use following code
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)

        'get the value as a hidden field
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        hdnAOMode.Value = Session("Mode")

        Try
            Session("_currwindowLog") = "pnlDrawing"

            If IsPostBack = False Then


                ' Project context is kept only when the page is reached from the Project page
                ' through Page or LogPage; otherwise the cached project id, number and name are
                ' cleared, so the Project_ID fallback below finds Nothing.
                If Request.QueryString("Page") <> "Project" And Request.QueryString("LogPage") <> "Project" Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If

                ' In _deleteDrawing, index 3 gates deleting one's own drawings and index 4 gates
                ' deleting other users' drawings. Both flags here compare against the createUserID
                ' query value, and `& ""` turns a missing value into an empty string.
                Session("DrawingSec") = Security.gf_getSecurity(Security.SecModules.Drawings) 'Getting the security for the logged in user

                'Getting permissions for the user.
                If Session("DrawingSec")(3) = 0 And Session("gs_user_id") = (Request.QueryString("createUserID") & "") Then
                    hdndel.Value = "false"
                Else
                    hdndel.Value = "true"
                End If

                If Session("DrawingSec")(4) = 0 And Not Session("gs_user_id") = (Request.QueryString("createUserID")) Then
                    hdndelall.Value = "false"
                Else
                    hdndelall.Value = "true"
                End If

                ' The hidden field is what _deleteDrawing reads on postback;
                ' ViewState("DrawingID") may later be overwritten by fp_FillGridDrawing.
                ViewState("DrawingID") = Request.QueryString("drawingID")
                Session("Drawing_ID") = Request.QueryString("drawingID")
                hdn_drawingID.Value = Request.QueryString("drawingID") & ""

                ' A Project_ID in the query string takes priority; otherwise the session pid is
                ' used, which may have just been cleared above.
                If Request.QueryString("Project_ID") <> Nothing Then
                    ViewState("Project_ID") = Request.QueryString("Project_ID")
                Else
                    ViewState("Project_ID") = Session("pid")
                End If

                ' The dropdowns must be filled first, because fp_FillGridDrawing reads
                ' SelectedItem from both and relies on the blank first entry to mean no filter.
                fp_fillCombo()
                fp_FillGridDrawing()

                ' This runs after the grid is bound, so the grid uses the project id chosen above
                ' while later pages see the old project id in Session("pid").
                If Request.QueryString("oldProjectId") <> Nothing Then
                    Session("pid") = Request.QueryString("oldProjectId")
                    Session("new_pid") = Request.QueryString("newProjectId")
                End If

                If Request.QueryString("LogPage") = "Project" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                ElseIf Request.QueryString("LogPage") = "Contact" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                End If

                ' JavaScriptStringEncode escapes the id so it can sit inside the single-quoted
                ' JavaScript argument.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", "RefreshbottomGrid('" + HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("Project_ID"))) + "');", True)
                drDrawing.PostBackRequired = True

            Else
                ' On postback the dropdowns already hold the posted selections and the date
                ' control its posted range, so the grid reflects the current filters.
                fp_FillGridDrawing()
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", "RefreshbottomGrid('" + HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("Project_ID"))) + "');", True)
            End If

            AOCulture.gf_AddDateFormatInfo(Me)

        Catch ex As Exception
            Throw

        End Try

        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub

#End Region

#Region "Functions"

    Private Sub fp_FillGridDrawing()
        Try


            Dim s_Project_Id As String = ViewState("Project_ID")
            Dim s_ContactID As String = Session("ContactId")
            Dim s_query As String

            ' "&nbsp;", an empty GUID or Nothing all mean no project; in that case no project
            ' condition is added and every drawing with ol_client_id 1 is eligible.
            If s_Project_Id = Nothing Or s_Project_Id = "&nbsp;" Or s_Project_Id = Guid.Empty.ToString Then
                s_Project_Id = ""
            End If

            s_query = ""

            ' The title column joins number and title, so number "A1" with title "Plan" displays
            ' as "A1: Plan". The inner join on value_lists_values drops drawings whose status has
            ' no list entry, while the left join keeps drawings with no matching user.
            s_query = "SELECT " +
                 "D.drawing_id, " +
                  "D.drawing_nr + ': ' + D.title as title, " +
                  "D.clc_project_number,D.clc_project_name,D.create_date," +
                  "D.latest_revision, D.status_id, D.date_issued,D.comments," +
                  "D.clc_project_name_full,D.status_id,vlv.description as status,ut.clc_user_name, " +
                  "Dp.project_id FROM drawing D " +
                  "INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id " +
                  "LEFT OUTER JOIN [user_table] ut on D.created_by_id=ut.user_id " +
                  "INNER JOIN  value_lists_values vlv on D.status_id=vlv.vl_values_id " +
                  "WHERE D.ol_client_id =1 "

            If s_Project_Id <> "" Then
                s_query += "AND DP.project_id = '" & s_Project_Id.Replace("'", "''") & "' "
            End If

            ' The blank first entry inserted by fp_fillCombo has empty text, so selecting it adds
            ' no condition.
            If ddlfilterStatus.SelectedItem.Text <> "" Then
                s_query += "AND D.status_id = '" & ddlfilterStatus.SelectedItem.Value.Replace("'", "''") & "' "
            End If

            If ddlfilterCreatedBy.SelectedItem.Text <> "" Then
                s_query += "AND D.created_by_id = '" & ddlfilterCreatedBy.SelectedItem.Value.Replace("'", "''") & "' "
            End If

            '**Code Added for Date Range Selector

            Dim fromDate As Date
            Dim toDate As Date
            If Not String.IsNullOrEmpty(Convert.ToString(drDrawing.FromDate)) Then
                fromDate = CDate(Convert.ToString(drDrawing.FromDate).Trim)
            Else
                ' With no from-date, the lower bound falls back to a fixed early date;
                ' "01/01/1990" reads the same whether the culture puts day or month first.
                fromDate = CDate("01/01/1990")
            End If
            If Not String.IsNullOrEmpty(Convert.ToString(drDrawing.ToDate)) Then
                toDate = CDate(Convert.ToString(drDrawing.ToDate).Trim)
            Else
                ' With no to-date, the bound is the start of tomorrow, so BETWEEN still includes
                ' drawings issued at any time today.
                toDate = gf_GetMeDate(DateAdd(DateInterval.Day, 1, Date.Today).ToString)
            End If
            ' Both bounds use the invariant "yyyyMMdd HH:mm:ss" form, so the SQL literal does not
            ' depend on the server culture.
            s_query += "AND	D.date_issued BETWEEN '" & fromDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & toDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' "


            s_query += " ORDER BY D.date_issued DESC;"


            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), s_query)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' The first row is the most recently issued drawing because of the DESC
                    ' ordering; hdn_drawingID is left unchanged, so deletion still targets the id
                    ' that came in the query string.
                    ViewState("DrawingID") = dt.Rows(0)("drawing_id")
                End If
                gridDrawing.DataSource = dt
                gridDrawing.DataBind()
            End If
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub fp_fillCombo()
        Try


            Dim s_Project_Id As String = ViewState("Project_ID")

            ' Only Nothing and "&nbsp;" count as no project here. In that case both lists are
            ' built from drawing_project rows whose project_id is NULL.
            If s_Project_Id = Nothing Or s_Project_Id = "&nbsp;" Then
                s_Project_Id = ""
            End If

            Dim s_query As String = ""

            s_query = "SELECT DISTINCT U.clc_user_name , D.created_by_id" & _
                      " FROM drawing D INNER JOIN [user_table] U ON D.created_by_id = U.user_id" & _
                      " INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id " & _
                      " LEFT JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id" & _
                      " WHERE D.ol_client_id = 1 "
            If s_Project_Id <> "" Then
                s_query += "AND DP.project_id = '" & s_Project_Id.Replace("'", "''") & "' "
            Else
                s_query += "AND DP.project_id is NULL "
            End If

            s_query += "ORDER BY U.clc_user_name ASC;"

            Dim dt As New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), s_query)

            ' The blank first row has empty text and Guid.Empty as its value; fp_FillGridDrawing
            ' checks the text, so this row means no creator filter.
            Dim newRow As DataRow
            newRow = dt.NewRow()
            newRow.Item(1) = Guid.Empty
            newRow.Item(0) = ""
            dt.Rows.InsertAt(newRow, 0)

            ddlfilterCreatedBy.DataSource = dt
            ddlfilterCreatedBy.DataTextField = "clc_user_name"
            ddlfilterCreatedBy.DataValueField = "created_by_id"
            ddlfilterCreatedBy.DataBind()
            ' DataBind has already copied the rows into the list items, so the table can be
            ' disposed.
            dt.Dispose()


            '** Drawing Status Filter **
            s_query = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM drawing D" & _
                      " INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id" & _
                      " INNER JOIN value_lists_values VLV ON D.status_id = VLV.vl_values_id" & _
                      " WHERE D.ol_client_id = 1 "
            If s_Project_Id <> "" Then
                s_query += "AND DP.project_id = '" & s_Project_Id.Replace("'", "''") & "' "
            Else
                s_query += "AND DP.project_id is NULL "
            End If

            s_query += "ORDER BY VLV.description ASC;"

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), s_query)

            ' The status list gets the same blank first row, here with the column order
            ' description, then vl_values_id.
            newRow = dt.NewRow()
            newRow.Item(0) = ""
            newRow.Item(1) = Guid.Empty
            dt.Rows.InsertAt(newRow, 0)
            ddlfilterStatus.Items.Add("")
            ddlfilterStatus.DataSource = dt
            ddlfilterStatus.DataTextField = "description"
            ddlfilterStatus.DataValueField = "vl_values_id"
            ddlfilterStatus.DataBind()
            dt.Dispose()

        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub _deleteDrawing()
        Try
            Dim clsD As New drawing

            Dim clsDp As New drawing_project

            Dim clsDc As New drawing_contact

            Dim DrawingID As String = hdn_drawingID.Value
            ' The owner comes from the database rather than from the createUserID query value used
            ' for the hidden flags. Guid.Parse throws on a hidden field that is not a GUID, and
            ' the catch rethrows it.
            Dim cmdOwner As New System.Data.SqlClient.SqlCommand("SELECT created_by_id FROM drawing WHERE drawing_id = @drawing_id", HttpContext.Current.Session("cnGlobal"))
            cmdOwner.Parameters.AddWithValue("@drawing_id", Guid.Parse(DrawingID))
            ' An owner of NULL becomes "" and counts as not the creator; the GUID strings are
            ' compared ignoring case.
            Dim isCreator As Boolean = String.Equals(Convert.ToString(cmdOwner.ExecuteScalar()), Convert.ToString(Session("gs_user_id")), StringComparison.OrdinalIgnoreCase)
            ' Without the matching right, the method returns silently, with no message and no
            ' deletion.
            If (isCreator And Session("DrawingSec")(3) = 0) Or (Not isCreator And Session("DrawingSec")(4) = 0) Then Exit Sub

            ' The drawing row goes first, then its project and contact link rows; each call
            ' receives the id both as a Guid and as the original string.
            clsD.Delete_drawing(Guid.Parse(DrawingID))
            clsDp.Delete_drawing_project(Guid.Parse(DrawingID), DrawingID)
            clsDc.Delete_drawing_contact(Guid.Parse(DrawingID), DrawingID)
            Session("_currwindowLog") = "pnlDrawing"
            ' Closes the popup and asks the opener to refresh its Drawing view; the try/catch
            ' absorbs errors when there is no opener or it has no refreshPage.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Drawing');}catch(e){}", True)
        Catch ex As Exception
            Throw

        End Try


    End Sub

#End Region

#Region "Page Specific Controls"

    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles donBtn.Click

    End Sub

    Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkDel.Click
        _deleteDrawing()
    End Sub

    Protected Sub ddlfilterCreatedBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlfilterCreatedBy.SelectedIndexChanged
        ' Page_Load's postback branch has already bound the grid with the new selection. This
        ' binds it again, and the repeated "_func" key means ScriptManager emits the refresh
        ' script only once.
        fp_FillGridDrawing()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", "RefreshbottomGrid('" + HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("Project_ID"))) + "');", True)
    End Sub

    Protected Sub ddlfilterStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlfilterStatus.SelectedIndexChanged
        ' Same flow as the creator filter: the grid is rebound and the refresh script is
        ' registered under the shared key.
        fp_FillGridDrawing()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", "RefreshbottomGrid('" + HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("Project_ID"))) + "');", True)
    End Sub

    ''' <summary>
    ''' hdnModule carries the return query string for the client. FromList adds a requestFrom that
    ''' points to the drawing list form, and with neither parameter present the field keeps its
    ''' existing value.
    ''' </summary>
    Private Sub ProjectDrawingDetailView_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        'to track if it coming from form or list view
        If Request.QueryString("FromList") IsNot Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/DrawingList.aspx"
        Else
            If Request.QueryString("LogPage") IsNot Nothing Then
                hdnModule.Value = "?page=" & Request.QueryString("LogPage")
            End If
        End If
    End Sub
#End Region
End Class

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI

Partial Public Class ProjectDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows one project's tabbed detail view. On every request it checks the session; a mismatch
    ''' ends the response with the timeout message. It works out the current project id from the
    ''' query string or session, and on first load picks the starting tab through a client show_Page
    ''' script. It also copies the project's number, name and client into session and into hidden
    ''' fields that the client script reads. Page_PreRender reads the Projects security array that
    ''' Page_Load stores in session. The link handlers go to the list or search pages, or add,
    ''' duplicate or delete the current project; after a delete, another project is chosen to
    ''' display.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A mismatch between the stored ID and the current session id writes the timeout text and
        ' stops the response before any later step runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' register flavor info in hidden var
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        hdnAOMode.Value = CType(Session("Mode"), String)

        ' Comparing a String with Nothing in VB also treats an empty value as Nothing, so only a
        ' non-empty projid replaces the current project; pidOnDemand, set when a project is opened
        ' by pid below, is the fallback when pid is empty.
        If Request.QueryString("projid") <> Nothing Then
            Session("pid") = Request.QueryString("projid")
        End If

        If Session("pid") Is Nothing Then
            Session("pid") = Session("pidOnDemand")
        End If
        ' On postbacks nothing below runs; the session entries and hidden fields set on first load
        ' are reused as they are.
        If Not IsPostBack Then
            ' Page_PreRender reads this array by position on every request, postbacks included.
            Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
            ' Track first tab.
            fp_SetCureentTab()
            ' we are in this page from ssearch this if statement will be true.
            If Request.QueryString("cancel") IsNot Nothing AndAlso Request.QueryString("cancel") <> "" Then
                ' The cancel value comes back from search or sub-pages, for example lnkFind's
                ' cancel=detailstab. Some tabs need an exact match and others use Contains, so
                ' logs, slips, checklists and billing also accept a suffix such as "logsTab^^x".
                If Request.QueryString("cancel") = "detailstab" Then

                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectDetails.aspx','detailstab')", True)

                ElseIf Request.QueryString("cancel") = "generalTab" Then

                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectGeneral.aspx','generalTab')", True)

                ElseIf Request.QueryString("cancel") = "documentsTab" Then

                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectDocuments.aspx','documentsTab')", True)

                ElseIf Request.QueryString("cancel").Contains("logsTab") Then
                    If Request.QueryString("cancel").Contains("^^") Then
                        ' For "logsTab^^Notes", Split returns {"logsTab","Notes"}, and element 1
                        ' is handed to the client through hdnlogsTab.
                        Dim arrCancel As String() = Split(Request.QueryString("cancel"), "^^")
                        hdnlogsTab.Value = arrCancel(1)
                    End If
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectLogs.aspx','logsTab')", True)

                ElseIf Request.QueryString("cancel") = "eventsTab" Then

                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectEvents.aspx','eventsTab')", True)

                ElseIf Request.QueryString("cancel").Contains("slipstab") Then

                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectSlips.aspx','slipstab')", True)

                ElseIf Request.QueryString("cancel").Contains("checklistsTab") Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('ProjectCheckLists.aspx','checklistsTab')", True)

                ElseIf Request.QueryString("cancel").Contains("billingTab") Then
                    If Request.QueryString("cancel").Contains("^^") Then
                        Dim arrCancel As String() = Split(Request.QueryString("cancel"), "^^")
                        ' Maps the suffix to the values hdnFromInvoice uses: Invoices gives
                        ' "true", Transaction gives "tran", Options gives "options". Any other
                        ' suffix leaves the field unchanged.
                        If arrCancel(1) = "Invoices" Then
                            hdnFromInvoice.Value = "true"
                        ElseIf arrCancel(1) = "Transaction" Then
                            hdnFromInvoice.Value = "tran"
                        ElseIf arrCancel(1) = "Options" Then
                            hdnFromInvoice.Value = "options"
                        End If

                    End If
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('../Billing/ProjectBilling.aspx','billingTab')", True)
                End If
            End If

            ' After adding a project, pnum and pname are already in session, so the header is
            ' built from them. The flag is cleared so later loads take the normal path.
            If Session("pagename") <> "add_new" Then

                ' Only a pid parameter causes a database lookup. Single quotes are doubled before
                ' the id is placed in the SQL text.
                If Request.QueryString("pid") <> Nothing Then
                    Session("pid") = Request.QueryString("pid")
                    Session("pidOnDemand") = Session("pid")
                    Dim strSql As String = "SELECT project_number,project_name,project.contact_id,c.contact_name FROM project left join contact c on c.contact_id=project.contact_id WHERE project_id='" & Replace(CStr(Session("pid")), "'", "''") & "';"
                    Dim dtNameProj As New DataTable
                    dtNameProj = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
                    If Not dtNameProj Is Nothing AndAlso Not dtNameProj.Rows.Count = 0 Then
                        ' Appending "" turns a DBNull number or name into an empty string.
                        Session("pnum") = dtNameProj.Rows(0).Item("project_number") & ""
                        Session("pname") = dtNameProj.Rows(0).Item("project_name") & ""
                        txtprojectname.Text = Session("pnum") & ":" & Session("pname")
                        ' These values come from a left join, so a project with no contact stores
                        ' DBNull here.
                        Session("clientname") = dtNameProj.Rows(0).Item("contact_name")
                        Session("clientid") = dtNameProj.Rows(0).Item("contact_id")
                    End If
                Else
                    txtprojectname.Text = Session("pnum") & ":" & Session("pname")
                End If
            Else

                txtprojectname.Text = Session("pnum") & ":" & Session("pname")
                Session("pagename") = ""
            End If
            hdnProjectName.Value = Session("pname")
            hdnProjectNumber.Value = Session("pnum")

            txtprojectname.ToolTip = txtprojectname.Text
            ' The tooltip keeps the full "number:name" text, while the box shows only the first 55
            ' characters.
            If txtprojectname.Text.Length > 55 Then
                txtprojectname.Text = txtprojectname.Text.Substring(0, 55 - 0)
            End If

            hdncurrentID.Value = Session("pid")
            ' The id list from the last project list view is passed to the client; when there is
            ' none, the list holds only the current id.
            If Not Session("ProjectListIDs") Is Nothing Then
                hdnIDcollection.Value = Session("ProjectListIDs")
            Else
                hdnIDcollection.Value = Session("pid")
            End If

            ' Both checks can only switch the slip flags to "false". One compares with the string
            ' "0" and the other with False.
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = "0" Then
                hdnSlipsView.Value = "false"
            End If
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") = False Then
                hdnSlipsViewHrs.Value = "false"
            End If

            ' This runs after the billingTab cancel branch, so an explicit FromInvoice value
            ' replaces what the suffix set.
            If Request.QueryString("FromInvoice") IsNot Nothing Then
                hdnFromInvoice.Value = Request.QueryString("FromInvoice")
            End If

            ' Display the reference dialog box based on the query string.
            If Request.QueryString("PanelToShow") IsNot Nothing Then
                ' This goes through ClientScript under the key "Function Call", not the
                ' ScriptManager key "tab", so it does not displace a tab script registered
                ' earlier. Both values are JavaScript-encoded before they are placed in the
                ' script.
                If Request.QueryString("PanelToShow").Trim = "ProjectLogs.aspx" Then
                    ' Pass query string for selecting in innerlink.
                    Me.Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript> show_Page('" + HttpUtility.JavaScriptStringEncode(Request.QueryString("PanelToShow")) + "','logsTab','" + HttpUtility.JavaScriptStringEncode(Request.QueryString("InnerLink")) + "'); </script>")
                ElseIf Request.QueryString("PanelToShow").Trim = "ProjectBilling.aspx" Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript> show_Page('../Billing/" + HttpUtility.JavaScriptStringEncode(Request.QueryString("PanelToShow")) + "','billingTab','" + HttpUtility.JavaScriptStringEncode(Request.QueryString("InnerLink")) + "'); </script>")
                End If
            End If

            ' First load finishes on this page only when the session pid parses as a GUID. A
            ' missing or malformed id redirects to the project list.
            If Session("pid") IsNot Nothing Then
                Dim strProjectId As String = Session("pid").ToString().Trim()
                Dim projectIdTest As New Guid()
                If Guid.TryParse(strProjectId, projectIdTest) Then ' Validation added
                    Exit Sub
                End If
            End If
            Response.Redirect("ProjectList.aspx?Page=Project")
        End If

    End Sub

    Private Sub ff_DeleteAllProject()

        Dim objProj As New Project

        ' Deletes using the id held in projecttobedeletedID, not the current pid, and then blanks
        ' that entry.
        Project.gf_DeleteAllProject(Session("projecttobedeletedID"))
        Session("projecttobedeletedID") = String.Empty
    End Sub

    ' Track first tab.
    Private Sub fp_SetCureentTab(Optional ByVal pageName As String = "")
        Dim strT As String = ""
        ' _setTab names a page without its extension. For example, _setTab=ProjectBilling becomes
        ' "../Billing/ProjectBilling.aspx" with button billingTab. A name that matches nothing
        ' still produces a show_Page call with an empty button name.
        If Not Request.QueryString("_setTab") Is Nothing Then
            strT = Request.QueryString("_setTab").Trim + ".aspx"
            Dim btnName As String = ""
            If strT = "ProjectDetails.aspx" Then
                btnName = "detailstab"
            ElseIf strT = "ProjectGeneral.aspx" Then
                If Not Me.Page.Request.QueryString("PanelToShow") Is Nothing Then
                    ' The General tab passes PanelToShow on to the sub-page in its URL.
                    strT = strT & "?PanelToShow=" & Me.Page.Request.QueryString("PanelToShow")
                End If
                btnName = "generalTab"
            ElseIf strT = "ProjectLogs.aspx" Then
                btnName = "logsTab"
            ElseIf strT = "ProjectDocuments.aspx" Then
                btnName = "documentsTab"
            ElseIf strT = "ProjectEvents.aspx" Then
                btnName = "eventsTab"
            ElseIf strT = "ProjectCheckLists.aspx" Then
                btnName = "checklistsTab"
            ElseIf strT = "ProjectSlips.aspx" Then
                btnName = "slipstab"
            ElseIf strT = "ProjectBilling.aspx" Then
                strT = "../Billing/ProjectBilling.aspx"
                btnName = "billingTab"
                If Not Request.QueryString("BillingTab") Is Nothing Then
                    hdnBillinTab.Value = Request.QueryString("BillingTab")
                End If
            End If
            ' Uses the same "tab" key as the cancel branches in Page_Load, which run after this
            ' call. ScriptManager ignores a second script with the same type and key, so _setTab
            ' wins over cancel.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & HttpUtility.JavaScriptStringEncode(strT) & "','" & btnName & "');", True)
        End If
    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        ' The security array is read by position: 12 for delete, 7 for save and 16 for duplicate,
        ' where "0" means denied. The Boolean is stored in the hidden field as "False" or "True".
        If Session("ProjectSec")(12) = "0" Then 'Delete
            hdnCanDeletePro.Value = False
        Else
            hdnCanDeletePro.Value = True
        End If

        If Session("ProjectSec")(7) = "0" Then 'Save
            hdnCanCreatProj.Value = False
        Else
            hdnCanCreatProj.Value = True
        End If

        If Session("ProjectSec")(16) = "0" Then 'Duplicate
            hdnCanDupeProj.Value = False
        Else
            hdnCanDupeProj.Value = True
        End If

    End Sub

    Protected Sub lnkcmd_mylist_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkcmd_mylist.Click
        Session("lnkAll_MyList_Active") = "True"
        ' Server.Transfer ends processing of this request, so nothing after it runs.
        Server.Transfer("projectList.aspx?ListType=MyList&Page=Project")
    End Sub

    Protected Sub lnk_deleteProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnk_deleteProject.Click
        fp_DeleteProject()
    End Sub

    Private Sub fp_DeleteProject()
        ' Guid.Parse expects pid to be a GUID string, which Page_Load checks on first load; any
        ' other value makes it throw.
        Dim isDeleted As Boolean = Project.gf_DeleteAllProjectDetails(Guid.Parse(Session("pid")))
        If isDeleted = False Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "AlertProjectNotDelete();", True)

        Else
            ' Change Saved View for Project load with MyList
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Projects, "MyList", "")

            Dim strSql As String
            ' This runs only after the details delete reports success.
            ff_DeleteAllProject()

            strSql = "SELECT COUNT(project_id) FROM project;"
            ' The scalar count is stored back into the same string and then converted with CInt.
            strSql = gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
            ' With no projects left, the current-project session entries are cleared and the
            ' browser goes to the list.
            If CInt(strSql) = 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "window.location='../Project/ProjectList.aspx?Page=Project'", True)
                Session("pid") = Nothing
                Session("pnum") = Nothing
                Session("pname") = Nothing

            Else

                ' Otherwise the first active project created by the current user becomes current
                ' and the page reloads. If the user has none, no navigation script is registered.
                strSql = "SELECT project_number,project_name,clc_project_type_name,clc_contact_name,clc_project_leader_name,status,project_type_display, project_id FROM Project WHERE status='Active' AND created_by_id='" & Session("gs_user_id") & "'"

                Dim dtProject As New DataTable
                dtProject = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
                If dtProject IsNot Nothing AndAlso dtProject.Rows.Count <> 0 Then
                    Session("pid") = dtProject.Rows(0).Item("project_id").ToString
                    Session("pnum") = dtProject.Rows(0).Item("project_number").ToString
                    Session("pname") = dtProject.Rows(0).Item("project_name").ToString
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "window.location='../Project/ProjectDetailView.aspx?Page=Project'", True)
                End If
            End If
        End If
    End Sub

    Protected Sub lnknew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnknew.Click
        Project.gp_AddNewProject()
    End Sub

    Protected Sub lnklist_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnklist.Click
        Server.Transfer("projectList.aspx?ListType=List&Page=Project")
    End Sub

    Private Sub lnkCreateDuplicateProject_Click(sender As Object, e As EventArgs) Handles lnkCreateDuplicateProject.Click
        Try
            ' The source project's id is found by the number in hdnProjectNumber, which was filled
            ' on first load. The new number comes from the postback event argument.
            Dim id As String = gf_ExecuteQueryScalar("SELECT Project_id FROM Project WHERE Project_number='" + Replace(hdnProjectNumber.Value, "'", "''") + "';", HttpContext.Current.Session("cnGlobal"))
            Dim strProjNumber = Me.Page.Request.Params.Get(postEventArgumentID)
            Dim DupliStatus As Boolean = False

            Project.gf_DuplicateProject(id, strProjNumber, DupliStatus)
            ' Success is recognised only by gf_DuplicateProject having started a redirect. With no
            ' redirect, or on any exception, the same failure alert is registered.
            If Not Response.IsRequestBeingRedirected Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "dupmsg", "alert('The project could not be duplicated.');", True)
            End If
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "dupmsg", "alert('The project could not be duplicated.');", True)
        End Try
    End Sub

    Protected Sub lnkFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkfind.Click
        Session("lnkAll_MyList_Active") = "False"
        ' cancel=detailstab makes the cancel branch in Page_Load reopen the details tab when the
        ' user comes back from search.
        Response.Redirect("~/Search/ProjectSearch.aspx?Page=Project&requestFrom=../Project/ProjectDetailView.aspx&cancel=detailstab")
    End Sub

    Protected Sub lnkReFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkrefind.Click
        Session("lnkAll_MyList_Active") = "False"
        ' Same as Find, but adds Refined=true for the search page.
        Response.Redirect("~/Search/ProjectSearch.aspx?Page=Project&requestFrom=../Project/ProjectDetailView.aspx&Refined=true&cancel=detailstab")
    End Sub

End Class

' Handles every request for a time-and-expense filter page that lists entries in a grid. A request
' without a valid session is cut off with an expiry message. On first load the handler restores
' the rows-per-page setting, fills the filter drop-downs, puts back filter choices kept in
' session, then loads the sort order and fills the grid. On postback the event source name set on
' the client picks the action: rebuilding or loading pages, refreshing the grid, or splitting
' slips. User security is applied at the end of every request, even one that fails or is ended
' early.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Reflection
Partial Public Class TEFilter
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' A session whose stored ID differs from the current session ID counts as expired;
            ' Response.End stops the page, but the Finally block below still runs.
            If Session("ID") <> Session.SessionID Then
                Me.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            'Flavor Setting
            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)
            If TimeLockRegLic.gs_ProdFlavorFullName = "BASIC" Then
                Response.Write("Feature not available in this edition")
            End If
            If IsPostBack = False Then
                Dim strSettingKey As String
                ' The setting key joins the declaring class name, the grid's ID and the user ID,
                ' so each user keeps their own rows-per-page choice for this grid.
                strSettingKey = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "_" & gridTimeExpense.ID & "_" & Session("gs_user_Id")
                ddlrowsno.SelectedValue = gf_GetSettings("", strSettingKey, "", "String")

            End If
            ' Copied on every request so the client script and the page arithmetic in the
            ' CreatePagination branch use the current page size.
            hdnPageSize.Value = ddlrowsno.SelectedValue
            If Page.IsPostBack = False Then
                fp_FillEmployeeDD()
                fp_FillProjectDD()
                ' Phases start unfiltered; once a saved project is restored they are refilled for
                ' that project, so the saved phase must be restored after it.
                fp_FillProjectPhase("")
                fp_FillProjectJobCode()
                fp_FillProjectStatus()
                fp_FillType()
                ' Errors while restoring are swallowed so the grid still fills, for example when a
                ' saved value is no longer in a list; any restores after the failing one are
                ' skipped.
                Try
                    If Session("TEFilter_txtFromDate") IsNot Nothing Then
                        Dim tbFromdate As TextBox = CType(drSlipsDate.FindControl("txtfromdate"), TextBox)
                        tbFromdate.Text = AOCulture.gf_ApplyDateFormat(CStr(Session("TEFilter_txtFromDate")))
                    End If

                    If Session("TEFilter_txtdateto") IsNot Nothing Then
                        Dim tbDateTo As TextBox = CType(drSlipsDate.FindControl("txttodate"), TextBox)
                        tbDateTo.Text = AOCulture.gf_ApplyDateFormat(CStr(Session("TEFilter_txtdateto")))
                    End If
                    ' A session key that was never set compares equal to an empty string here, so
                    ' its drop-down keeps its default.
                    If Session("TEFilter_ddlStatus") <> "" Then
                        ddStatus.SelectedValue = Session("TEFilter_ddlStatus")
                    End If
                    If Session("TEFilter_ddEmployee") <> "" Then
                        ddEmployee.SelectedValue = Session("TEFilter_ddEmployee")
                    End If
                    If Session("TEFilter_ddlType") <> "" Then
                        ddType.SelectedValue = Session("TEFilter_ddlType")
                    End If
                    If Session("TEFilter_ddlProjectNo") <> "" Then
                        ddProject.SelectedValue = Session("TEFilter_ddlProjectNo").ToString
                        ' The project number and project name lists share the same value, so both
                        ' show the saved project.
                        ddProjectName.SelectedValue = Session("TEFilter_ddlProjectNo").ToString
                        fp_FillProjectPhase(ddProject.SelectedValue)
                    End If
                    If Session("TEFilter_ddlProjectPhase") <> "" Then
                        ddProjectPhase.SelectedValue = Session("TEFilter_ddlProjectPhase").ToString
                    End If
                    If Session("TEFilter_ddlProjectJobcode") <> "" Then
                        ddProjectJobcode.SelectedValue = Session("TEFilter_ddlProjectJobcode").ToString
                    End If
                Catch ex As Exception

                End Try
                ' The sort order is read before the first grid fill so the initial page uses it.
                fp_getGridSortOrder()
                fp_FillGrid(0)
                Session("IMAGE_PATH") = "../AO_Images/"

            Else
                If Request.Form(postEventSourceID).Trim() = "CreatePagination" Then
                    ' The event argument is divided by the page size for the page number, and the
                    ' page size is subtracted for the start index: argument 60 with size 20 gives
                    ' page 3 starting at 40.
                    hdnPageNo.Value = CType(CDbl(Request.Form(postEventArgumentID)) / CDbl(hdnPageSize.Value), String)
                    ViewState("startIndex") = CDbl(Request.Form(postEventArgumentID)) - CDbl(hdnPageSize.Value)
                    hdnSelectedPage.Value = ViewState("startIndex")
                    ViewState("CreateOrLoadPage") = "Create Page"
                    fp_FillGrid(0)
                ElseIf Request.Form(postEventSourceID).Trim() = "LoadPages" Then

                    ' For LoadPages the argument is used directly as the start index.
                    ViewState("startIndex") = Request.Form(postEventArgumentID)
                    hdnSelectedPage.Value = ViewState("startIndex")
                    ViewState("CreateOrLoadPage") = "Load Page"
                    fp_FillGrid(0)
                End If
                If (Page.Request.Params.Get(postEventSourceID) = "RefreshGrid") Then
                    fp_FillGrid(0)
                End If
            End If
            ' Runs on every request so the date range control always posts back and the page
            ' carries the date format.
            drSlipsDate.PostBackRequired = True
            AOCulture.gf_AddDateFormatInfo(Me)
            If IsPostBack = False Then
                ' The page view is recorded only on first load, not on each postback.
                AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "TEFilter", "")
            End If
            If IsPostBack = False Then
                Dim strSettingKey As String
                strSettingKey = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "_" & gridTimeExpense.ID & "_" & Session("gs_user_Id")
                ddlrowsno.SelectedValue = gf_GetSettings("", strSettingKey, "", "String")

            End If
            If Page.IsPostBack = True Then
                If Not IsNothing(Request.Form(postEventSourceID)) Then
                    If Request.Form(postEventSourceID).Trim = "btnUpdateSlips" Then
                        Dim arrParams As Array
                        ' The argument is a comma-separated list, split and passed whole to
                        ' fp_SplitSlips.
                        arrParams = Request.Form(postEventArgumentID).Trim.Split(","c)
                        fp_SplitSlips(arrParams)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Rethrowing with Throw keeps the original stack trace.
            Throw
        Finally
            Time_Expense.SetUserSecurity(Me)
        End Try
    End Sub
End Class

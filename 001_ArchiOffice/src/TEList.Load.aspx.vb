Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.HelperClasses
Imports System.Web
Imports AjaxControlToolkit
Imports Jayrock.Json.Conversion
Imports System.Web.Script.Serialization
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class TEList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Response.End stops this request here, so nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'save selected page size
        hdnPageSize.Value = ddlrowsno.SelectedValue

        'init page size
        If Not Me.IsPostBack Then
            ' The key combines the class name, the grid ID and the user ID, so each user keeps a
            ' separate saved page size for this grid.
            Dim sPKey As String = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "_" & gridTE.ID & "_" & Session("gs_user_Id")
            ddlrowsno.SelectedValue = gf_GetSettings("", sPKey, "", "String")
        End If

        hdnAOMode.Value = Session("Mode") 'used by dialoganimator to fix when animating

        'save flavor for second ID
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)

        'save product mode for page
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)

        ' This only runs on the first request, so the page view is recorded once per visit and not
        ' on every postback.
        If Not Page.IsPostBack Then
            'save page view information
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "TEList", "")
            HttpContext.Current.Session("DetailPage") = Security.SecModules.TimeExpense.ToString
        End If

        'secure page
        Try
            Time_Expense.SetUserSecurity(Me)
            If (Not Me.Page.IsPostBack) Then
                ' The default sort is set before fp_getGridSortOrder runs, so it is in place when
                ' that call starts.
                ViewState("OrderBy") = "slip_date "
                fp_getGridSortOrder()
                ' bind grid and get all data not just the page
                BindGrid(False, False, False)
            End If
        Catch exp As Exception
            Throw
        End Try

        'if you selected a checkbox and confirmed a message dialog
        If Me.Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
            ' Event names are matched exactly and are case-sensitive, after trimming.
            If Request.Form(postEventSourceID).Trim = "btnUpdateSlips" Then
                Dim values As Array
                ' An empty argument still yields a one-element array holding an empty string.
                ' Elements keep any spaces that follow the commas.
                values = Request.Form(postEventArgumentID).Trim.Split(",")
                fp_SplitSlips(values) ' update the checked seleted slips
            End If

            If Request.Form(postEventSourceID).Trim = "deleteTimeExpense" Then
                ' The handler is called directly with Nothing for both sender and event arguments,
                ' so it must not use either.
                btnDelete_Click(Nothing, Nothing)
            End If

            'if you re creating the pagination to display the pages
            'where is the post back of current page
            If Request.Form(postEventSourceID).Trim = "CreatePagination" Then
                ' The argument is the end index of the requested page. Dividing it by the page
                ' size gives the page number, and subtracting the page size gives the start index.
                ' With an argument of 60 and a page size of 20, this is page 3 and the start index
                ' is 40.
                hdnPageNo.Value = Request.Form(postEventArgumentID) / hdnPageSize.Value
                Me.ViewState("startIndex") = Request.Form(postEventArgumentID) - hdnPageSize.Value
                ' This field holds the start index of the page, not the page number.
                hdnSelectedPage.Value = Me.ViewState("startIndex")
                Me.ViewState("CreateOrLoadPage") = "Create Page"

                'bindgrid with page data
                BindGrid(True, False, False)
            ElseIf Request.Form(postEventSourceID).Trim = "LoadPages" Then
                ' Unlike CreatePagination, the argument here is already the start index, so it is
                ' stored without any arithmetic.
                Me.ViewState("startIndex") = Request.Form(postEventArgumentID)
                hdnSelectedPage.Value = Me.ViewState("startIndex")
                Me.ViewState("CreateOrLoadPage") = "Load Page"

                'bindgrid with page data
                BindGrid(True, False, False)
            End If

        End If

    End Sub
End Class

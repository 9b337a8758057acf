' Shows a filterable, sortable, paged grid of invoice rows returned by
' Invoice.gf_GetBillingOutstandings, with count and amount totals, plus actions to preview, email,
' print and record payments against them. On the first request Page_Load checks the session, fills
' the filter dropdowns from SQL, restores the saved page size and sort, and binds the grid; on
' postbacks it dispatches by the posted event target. Every filter change, page change, sort or
' date clear ends in fillGrid, which turns control values into nullable arguments and binds the
' result sorted by ViewState("sortBy"). The sorting handler writes that sort to ViewState and to a
' per-user setting, and fp_getGridSortOrder reads the setting back on the next first load. The
' email and print actions read the chkSelect checkboxes of the rows currently bound and pass the
' chosen invoices to Invoice methods.
#Region " Option Statements"
Option Explicit On
#End Region

#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class Billing_Outstanding
    Inherits System.Web.UI.Page

#Region "Form Level Variables"
#End Region

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'this check prevents consequences of going back using browser back button after logging out
        If Session("ID") <> Context.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False 'This need to be False to maintain the values of filterpanel positions 
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Both hidden fields are registered on every request, postback or not, so client script
        ' can always read them.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Dim strCntGridID As String
        Dim blnSendEmailCalled As Boolean

        If Not IsPostBack Then

            ' The key combines the declaring class name, the grid ID and the user ID, for example
            ' "Billing_Outstanding_outstandingGrd_" followed by the user ID.
            ' ddlrowsno_SelectedIndexChanged builds the same key when it saves, so the two must
            ' stay identical.
            strCntGridID = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "_" & outstandingGrd.ID() & "_" & Session("gs_user_Id")
            ddlrowsno.SelectedValue = gf_GetSettings(String.Empty, strCntGridID)

            ' The projects security string is loaded once per session and cached. Later requests
            ' reuse the cached copy.
            If Session("ProjectSec") Is Nothing Then
                Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
            End If

            ' A "0" at position 77 of the security string sets hdnPrintInvoice to "0". Position 79
            ' does the same for hdnViewInv. Otherwise the hidden fields keep their markup values.
            If Session("ProjectSec")(77) = "0" Then
                hdnPrintInvoice.Value = "0"
            End If

            If Session("ProjectSec")(79) = "0" Then
                hdnViewInv.Value = "0"
            End If

            ' The order matters. The filters must be bound before fillGrid reads their selected
            ' values, and fp_getGridSortOrder must set ViewState("sortBy") before fillGrid sorts
            ' with it.
            fpFillFilters()
            fp_getGridSortOrder()
            fillGrid()

        Else
            Dim sEventTarget As String

            ' postEventSourceID names the __EVENTTARGET form field, which holds the target passed
            ' to __doPostBack by client script. Its argument comes from postEventArgumentID.
            sEventTarget = Me.Page.Request.Params.Get(Me.postEventSourceID)
            If sEventTarget = "generateInvoice" Then
                Invoice.gf_PreviewInvoice(Me.Page.Request.Params.Get(Me.postEventArgumentID), False)
                ' A True AbortTemplateLoad flag suppresses the report window for this one request
                ' and is reset. Otherwise the report center opens in a new window.
                If Session("AbortTemplateLoad") = True Then
                    Session("AbortTemplateLoad") = False
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Chr(34) & "','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

            If Request.Form(postEventSourceID).Trim = "sendEmails" Then
                ' The posted argument must be a Boolean string such as "true" or "false". It
                ' becomes openMultiWindow in fp_EmailInvoices, where True keeps several invoices
                ' from being attached to a single email.
                blnSendEmailCalled = CBool(Request.Form(postEventArgumentID).Trim)
                fp_EmailInvoices(True, "Client", "EMAIL", blnSendEmailCalled)
            End If

            If sEventTarget = "startTxt" Then
                fillGrid()
            End If
        End If

        ' The date formatting is removed from startTxt and toTxt here and applied again in
        ' Page_PreRender. Code that runs between the two, including fillGrid in the event
        ' handlers, reads the textboxes without the display format.
        Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me) 'This call is made on every postback.
        Call AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, startTxt, toTxt)

        If Not IsPostBack Then
            Call AOCulture.gf_SaveUserPageView(Me, Security.SecModules.BillingPayments, "Outstanding")
        End If

    End Sub
#End Region

#Region "Fill Grid"
    Private Sub fillGrid()

        Try
            ' PageSize comes from ddlrowsno each time, so a changed rows-per-page choice takes
            ' effect on the next bind without any other step.
            Me.outstandingGrd.PageSize = CInt(ddlrowsno.SelectedValue)
            Dim ProjectID As System.Nullable(Of Guid)
            Dim Client As System.Nullable(Of Guid)
            Dim PrincipalID As System.Nullable(Of Guid)
            Dim fromDate As Date
            Dim toDate As Date
            Dim paymentMethod As String
            Dim AgingDays As Int16
            Dim ProjectLeader As System.Nullable(Of Guid)
            Dim strDepartment As String
            Dim ClientCompany As String

            'project
            If Not String.IsNullOrEmpty(ddlprojects.SelectedValue) AndAlso Guid.Parse(ddlprojects.SelectedValue) <> Guid.Empty Then
                ProjectID = New Guid(ddlprojects.SelectedValue)
            End If

            'client
            If Not String.IsNullOrEmpty(ddlclients.SelectedValue) AndAlso Guid.Parse(ddlclients.SelectedValue) <> Guid.Empty Then
                Client = New Guid(ddlclients.SelectedValue)
            End If


            'principle
            If Not String.IsNullOrEmpty(ddlprincipal.SelectedValue) AndAlso Guid.Parse(ddlprincipal.SelectedValue) <> Guid.Empty Then
                PrincipalID = New Guid(ddlprincipal.SelectedValue)
            End If

            ' An empty or unparsable start date widens the range to 200 years before today. For
            ' example, if today is in 2024, fromDate becomes midnight of the same day in 1824.
            If Not String.IsNullOrEmpty(startTxt.Text) Then
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(startTxt.Text), fromDate) Then
                    fromDate = Date.Now.AddYears(-200).Date
                End If
            Else
                fromDate = Date.Now.AddYears(-200).Date
            End If

            ' The end date has two fallbacks. An empty box gives today plus 100 years. An
            ' unparsable entry gives Date.MaxValue minus 500 years, which is midnight of 31
            ' December 9499.
            If Not String.IsNullOrEmpty(toTxt.Text) Then
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(toTxt.Text), toDate) Then
                    toDate = Date.MaxValue.AddYears(-500).Date
                End If
            Else
                toDate = Date.Now.AddYears(100).Date
            End If


            'payment method
            If Not String.IsNullOrEmpty(ddlinvmethod.SelectedValue) Then
                paymentMethod = ddlinvmethod.SelectedValue
            Else
                paymentMethod = String.Empty
            End If

            'InvAging
            AgingDays = 0
            ' The blank or "0" aging choice gives 0. Any other value must fit in an Int16, or
            ' CShort throws and the catch below leaves the grid unbound.
            If ddlaging.SelectedValue <> "0" Then
                AgingDays = CShort(ddlaging.SelectedValue)
            End If

            'Project Leader
            If Not String.IsNullOrEmpty(ddlleader.SelectedValue) AndAlso Guid.Parse(ddlleader.SelectedValue) <> Guid.Empty Then
                ProjectLeader = New Guid(ddlleader.SelectedValue)
            End If

            'Department
            If Not String.IsNullOrEmpty(ddlDepartment.SelectedValue) Then
                strDepartment = ddlDepartment.SelectedValue
            End If


            'client company
            If Not String.IsNullOrEmpty(ddlClientCompany.SelectedValue) Then
                ClientCompany = ddlClientCompany.SelectedValue
            End If

            Dim dtData As DataTable = Invoice.gf_GetBillingOutstandings(ProjectID, fromDate, toDate,
                                                                Client, PrincipalID, paymentMethod, AgingDays, ProjectLeader, strDepartment, ClientCompany)

            If dtData IsNot Nothing Then
                ' The DataView sort string is a column name plus ASC or DESC, such as
                ' "invoice_date ASC". ToTable copies the rows in that order, so the grid receives
                ' data that is already sorted.
                Dim dvData As DataView = New DataView(dtData)
                dvData.Sort = CStr(Me.ViewState("sortBy"))
                outstandingGrd.DataSource = dvData.ToTable()
                outstandingGrd.DataBind()
            End If

            ' The count and the three totals come from the full result rather than the visible
            ' page. For example, AMT values of 100 and 250 give an invoice total of 350.
            lblNo.Text = CStr(dtData.Rows.Count)
            lblInvTotals.Text = CStr(fp_SumOrZero(dtData, "Sum(AMT)"))
            lblBalanceDue.Text = CStr(fp_SumOrZero(dtData, "Sum(REMAINING)"))
            lblTotalPaid.Text = CStr(fp_SumOrZero(dtData, "Sum(PAID)"))

            Dim strSeprator, strInvoiceIDs As String

            strSeprator = ","

            ' Each invoice_id is wrapped in single quotes and joined with commas, giving a list
            ' such as 'id1','id2'. The list is stored in Session("lstInvIDs") only when non-empty,
            ' so an empty result keeps the previous list.
            strInvoiceIDs = String.Join(strSeprator, (From d In dtData Let stringValuesInvoiceIDs As String = "'" + Convert.ToString(d.Field(Of System.Nullable(Of Guid))("invoice_id")) + "'" Select stringValuesInvoiceIDs).ToArray)


            If Not String.IsNullOrEmpty(strInvoiceIDs) Then
                Session("lstInvIDs") = strInvoiceIDs
            End If

        Catch exp As Exception
            Trace.Write(exp.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' DataTable.Compute returns DBNull when there are no rows to aggregate. That case is mapped to
    ''' 0, so the totals read 0 instead of blank for an empty result.
    ''' </summary>
    Private Function fp_SumOrZero(ByVal dt As DataTable, ByVal strExpr As String) As Object
        Dim objSum As Object = dt.Compute(strExpr, "")
        If IsDBNull(objSum) Then Return 0
        Return objSum
    End Function

#End Region

#Region "Grids"

    Protected Sub outstandingGrd_PageIndexChanging(sender As Object,
          e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles outstandingGrd.PageIndexChanging

        ' The grid is bound from a fresh query instead of from view state, so after a page change
        ' it must be filled again with the new PageIndex.
        outstandingGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    Protected Sub outstandingGrd_Sorting(sender As Object,
        e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles outstandingGrd.Sorting
        Dim headerClass As String
        Dim headerNo As String
        Dim headerColumnClass As String
        Dim strKey, strValue As String

        ' A first toggle picks the direction for the intermediate fillGrid. Clicking the same
        ' field again flips ASC and DESC, and a new field starts at DESC.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBy") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        fillGrid()
        ' The grid shows the order chosen by the header-class cycle below. That cycle sets
        ' ViewState("sortBy") again, and the final rebind re-sorts with it.
        ViewState("sortBy") = e.SortExpression

        ' The loop starts at column 1, so column 0 never takes part in the header-class changes.
        ' Only columns that have a SortExpression are touched.
        For i = 1 To outstandingGrd.Columns.Count - 1
            If outstandingGrd.Columns(i).SortExpression <> "" Then
                If e.SortExpression = outstandingGrd.Columns(i).SortExpression Then
                    'if Grid header has header class having  gridHeaderNoSort, then replace it by gridHeaderSortDESC
                    If outstandingGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderNoSort") Then
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = outstandingGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        headerColumnClass = i & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
                        'if Grid header has header class having  gridHeaderSortASC, then replace it by gridHeaderSortDESC 
                    ElseIf outstandingGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortASC") Then
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = outstandingGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        headerColumnClass = i & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString() & " DESC"
                        'if Grid header has header class having  gridHeaderSortDESC, then replace it by gridHeaderSortASC 
                    ElseIf outstandingGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortDESC") Then
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = outstandingGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        headerColumnClass = i & "|gridHeaderSortASC"
                        ViewState("sortBy") = e.SortExpression.ToString() & " ASC"
                        'if Grid header has header class having  textalignright, then replace it by textalignright gridHeaderNoSort
                    ElseIf outstandingGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If

                    'if Grid header has header class having  textalignright, then replace it by textalignright gridHeaderNoSort
                ElseIf outstandingGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If

            End If
        Next i

        ' The value is saved as "column|headerClass|sortBy", for example
        ' "4|gridHeaderSortASC|invoice_date ASC". fp_getGridSortOrder splits it on "|" in exactly
        ' that order.
        strKey = "BillingOutstandingSortOrder|" & Session("gs_user_Id").ToString
        strValue = headerColumnClass & "|" & Me.ViewState("sortBy")
        gf_WriteSettings(String.Empty, strKey, strValue)

        ' This re-sorts the table that fillGrid just bound, using the final sortBy. No new query
        ' is made.
        Dim dtSource As DataTable = TryCast(outstandingGrd.DataSource, DataTable)
        If dtSource IsNot Nothing Then
            Dim dt1 As DataTable = dtSource
            If dt1 IsNot Nothing Then
                Dim dataView As DataView = New DataView(dt1)
                dataView.Sort = CStr(Me.ViewState("sortBy"))

                outstandingGrd.DataSource = dataView.ToTable()
                outstandingGrd.DataBind()
            End If
        End If

    End Sub

    Protected Sub outstandingGrd_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles outstandingGrd.RowDataBound
        Try
            ' Header cells get a "Sort by" tooltip built from their column header text. Columns
            ' without header text get none.
            If e.Row.RowType = DataControlRowType.Header Then
                For i = 0 To outstandingGrd.Columns.Count - 1
                    If Not String.IsNullOrEmpty(outstandingGrd.Columns(i).HeaderText) Then
                        e.Row.Cells(i).ToolTip = "Sort by " + outstandingGrd.Columns(i).HeaderText
                    End If
                Next
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then
                For i = 0 To outstandingGrd.Columns.Count - 1
                    ' Tooltips are set before the cells below are shortened, so a truncated cell
                    ' still shows its full text on hover.
                    e.Row.Cells(i).ToolTip = e.Row.Cells(i).Text
                Next
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then
                ' The two long fee-type names in column 3 are shown in short form. The comparison
                ' ignores case.
                If e.Row.Cells(3).Text.ToUpper = "MULTIPLE OF DSE/DPE" Then
                    e.Row.Cells(3).Text = "DSE/DPE"
                ElseIf e.Row.Cells(3).Text.ToUpper = "PERCENT OF CONSTRUCTION" Then
                    e.Row.Cells(3).Text = "POC"
                End If
                ' Text longer than 18 characters keeps its first 15 and gets "...", 18 characters
                ' in all. For example, a 20-character name becomes 15 characters plus the
                ' ellipsis. Text of exactly 18 characters is left unchanged.
                If (e.Row.Cells(5).Text.Length > 18) Then
                    e.Row.Cells(5).Text = Mid(e.Row.Cells(5).Text, 1, 15) & "..."
                End If
                If (e.Row.Cells(6).Text.Length > 18) Then
                    e.Row.Cells(6).Text = Mid(e.Row.Cells(6).Text, 1, 15) & "..."
                End If
                ' A "1" at position 3 of the billing security string lets the payment image open
                ' TransactionDetail for the project ID in cell 0. Without that flag, or without
                ' the string in session, the click shows a security message instead.
                If Not Session("BillingSec") Is Nothing AndAlso (Session("BillingSec")(3) = "1") Then
                    CType(e.Row.FindControl("cmd_MakePayments"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "window.open('TransactionDetail.aspx?ProjectID=" & e.Row.Cells(0).Text & "&TransID=New','TransactionDetail','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=765,width=965,left=150,top=40');")
                Else
                    CType(e.Row.FindControl("cmd_MakePayments"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Create Transaction', 'Billing & Payments');return false;")
                End If
            End If

        Catch ex As Exception
            ' Ignore Errors
        End Try

    End Sub

#End Region

#Region "Controls Events"

    ''' <summary>
    ''' One handler serves the filter dropdowns and both date textboxes. Any change rebinds the grid
    ''' with every current filter value. ddlleader has a separate handler that does the same.
    ''' </summary>
    Protected Sub ddlprojects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlprojects.SelectedIndexChanged _
            , ddlclients.SelectedIndexChanged, ddlClientCompany.SelectedIndexChanged, ddlprincipal.SelectedIndexChanged, ddlaging.SelectedIndexChanged _
            , ddlDepartment.SelectedIndexChanged, ddlinvmethod.SelectedIndexChanged, startTxt.TextChanged, startTxt.TextChanged, toTxt.TextChanged

        fillGrid()
    End Sub

    Private Sub fpFillFilters()

        ' Six lookups are each bound to one dropdown. Each one inserts a blank first row whose
        ' value means "no filter" to fillGrid: Guid.Empty for the GUID lists and String.Empty for
        ' client company.
        Dim strSQLQuery As String
        Dim dtData As DataTable
        Dim row As DataRow

        ' Fill Principals  
        strSQLQuery = " SELECT DISTINCT C.contact_name, P.principle_id FROM project P" &
                      " INNER JOIN user_table U ON P.principle_id = U.user_id " &
                      " INNER JOIN contact C ON U.contact_id = C.contact_id" &
                      " INNER JOIN invoice I ON P.project_id = I.project_id" &
                      " WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) " & _
                      " ORDER BY C.contact_name ASC"

        dtData = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLQuery)

        row = dtData.NewRow()
        row(0) = ""
        row(1) = Guid.Empty
        dtData.Rows.InsertAt(row, 0)

        With ddlprincipal
            .DataSource = dtData
            .DataTextField = "contact_name"
            .DataValueField = "principle_id"
            .DataBind()
        End With

        dtData.Dispose()

        ' Fill Clients Dropdown
        strSQLQuery = " SELECT DISTINCT C.contact_name, I.contact_id" &
                      " FROM invoice I" &
                      " INNER JOIN contact C ON I.contact_id = C.contact_id " &
                      " WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) " &
                      " ORDER BY C.contact_name ASC "

        dtData = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLQuery)

        row = dtData.NewRow()
        row(0) = ""
        row(1) = Guid.Empty
        dtData.Rows.InsertAt(row, 0)

        With ddlclients
            .DataSource = dtData
            .DataTextField = "contact_name"
            .DataValueField = "contact_id"
            .DataBind()
        End With

        dtData.Dispose()

        'Fill Project dropdown
        strSQLQuery = "SELECT DISTINCT P.project_number + ' : ' + P.project_name as projectNameFull, " & _
            " I.project_id FROM invoice I INNER JOIN project  P ON I.project_id = P.project_id " & _
            "WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' " & _
            " AND  (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) ORDER BY projectNameFull ASC "

        dtData = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLQuery)

        row = dtData.NewRow()
        row(0) = ""
        row(1) = Guid.Empty
        dtData.Rows.InsertAt(row, 0)

        With ddlprojects

            .DataSource = dtData
            .DataTextField = "projectNameFull"
            .DataValueField = "project_id"
            .DataBind()
        End With

        dtData.Dispose()

        ' Project Leader 
        strSQLQuery = "SELECT DISTINCT U.clc_user_name,U.user_id AS leader_id FROM project P" &
                      " INNER JOIN user_table U ON P.project_leader_id = U.user_id" &
                      " INNER JOIN contact C ON U.contact_id = C.contact_id" &
                      " INNER JOIN invoice I ON P.project_id = I.project_id" &
                      " WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "'" &
                      " And flag_finalized = 1 and I.flag_fully_paid is null"

        dtData = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLQuery)

        row = dtData.NewRow()
        row(0) = ""
        row(1) = Guid.Empty
        dtData.Rows.InsertAt(row, 0)

        With ddlleader

            .DataSource = dtData
            .DataTextField = "clc_user_name"
            .DataValueField = "leader_id"
            .DataBind()
        End With

        dtData.Dispose()

        ' Department 
        strSQLQuery = "select Distinct  department ,department  from project where  IsNull(department,'') <> ''"
        dtData = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLQuery)

        row = dtData.NewRow()
        row(0) = ""
        row(1) = Guid.Empty
        dtData.Rows.InsertAt(row, 0)

        With ddlDepartment
            .DataSource = dtData
            .DataTextField = "department"
            .DataValueField = "department"
            .DataBind()
        End With

        dtData.Dispose()

        ' Client Company 
        strSQLQuery = "select distinct contact.company_name as Text,contact.company_name as Value" &
                      " from contact " &
                      " inner join address on contact.contact_id = address.contact_id" &
                      " inner join project on project.contact_id = contact.contact_id " &
                      " where address.billing_flag = 1 and contact.company_name is not null "

        dtData = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLQuery)

        row = dtData.NewRow()
        row(0) = ""
        row(1) = String.Empty
        dtData.Rows.InsertAt(row, 0)

        With ddlClientCompany
            .DataSource = dtData
            .DataTextField = "Text"
            .DataValueField = "Value"
            .DataBind()
        End With

        dtData.Dispose()

    End Sub

    Protected Sub lnkList_Click(sender As Object, e As System.EventArgs) Handles lnkList.Click

        Dim strSQLQuery As String
        Dim dt As New DataTable

        ' This loads every non-draft invoice, where flag_draft is NULL or 0, regardless of the
        ' grid's filters. The result is stored through SearchedResultSet, and then the parent
        ' window goes to the invoice list with this page as its return target.
        strSQLQuery = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE ISNULL(invoice.flag_draft, 0) = 0"

        dt = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlConnection), strSQLQuery)
        If dt IsNot Nothing Then
            SearchedResultSet.FillSearchedResultSet(Me, "Invoice", dt)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript: parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_Outstanding';", True)
        End If
    End Sub

    Protected Sub cmdcleardate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click
        Try
            ' The sender's ID decides which date box is cleared. The grid is then refilled, and an
            ' empty box falls back to the wide default range in fillGrid.
            If CType(sender, ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""
            ElseIf CType(sender, ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""
            End If
            fillGrid()

        Catch exp As Exception
            'dont throw error
        End Try

    End Sub

#End Region

#Region "PreRender Page"

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Call a function that applied the Dateformat to the textboxes
        Call AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, startTxt, toTxt)
        Call AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, lblBalanceDue, lblInvTotals, lblTotalPaid)

    End Sub

#End Region

#Region "Grid Header Sorting "
    Private Sub fp_getGridSortOrder()
        Dim str_SQL As String
        Dim strSortedColumn As String
        Dim intColumnNo As Integer
        Dim strHeaderClass As String
        Dim strKey As String
        Dim defaultValue As String = ""

        Try

            strKey = "BillingOutstandingSortOrder|" + Session("gs_user_Id")
            str_SQL = gf_GetSettings(defaultValue, strKey)
            ' With no saved setting the sort defaults to invoice_date ascending. Otherwise the
            ' saved "column|class|sortBy" string restores both the sort and the header class of
            ' that column, keeping textalignright if the column had it.
            If str_SQL = "" Then
                ViewState("sortBy") = "invoice_date ASC"
            Else
                ViewState("sortBy") = str_SQL.Split("|")(2)
                intColumnNo = CInt(str_SQL.Split("|")(0))   'Column Ordinate
                strSortedColumn = str_SQL                   'Sorted column Index, Column Header Class and Column Name ('|' as delimeter).
                strHeaderClass = strSortedColumn.Split("|")(1)   ' Column Header Class
                If (outstandingGrd.Columns(intColumnNo).HeaderStyle.CssClass.ToString.Contains("textalignright")) Then
                    outstandingGrd.Columns(intColumnNo).HeaderStyle.CssClass = "textalignright " & strSortedColumn.Split("|")(1)
                Else
                    outstandingGrd.Columns(intColumnNo).HeaderStyle.CssClass = strSortedColumn.Split("|")(1)
                End If

            End If

            'Catch if any exception is thrown
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Grid Row Numbers Combo"
    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlrowsno.SelectedIndexChanged
        Dim strCntGridID As String
        Dim strrowsnumbers As String

        ' The key must match the one Page_Load reads. The saved value is the item text, which
        ' Page_Load later assigns as SelectedValue.
        strCntGridID = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "_" & outstandingGrd.ID() & "_" & Session("gs_user_Id")
        strrowsnumbers = ddlrowsno.SelectedItem.Text
        gf_WriteSettings(String.Empty, strCntGridID, strrowsnumbers)
        fillGrid()
    End Sub

#End Region

#Region "Level Sandbox Access, Setting and Form Viewing"
    Private Sub fp_EmailInvoices(skipEmailFlagCheck As Boolean, Optional ByVal strOption As String = "Client", Optional ByVal pToEmailOrToPDF As String = "EMAIL", Optional ByVal openMultiWindow As Boolean = False)

        ' At most 10 checked rows are accepted. With more, an alert is shown and nothing is
        ' previewed. The count comes only from rows on the current grid page.
        Const MAXINVOICES As Integer = 10 'Maximum Invoices allowed to be Printed
        Dim cntRow, cntInvoices As Integer
        Dim rdSQLDataReader As SqlDataReader = Nothing
        Dim SQLQuery As String = ""
        Dim Client_ID As String = ""
        Dim EmailStr As String = ""
        Dim EmailList As String = ""
        Dim arrInvoiceIds(0) As String
        Dim aroBtnInvStatuses(0) As String
        Dim Project_ID As String = ""
        Dim Invoice_ID As String = ""
        Dim mailBody As String = ""
        Dim InvoiceNumberList As String = ""
        Dim Invoice_Number As String = ""
        Dim sqlComm As New SqlCommand
        Dim st_attach As String = ""
        Dim principle_ID As String = ""
        Dim projectLeader_ID As String = ""

        cntInvoices = fp_getGridSelectedItemsCount()

        Dim htblLocks As New Hashtable
        If cntInvoices > MAXINVOICES Then
            Alert.Show("You can email only " & CStr(MAXINVOICES) & " invoices at a time.")
            Exit Sub
        End If

        Session("UniqueKeyInvoice") = 0

        ' Several invoices go into one email only when more than one is checked and
        ' openMultiWindow is False. The flag is kept in session and is also passed to
        ' gf_PreviewInvoice.
        If cntInvoices > 1 And openMultiWindow = False Then
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False
        End If

        ' One SqlCommand is reused for every lookup, with its parameters cleared each time. Each
        ' reader is closed before the next ExecuteReader, because the shared session connection
        ' allows only one open reader.
        For cntRow = 0 To outstandingGrd.Rows.Count - 1
            If CType(outstandingGrd.Rows(cntRow).FindControl("chkSelect"), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True Then
                Invoice_ID = CType(outstandingGrd.Rows(cntRow).FindControl("invoiceid"), System.Web.UI.WebControls.HiddenField).Value
                If pToEmailOrToPDF = "EMAIL" Then
                    ' The call from Page_Load passes True for skipEmailFlagCheck, so this test
                    ' never skips a row on that path.
                    If skipEmailFlagCheck = False AndAlso st_attach <> "-1" Then Continue For

                    SQLQuery = "SELECT  p.contact_id AS ClientID, P.project_id AS ProjectID,P.principle_id,P.project_leader_id, I.Invoice_number FROM project P INNER JOIN invoice I ON P.project_id = I.project_id WHERE I.invoice_id = @InvoiceID;"
                    sqlComm.CommandText = SQLQuery
                    sqlComm.Parameters.Clear()
                    sqlComm.Parameters.AddWithValue("@InvoiceID", Invoice_ID)
                    sqlComm.Connection = Session("cnGlobal")
                    rdSQLDataReader = sqlComm.ExecuteReader()
                    EmailStr = ""
                    If rdSQLDataReader.Read() Then
                        Try
                            Client_ID = rdSQLDataReader.Item("ClientID").ToString
                            principle_ID = If(rdSQLDataReader.Item("principle_id").ToString, "")
                            projectLeader_ID = If(rdSQLDataReader.Item("project_leader_id").ToString, "")
                            Project_ID = If(rdSQLDataReader.Item("ProjectID").ToString, "")
                            Invoice_Number = If(rdSQLDataReader.Item("invoice_number").ToString, "")
                            ' Each found invoice number is appended with a trailing comma, for
                            ' example "1001,1002,". This list is what gf_PreviewInvoice receives.
                            InvoiceNumberList = InvoiceNumberList + rdSQLDataReader.Item("invoice_number").ToString + ","
                        Catch exp As Exception
                            'Ignore error if Data Extraction error occurs
                        Finally
                            rdSQLDataReader.Close()
                        End Try

                        ' The radio buttons choose the recipients: principal, project leader,
                        ' client, or all three through rbAll. The principal and leader addresses
                        ' are skipped when already present in EmailStr, and each ends with ";".
                        If rbPrincipal.Checked = True OrElse rbAll.Checked = True Then
                            SQLQuery = "select CC.description AS PrincipalEmail from user_table U INNER JOIN Contact C" &
                            " ON U.contact_id = C.contact_id INNER JOIN Address A ON C.contact_id = A.contact_id" &
                            " INNER JOIN communications CC ON A.address_id = CC.address_id INNER JOIN Project P" &
                            " ON P.principle_id = U.user_id WHERE P.project_id = @ProjectID" &
                            " AND communication_type_id='00000002-0000-0000-0000-000000000000'" &
                            " AND A.directory_flag = 1 AND P.principle_id = @PrincipleID ;"
                            Try
                                sqlComm.CommandText = SQLQuery
                                sqlComm.Parameters.Clear()
                                sqlComm.Parameters.AddWithValue("@ProjectID", Project_ID)
                                sqlComm.Parameters.AddWithValue("@PrincipleID", principle_ID)
                                sqlComm.Connection = Session("cnGlobal")
                                rdSQLDataReader = sqlComm.ExecuteReader()

                                If rdSQLDataReader.Read Then
                                    If Not rdSQLDataReader.Item("PrincipalEmail") Is Nothing AndAlso Not String.IsNullOrEmpty(rdSQLDataReader.Item("PrincipalEmail").ToString) _
                                        AndAlso Not EmailStr.Contains(CStr(rdSQLDataReader.Item("PrincipalEmail"))) Then

                                        EmailStr = rdSQLDataReader.Item("PrincipalEmail") & ";"
                                    End If
                                End If
                            Catch exp As Exception
                                'Ignore error if Data Extraction error occurs
                            Finally
                                rdSQLDataReader.Close()
                            End Try
                        End If

                        If rbProjectLeader.Checked = True OrElse rbAll.Checked = True Then
                            SQLQuery = "select CC.description AS ProjectLeaderEmail from user_table U INNER JOIN Contact C" &
                            " ON U.contact_id = C.contact_id INNER JOIN Address A ON C.contact_id = A.contact_id" &
                            " INNER JOIN communications CC ON A.address_id = CC.address_id INNER JOIN Project P" &
                            " ON P.project_leader_id = U.user_id WHERE P.project_id = @ProjectID" &
                            " AND communication_type_id='00000002-0000-0000-0000-000000000000'" &
                            " AND A.directory_flag = 1 AND P.project_leader_id = @ProjectLeaderID ;"
                            Try
                                sqlComm.CommandText = SQLQuery
                                sqlComm.Parameters.Clear()
                                sqlComm.Parameters.AddWithValue("@ProjectID", Project_ID)
                                sqlComm.Parameters.AddWithValue("@ProjectLeaderID", projectLeader_ID)
                                sqlComm.Connection = Session("cnGlobal")
                                rdSQLDataReader = sqlComm.ExecuteReader()

                                If rdSQLDataReader.Read Then
                                    If Not rdSQLDataReader.Item("ProjectLeaderEmail") Is Nothing AndAlso Not String.IsNullOrEmpty(rdSQLDataReader.Item("ProjectLeaderEmail").ToString) _
                                        AndAlso Not EmailStr.Contains(CStr(rdSQLDataReader.Item("ProjectLeaderEmail"))) Then

                                        EmailStr += rdSQLDataReader.Item("ProjectLeaderEmail") & ";"
                                    End If
                                End If
                            Catch exp As Exception
                                'Ignore error if Data Extraction error occurs
                            Finally
                                rdSQLDataReader.Close()
                            End Try
                        End If

                        If rbClient.Checked = True OrElse rbAll.Checked = True Then
                            SQLQuery = "SELECT P.contact_id, CC.description AS ClientEmail FROM project P INNER JOIN contact C ON P.contact_id = C.contact_id INNER JOIN address A On C.contact_id = A.contact_id INNER JOIN communications CC ON A.address_id = CC.address_id WHERE P.project_id = @ProjectID AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.billing_flag = 1;"
                            Try
                                sqlComm.CommandText = SQLQuery
                                sqlComm.Parameters.Clear()
                                sqlComm.Parameters.AddWithValue("@ProjectID", Project_ID)
                                sqlComm.Connection = Session("cnGlobal")
                                rdSQLDataReader = sqlComm.ExecuteReader()

                                If rdSQLDataReader.Read Then
                                    EmailStr += rdSQLDataReader.Item("ClientEmail") & ""
                                End If
                            Catch exp As Exception
                                'Ignore error if Data Extraction error occurs
                            Finally
                                rdSQLDataReader.Close()
                            End Try
                        End If
                    End If
                End If
                If pToEmailOrToPDF = "EMAIL" Then   'pToEmailOrToPDF gives the parameter If we want to print the selected invoices to PDF file or If we want to email them.
                    ' Closing here also covers an invoice whose lookup row was not found, because
                    ' the branch above leaves that reader open.
                    rdSQLDataReader.Close()
                    Dim strCompanyName As String
                    strCompanyName = Session("gs_CoName")

                    ' Each invoice adds an entry to EmailList of the form "recipients|. Invoice
                    ' No. N from Company for Project.|". For example, "A;B;" becomes "A;B|.
                    ' Invoice No. 1001 from Co for Proj.|". The project name is read with a scalar
                    ' query.
                    If EmailStr.Trim.EndsWith(";") Then
                        EmailStr = EmailStr.Remove(EmailStr.LastIndexOf(";"), 1)
                    End If

                    EmailStr += "|."

                    SQLQuery = "SELECT Project_Name FROM Project WHERE Project_ID='" & Project_ID.Replace("'", "''") & "';"
                    EmailStr += " Invoice No. " & Invoice_Number & " from " & strCompanyName & " for " & gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))
                    EmailList += EmailStr & ".|"
                End If

                ' In PDF mode only the first checked row is handled before the loop ends.
                If pToEmailOrToPDF = "PDF" Then
                    Exit For
                End If

            End If

        Next

        ' All collected invoice numbers and email entries go to a single preview call, together
        ' with the single-email flag and openMultiWindow.
        Invoice.gf_PreviewInvoice(InvoiceNumberList, True, EmailList, Session("gbAttachInvtoSingleEmail"), openMultiWindow)

    End Sub

    ''' <summary>
    ''' This counts the checked chkSelect boxes on the current grid page. Any error makes the count
    ''' 0, which passes the limit check in fp_EmailInvoices.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Dim cntRow As Integer
        Dim cntInvoicesSelected As Integer = 0

        Try
            For cntRow = 0 To outstandingGrd.Rows.Count - 1
                If CType(outstandingGrd.Rows(cntRow).FindControl("chkSelect"), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True Then
                    cntInvoicesSelected += 1
                End If
            Next
            fp_getGridSelectedItemsCount = cntInvoicesSelected

        Catch ex As Exception
            fp_getGridSelectedItemsCount = 0
        End Try
    End Function

    Protected Sub ddlleader_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlleader.SelectedIndexChanged
        fillGrid()
    End Sub

    Private Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        Dim arrInvoiceNames() As String
        Dim cntRow As Integer
        Try

            For cntRow = 0 To outstandingGrd.Rows.Count - 1


                ' The array is resized to Rows.Count + 1 elements on each pass, keeping existing
                ' entries. Names are stored at their row index, and unchecked rows leave Nothing
                ' at their index. With an empty grid the loop never runs and Nothing is passed on.
                ReDim Preserve arrInvoiceNames(outstandingGrd.Rows.Count)

                If CType(outstandingGrd.Rows(cntRow).Cells(11).FindControl("chkSelect"), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True Then
                    arrInvoiceNames(cntRow) = CType(outstandingGrd.Rows(cntRow).FindControl("invoiceNo"), Label).Text

                End If
            Next

            ' The positional array, gaps included, goes to gf_BulkPreviewInvoice with the
            ' "OUTSTANDING" mode. Any error in the loop or the call is ignored.
            Invoice.gf_BulkPreviewInvoice(arrInvoiceNames, "OUTSTANDING")

        Catch exp As Exception
            'Ignore Exception
        End Try

    End Sub

#End Region

End Class

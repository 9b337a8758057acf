Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the draft-invoice page. It filters the list of draft invoices and shows them in
''' draftsGrd with sorting, paging and per-row checkboxes. The checked rows can be deleted,
''' finalized, printed or emailed. Nearly every action ends by calling fillGrid, which re-queries
''' and rebinds the grid from the current filter controls.
''' </summary>
Public Class Billing_Drafts
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These are the page's server controls. They are declared WithEvents so that the Handles
    ''' clauses below can attach to their events.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlprojects As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlclients As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlClientCompany As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlprincipal As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddProjectLeader As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlDepartment As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlinvmethod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents startTxt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdclearfromdate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents toTxt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdcleartodate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents ddlrowsno As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkList As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents delAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnFinalizeInvoice As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintAndFinalize As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Several handlers rely on fixed column positions in this grid. Cell 7 holds the chkSelect
    ''' checkbox, and cells 9 and 10 supply the two values passed to the delete and finalize calls.
    ''' The lblInvNo label and the invoiceid hidden field are found per row by FindControl.
    ''' </summary>
    Protected WithEvents draftsGrd As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents lblNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotals As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The three radio buttons choose whose addresses fp_EmailInvoices collects: the principal, the
    ''' project leader, or both.
    ''' </summary>
    Protected WithEvents rbProjectLeader As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbPrincipal As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbBoth As Global.System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' This is set to "0" on first load when index 77 of the cached project security string is "0".
    ''' Otherwise it keeps its markup value.
    ''' </summary>
    Protected WithEvents hdnPrintFinalizeInvoice As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnViewInv As Global.System.Web.UI.WebControls.HiddenField

#Region "<Code_click on check box, then perform actions when button(link, linkbutton, imagebutton...) is clicked >"

    ''' <summary>
    ''' On first load, the order of calls matters. The saved sort order must be in ViewState and the
    ''' dropdowns must be filled before fillGrid, because fillGrid reads both. On postbacks, custom
    ''' event sources are dispatched before the date formats are adjusted.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' If the session's stored ID no longer matches the current session, the page shows the
        ' timeout message and ends the response. None of the code below runs in that case.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If IsPostBack = False Then
            ' The project security string is fetched once per session and reused from Session on
            ' later page loads.
            If Session("ProjectSec") Is Nothing Then
                Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
            End If
            ' The security value is indexed by character position, so "0" at index 77 or index 79
            ' switches off the matching hidden field.
            If Session("ProjectSec")(77) = "0" Then
                hdnPrintFinalizeInvoice.Value = "0"
            End If
            If Session("ProjectSec")(79) = "0" Then
                hdnViewInv.Value = "0"
            End If
            fp_getGridSortOrder()
            fpFillFilters()
            fillGrid()

        Else
            ' Script-raised postbacks carry a custom event source name. That name picks the action
            ' here, while ordinary control events are still handled by their own Handles methods.
            Dim strEventSource As String = Request.Params.Get(postEventSourceID)
            Select Case strEventSource
                Case "generateInvoice"
                    Dim vSrourceName As String = Request.Params.Get(postEventArgumentID)
                    ' The event argument is passed straight through as the first argument of
                    ' gf_PreviewInvoice. If that call sets Session("AbortTemplateLoad"), the flag
                    ' is reset and no report window opens. Otherwise a script opens
                    ' ReportCenter.aspx in a popup.
                    Invoice.gf_PreviewInvoice(vSrourceName, False, "", False, False)
                    If Session("AbortTemplateLoad") = True Then
                        Session("AbortTemplateLoad") = False
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                    End If
                Case "delAll"
                    ' The "delAll" source runs the bulk delete over the checked rows. That method
                    ' is an ordinary method despite its name and is reached only from here.
                    draftsGrd_RowCommand()
            End Select
            If Request.Form(postEventSourceID).Trim = "sendEmails" Then
                ' The argument is converted from its text form, such as "True" or "False", into
                ' the Boolean that decides whether invoices open in separate windows.
                Dim openMultiWindow As Boolean = CType(Request.Form(postEventArgumentID).Trim, Boolean)
                ' Email flag checking is skipped, the option is "Client", and the mode is "EMAIL".
                ' The count, session flags and recipient string are all built from the checked
                ' rows.
                fp_EmailInvoices(True, "Client", "EMAIL", openMultiWindow)
            End If
        End If

        ' Format Date and Currency and fields
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)

        ' Revert the format of the AODate back to the original. This is necessary for 
        ' client side validations that check that the date fields contain a valid date
        '  in the original dd-MM-yyyy format.
        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, startTxt, toTxt)

        ' The page view is recorded only on the first request, not on each postback.
        If IsPostBack = False Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.BillingPayments, "Drafts", "")
        End If

    End Sub

    ''' <summary>
    ''' Each filter control becomes one query argument. Blank or empty-GUID selections leave their
    ''' argument as Nothing. Missing dates become very wide bounds. After binding the grid, this
    ''' method stores the invoice ID list in Session and fills the count and total labels. Any
    ''' exception, such as a non-GUID dropdown value making Guid.Parse throw, is swallowed and
    ''' leaves the grid as it was.
    ''' </summary>
    Private Sub fillGrid()
        Try
            Dim sProjectId As Guid?
            Dim sClientId As Guid?
            Dim sPrincipleId As Guid?
            Dim datFrom As DateTime
            Dim datTo As DateTime
            Dim invoice_method As String
            Dim sProjectLeaderId As Guid?
            Dim sDepartment As String
            Dim sClientCompany As String
            ' The blank first item added by fpFillFilters has Guid.Empty as its value. Choosing it
            ' therefore leaves sProjectId as Nothing rather than an empty GUID. The same pattern
            ' applies to clients, principals and project leaders.
            If Not String.IsNullOrEmpty(ddlprojects.SelectedValue) AndAlso Guid.Parse(ddlprojects.SelectedValue) <> Guid.Empty Then
                sProjectId = New Guid(ddlprojects.SelectedValue)
            End If
            If Not String.IsNullOrEmpty(ddlclients.SelectedValue) AndAlso Guid.Parse(ddlclients.SelectedValue) <> Guid.Empty Then
                sClientId = New Guid(ddlclients.SelectedValue)
            End If
            If Not String.IsNullOrEmpty(ddlprincipal.SelectedValue) AndAlso Guid.Parse(ddlprincipal.SelectedValue) <> Guid.Empty Then
                sPrincipleId = New Guid(ddlprincipal.SelectedValue)
            End If
            ' A blank or unparsable From date falls back to 200 years before now. The effect is
            ' that only the To date limits the range.
            If Not String.IsNullOrEmpty(startTxt.Text) Then
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(startTxt.Text), datFrom) Then
                    datFrom = Date.Now.AddYears(-200)
                End If
            Else
                datFrom = Date.Now.AddYears(-200)
            End If
            ' The two fallbacks differ. An unparsable To date becomes 500 years before
            ' Date.MaxValue, while a blank one becomes 100 years after now.
            If Not String.IsNullOrEmpty(toTxt.Text) Then
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(toTxt.Text), datTo) Then
                    datTo = Date.MaxValue.AddYears(-500)
                End If
            Else
                datTo = Date.Now.AddYears(100)
            End If
            ' ddlinvmethod has no items bound in this code. An empty selection is passed on as
            ' String.Empty, not Nothing.
            If Not String.IsNullOrEmpty(ddlinvmethod.SelectedValue) Then
                invoice_method = ddlinvmethod.SelectedValue
            Else
                invoice_method = String.Empty
            End If
            ' Adding Project Leader, Department , Client Company Filters
            If Not String.IsNullOrEmpty(ddProjectLeader.SelectedValue) AndAlso Guid.Parse(ddProjectLeader.SelectedValue) <> Guid.Empty Then
                sProjectLeaderId = New Guid(ddProjectLeader.SelectedValue)
            End If
            ' Department and client company are passed as text. They stay Nothing when nothing is
            ' selected.
            If Not String.IsNullOrEmpty(ddlDepartment.SelectedValue) Then
                sDepartment = ddlDepartment.SelectedValue
            End If
            If Not String.IsNullOrEmpty(ddlClientCompany.SelectedValue) Then
                sClientCompany = ddlClientCompany.SelectedValue
            End If


            Dim dt As DataTable = Invoice.gf_GetBillingDraftInvoices(sProjectId, datFrom, datTo, sClientId, sPrincipleId, invoice_method, sProjectLeaderId, sDepartment, sClientCompany)
            If dt IsNot Nothing Then
                Dim dvSortedGrid As DataView = New DataView(dt)
                ' ViewState("sortBy") holds a DataView sort string such as "invoice_date ASC".
                ' ToTable makes an ordered copy, so paging in the grid follows that order.
                dvSortedGrid.Sort = ViewState("sortBy")
                draftsGrd.DataSource = dvSortedGrid.ToTable()
                draftsGrd.DataBind()
            End If
            Dim strSeparator As String = ","
            Dim lstInvIDs As String()
            ' The invoice IDs are quoted and comma-joined, for example two rows give 'id1','id2'.
            ' Session("lstInvIDs") is only overwritten when the result is non-empty, so an empty
            ' result leaves the previous list in place.
            lstInvIDs = (From d As DataRow In dt Select "'" & Convert.ToString(d.Field(Of Guid?)("invoice_id")) & "'").ToArray
            Dim lstInvoiceIDFilter As String = String.Join(strSeparator, lstInvIDs)
            If Not String.IsNullOrEmpty(lstInvoiceIDFilter) Then
                Session("lstInvIDs") = lstInvoiceIDFilter
            End If
            lblNo.Text = dt.Rows.Count.ToString()
            ' Compute sums the invoice_amount column over all returned rows, not just the visible
            ' page. With no rows the sum is DBNull, which prints as an empty label.
            lblTotals.Text = dt.Compute("Sum(invoice_amount)", "").ToString
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Goes through the rows of the current grid page only. Each checked row is deleted using the
    ''' values in cells 9 and 10. The grid is rebuilt once, after the whole loop.
    ''' </summary>
    Private Sub draftsGrd_RowCommand()
        Dim strSQL As String = ""
        For rowIndex As Integer = 0 To draftsGrd.Rows.Count - 1
            Dim result As HtmlControls.HtmlInputCheckBox = DirectCast(draftsGrd.Rows.Item(rowIndex).Cells(7).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
            If result.Checked Then
                Invoice.deleteAnyInvoice(draftsGrd.Rows.Item(rowIndex).Cells(9).Text.ToString, draftsGrd.Rows.Item(rowIndex).Cells(10).Text.ToString, True, True)
            End If
            strSQL = "DELETE FROM AOSTABLE WHERE ParamName = '" & draftsGrd.Rows.Item(rowIndex).Cells(9).Text.ToString & "_CustomInvNo'"
            gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        Next
        fillGrid()

    End Sub

    ''' <summary>
    ''' Header cells get a "Sort by" tooltip, except for the last two columns. Data cells get their
    ''' full text as a tooltip before any shortening. This lets the truncated values below still be
    ''' read on hover.
    ''' </summary>
    Protected Sub draftsGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles draftsGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To draftsGrd.Columns.Count - 3
                If (draftsGrd.Columns(i).HeaderText <> "") Then
                    e.Row.Cells(i).ToolTip = "Sort by " & draftsGrd.Columns(i).HeaderText
                End If
            Next
        End If
        If e.Row.RowType = DataControlRowType.DataRow Then
            For i1 As Integer = 0 To draftsGrd.Columns.Count - 1
                e.Row.Cells(i1).ToolTip = e.Row.Cells(i1).Text
            Next
            ' The two long pricing-method names are abbreviated first. Only after that does the
            ' 15-character limit apply to cell 3.
            If e.Row.Cells(3).Text.ToUpper = "MULTIPLE OF DSE/DPE" Then
                e.Row.Cells(3).Text = "DSE/DPE"
            ElseIf e.Row.Cells(3).Text.ToUpper = "PERCENT OF CONSTRUCTION" Then
                e.Row.Cells(3).Text = "POC"
            End If
            ' Text longer than the limit is cut and "..." is added. For example, a 20-character
            ' value in cell 3 becomes its first 15 characters plus "...", which is 18 characters.
            If e.Row.Cells(3).Text.Length > 15 Then
                e.Row.Cells(3).Text = e.Row.Cells(3).Text.Substring(0, 15) & "..."
            End If
            If e.Row.Cells(4).Text.Length > 18 Then
                e.Row.Cells(4).Text = e.Row.Cells(4).Text.Substring(0, 18) & "..."
            End If
            If e.Row.Cells(5).Text.Length > 18 Then
                e.Row.Cells(5).Text = e.Row.Cells(5).Text.Substring(0, 18) & "..."
            End If
            If e.Row.Cells(6).Text.Length > 18 Then
                e.Row.Cells(6).Text = e.Row.Cells(6).Text.Substring(0, 18) & "..."
            End If
        End If
    End Sub

    ''' <summary>
    ''' The new page index must be set before rebinding. The DataSource is not kept across
    ''' postbacks, so fillGrid has to query again.
    ''' </summary>
    Protected Sub draftsGrd_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles draftsGrd.PageIndexChanging
        draftsGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    ''' <summary>
    ''' Clicking the same field again flips the direction, and a new field starts with DESC. The
    ''' grid is rebound with that order. The column CSS classes are then updated, and that update
    ''' sets the final ViewState("sortBy"), which is what gets saved and used by later fillGrid
    ''' calls.
    ''' </summary>
    Protected Sub draftsGrd_Sorting(sender As Object, e As GridViewSortEventArgs) Handles draftsGrd.Sorting
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortBy") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        fillGrid()
        ' sortBy is reset to the bare expression here. The branches below add the direction back,
        ' based on the clicked column's current header class.
        ViewState("sortBy") = e.SortExpression
        Dim sColNumAndDirection As String
        ' The loop starts at column 1, so column 0's header class is never changed. Only columns
        ' with a SortExpression are touched. Non-clicked columns go back to gridHeaderNoSort and
        ' keep textalignright if they had it.
        For i As Integer = 1 To draftsGrd.Columns.Count - 1
            If draftsGrd.Columns.Item(i).SortExpression <> "" Then
                If e.SortExpression = draftsGrd.Columns.Item(i).SortExpression Then
                    ' The direction follows the header class: NoSort and ASC both move to DESC,
                    ' and DESC moves to ASC. sColNumAndDirection records the column index and the
                    ' new class, for example "4|gridHeaderSortDESC".
                    If draftsGrd.Columns.Item(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderNoSort") Then
                        draftsGrd.Columns.Item(i).HeaderStyle.CssClass = draftsGrd.Columns.Item(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        sColNumAndDirection = i & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                    ElseIf draftsGrd.Columns.Item(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortASC") Then
                        draftsGrd.Columns.Item(i).HeaderStyle.CssClass = draftsGrd.Columns.Item(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        sColNumAndDirection = i & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                    ElseIf draftsGrd.Columns.Item(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortDESC") Then
                        'sort ASC
                        draftsGrd.Columns.Item(i).HeaderStyle.CssClass = draftsGrd.Columns.Item(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        sColNumAndDirection = i & "|gridHeaderSortASC"
                        ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                    ElseIf draftsGrd.Columns.Item(i).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                        draftsGrd.Columns.Item(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        draftsGrd.Columns.Item(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                ElseIf draftsGrd.Columns.Item(i).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                    draftsGrd.Columns.Item(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    draftsGrd.Columns.Item(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        'code to save the Sort Order & Sort Direction in to the DB
        Dim sSetName As String = "BillingDraftSortOrder|" & Session("gs_user_Id").ToString
        ' The setting is saved per user as "column|class|sort". For example,
        ' "4|gridHeaderSortDESC|invoice_amount DESC". fp_getGridSortOrder splits it back into
        ' these three parts.
        Dim sSetString As String = sColNumAndDirection & "|" & Me.ViewState("sortBy")
        gf_WriteSettings("", sSetName, sSetString)

        Dim dvSortedGrid As DataView = TryCast(draftsGrd.DataSource, DataView)
        If dvSortedGrid IsNot Nothing Then
            Dim dtSortedView As DataTable = dvSortedGrid.ToTable()
            If dtSortedView IsNot Nothing Then
                Dim dvSort As DataView = New DataView(dtSortedView)
                dvSort.Sort = ViewState("sortBy")
                draftsGrd.DataSource = dvSort.ToTable()
                draftsGrd.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills six filter dropdowns. Each one gets a blank first item whose value means "no filter"
    ''' to fillGrid. Principals, clients, projects and project leaders come only from draft invoices
    ''' of the current ol_client. The client company and department lists are not limited that way.
    ''' </summary>
    Private Sub fpFillFilters()

        'Code for filling up the Principals Dropdown List'
        Dim strSQL As String
        Dim dt As DataTable
        Dim dr As DataRow
        strSQL = " SELECT DISTINCT C.contact_name, I.principle_id FROM invoice I " & _
                             "INNER JOIN user_table U ON I.principle_id = U.user_id  " & _
                             "INNER JOIN contact C ON U.contact_id = C.contact_id WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND I.flag_draft = 1  " & _
                             "ORDER BY C.contact_name ASC"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        ' The blank row is made from the query's own table, so it has the same columns. Item 0 is
        ' the display text and item 1 is the value.
        dr = dt.NewRow()
        dr.Item(0) = ""
        ' Guid.Empty is the value fillGrid checks for, so that it treats this entry as no
        ' selection.
        dr.Item(1) = Guid.Empty
        'Add blank row before the first row'
        dt.Rows.InsertAt(dr, 0)
        ddlprincipal.DataSource = dt
        ddlprincipal.DataTextField = "contact_name"
        ddlprincipal.DataValueField = "principle_id"
        ddlprincipal.DataBind()
        ' The DataTable can be disposed here because DataBind has already copied its rows into the
        ' dropdown items.
        dt.Dispose()

        'Code for filling up the Clients Dropdown List'
        strSQL = " SELECT DISTINCT C.contact_name, I.contact_id FROM invoice I " & _
                                     "INNER JOIN contact C ON I.contact_id = C.contact_id  " & _
                                     "WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND I.flag_draft = 1  " & _
                                     "ORDER BY C.contact_name ASC "
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        dr = dt.NewRow()
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        'Add blank row before the first row'
        dt.Rows.InsertAt(dr, 0)
        ddlclients.DataSource = dt
        ddlclients.DataTextField = "contact_name"
        ddlclients.DataValueField = "contact_id"
        ddlclients.DataBind()
        dt.Dispose()

        'Code for filling up the Projects Dropdown List'
        strSQL = "SELECT DISTINCT P.project_number + ' : ' + P.project_name as projectNameFull,  I.project_id " & _
                         "FROM invoice I " & _
                         "INNER JOIN project  P ON I.project_id = P.project_id " & _
                         "WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString & "'  AND  I.flag_draft = 1  " & _
                         "ORDER BY projectNameFull ASC "
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        dr = dt.NewRow()
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        'Add blank row before the first row'
        dt.Rows.InsertAt(dr, 0)
        ddlprojects.DataSource = dt
        ddlprojects.DataTextField = "projectNameFull"
        ddlprojects.DataValueField = "project_id"
        ddlprojects.DataBind()
        dt.Dispose()

        'Code for filling up the Project_Leader Dropdown List'
        strSQL = "SELECT DISTINCT U.clc_user_name,U.user_id AS leader_id " & _
                 "FROM project P INNER JOIN user_table U " & _
                 "ON P.project_leader_id = U.user_id INNER JOIN " & _
                 "contact C ON U.contact_id = C.contact_id " & _
                 "INNER JOIN invoice I ON P.project_id = I.project_id WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND flag_draft=1"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        dr = dt.NewRow()
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        'Add blank row before the first row'
        dt.Rows.InsertAt(dr, 0)

        ddProjectLeader.DataSource = dt
        ddProjectLeader.DataTextField = "clc_user_name"
        ddProjectLeader.DataValueField = "leader_id"
        ddProjectLeader.DataBind()
        dt.Dispose()

        'Code for filling up the Client Company Dropdown List'
        strSQL = "select distinct contact.company_name as Text,contact.company_name as Value from contact " & _
                      " inner join address on contact.contact_id = address.contact_id " & _
                      "inner join project on project.contact_id = contact.contact_id  " & _
                      "where address.billing_flag = 1 and contact.company_name is not null "
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        dr = dt.NewRow()
        dr.Item(0) = ""
        ' Company values are text, not GUIDs, so the blank row's value is String.Empty. fillGrid's
        ' IsNullOrEmpty check treats it as no company.
        dr.Item(1) = String.Empty
        'Add blank row before the first row'
        dt.Rows.InsertAt(dr, 0)
        ddlClientCompany.DataSource = dt
        ddlClientCompany.DataTextField = "Text"
        ddlClientCompany.DataValueField = "Value"
        ddlClientCompany.DataBind()
        dt.Dispose()

        'Code for filling up the Department Dropdown List'
        strSQL = "select Distinct  department ,department  from project where  IsNull(department,'') <> ''"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        dr = dt.NewRow()
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        'Add blank row before the first row'
        dt.Rows.InsertAt(dr, 0)
        ddlDepartment.DataSource = dt
        ddlDepartment.DataTextField = "department"
        ddlDepartment.DataValueField = "department"
        ddlDepartment.DataBind()
        dt.Dispose()

    End Sub

    ''' <summary>
    ''' One handler serves both date boxes and all filter dropdowns. Any filter change re-queries
    ''' the grid with every current filter value.
    ''' </summary>
    Protected Sub toTxt_TextChanged(sender As Object, e As EventArgs) Handles toTxt.TextChanged, startTxt.TextChanged, ddlprojects.SelectedIndexChanged, ddlprincipal.SelectedIndexChanged, ddlinvmethod.SelectedIndexChanged, ddlclients.SelectedIndexChanged, _
                                                                          ddProjectLeader.SelectedIndexChanged, ddlDepartment.SelectedIndexChanged, ddlClientCompany.SelectedIndexChanged
        fillGrid()
    End Sub

    Private Sub draftsGrd_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles draftsGrd.RowDeleting
        Dim strSQL As String = ""

        ' This uses the same cells 9 and 10 as the bulk delete. The third argument here is the
        ' session's ol_client value.
        Invoice.deleteAnyInvoice(draftsGrd.Rows.Item(e.RowIndex).Cells(9).Text.ToString, draftsGrd.Rows.Item(e.RowIndex).Cells(10).Text.ToString, Session("gs_ol_client").ToString, True)
        ' The settings row named after cell 9's text with the "_CustomInvNo" suffix is removed.
        ' The grid is then rebuilt.
        strSQL = "DELETE FROM AOSTABLE WHERE ParamName = '" & draftsGrd.Rows.Item(e.RowIndex).Cells(9).Text.ToString & "_CustomInvNo'"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        fillGrid()
    End Sub

    ''' <summary>
    ''' Both clear-date buttons share this handler. The sender's ID decides which box is emptied. An
    ''' empty box makes fillGrid use its wide default bound for that side.
    ''' </summary>
    Protected Sub cmdcleardate_Click(sender As Object, e As ImageClickEventArgs) Handles cmdcleartodate.Click, cmdclearfromdate.Click
        Try
            If DirectCast(sender, ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""
            ElseIf DirectCast(sender, ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""
            End If
            fillGrid()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after Load and after all event handlers. So the date boxes and the total set
    ''' by whichever handler last called fillGrid are formatted just before output.
    ''' </summary>
    Private Sub Billing_Drafts_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Format the text/label fields having the class name 
        ' 'aoCurrency' and 'aoDate' to the right currency and date format.
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, startTxt, toTxt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, lblTotals)
    End Sub

    ''' <summary>
    ''' Queries all draft invoices through the InvoiceList SQL pieces, without this page's filters.
    ''' It stores the result as the searched set and then sends the parent window to the invoice
    ''' list, with a return page.
    ''' </summary>
    Private Sub lnkList_Click(sender As Object, e As EventArgs) Handles lnkList.Click
        Dim dbQuery As String

        Dim p_strURL As String = "../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_Drafts"

        Dim dtTemp As DataTable    ' Dim returns the records from the temp table 
        dtTemp = New DataTable

        dbQuery = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.flag_draft = 1"

        dtTemp = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlClient.SqlConnection), dbQuery)
        ' The navigation script is registered only when the query returned a table. Otherwise the
        ' page simply stays where it is.
        If Not dtTemp Is Nothing Then
            ' Get the searched result set for the later updates.
            SearchedResultSet.FillSearchedResultSet(Me, "Invoice", dtTemp)
            ScriptManager.RegisterStartupScript(CType(Me, Page), Me.GetType(), "refresh", "javascript:parent.window.location='" & p_strURL & "';", True)
        End If
    End Sub
    ''' <summary>
    ''' Finalizes each checked row, using cell 10 as the invoice ID. The grid is re-queried only
    ''' when at least one row was checked.
    ''' </summary>
    Private Sub btnFinalizeInvoice_Click(sender As Object, e As EventArgs) Handles btnFinalizeInvoice.Click
        Dim atleastOneItemSelected As Boolean = False
        For rowIndex As Integer = 0 To draftsGrd.Rows.Count - 1
            Dim result As HtmlControls.HtmlInputCheckBox = DirectCast(draftsGrd.Rows.Item(rowIndex).Cells(7).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
            If result.Checked Then
                Dim invoiceID As String = draftsGrd.Rows.Item(rowIndex).Cells(10).Text.ToString
                ' ProjectNumber starts empty and is not used after the call.
                Dim ProjectNumber As String = ""
                Invoice.finalizeInvoice(invoiceID, ProjectNumber)
                atleastOneItemSelected = True
            End If
        Next
        If atleastOneItemSelected Then
            fillGrid()
        End If
    End Sub

    ''' <summary>
    ''' Collects the invoice numbers of the checked rows and passes them to the bulk preview in
    ''' "DRAFTS" mode. Errors are swallowed.
    ''' </summary>
    Private Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        Dim arrInvoiceNos As String()
        Try
            For rowIndex As Integer = 0 To draftsGrd.Rows.Count - 1
                ' ReDim x(n) gives n+1 slots, and each slot index matches the row index. With 3
                ' rows and only row 1 checked, the array is {Nothing, number, Nothing, Nothing}.
                ' With no rows, the array stays Nothing.
                ReDim Preserve arrInvoiceNos(draftsGrd.Rows.Count)
                Dim result As HtmlControls.HtmlInputCheckBox = DirectCast(draftsGrd.Rows.Item(rowIndex).Cells(7).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
                If result.Checked Then
                    arrInvoiceNos(rowIndex) = DirectCast(draftsGrd.Rows.Item(rowIndex).FindControl("lblInvNo"), Label).Text
                End If
            Next
            Invoice.gf_BulkPreviewInvoice(arrInvoiceNos, "DRAFTS")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Finalizes and prints the checked rows in one pass, then rebuilds the grid if any row was
    ''' checked.
    ''' </summary>
    Private Sub lnkPrintAndFinalize_Click(sender As Object, e As EventArgs) Handles lnkPrintAndFinalize.Click
        Dim arrInvoiceNos As String()
        Dim atleastOneItemSelected As Boolean = False
        Try
            For rowIndex As Integer = 0 To draftsGrd.Rows.Count - 1
                ReDim Preserve arrInvoiceNos(draftsGrd.Rows.Count)
                Dim result As HtmlControls.HtmlInputCheckBox = DirectCast(draftsGrd.Rows.Item(rowIndex).Cells(7).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
                If result.Checked Then
                    ' The row's array slot is passed directly as finalizeInvoice's second
                    ' argument. Slots for unchecked rows stay Nothing, as in lnkPrint_Click.
                    Invoice.finalizeInvoice(draftsGrd.Rows.Item(rowIndex).Cells(10).Text.ToString, arrInvoiceNos(rowIndex))
                    atleastOneItemSelected = True
                End If
            Next
            Invoice.gf_BulkPreviewInvoice(arrInvoiceNos, "DRAFTS")
            If atleastOneItemSelected Then
                fillGrid()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the sort saved by draftsGrd_Sorting. If nothing is saved, the default is
    ''' "invoice_date ASC". A saved value is split on "|": part 2 becomes the sort string, part 0
    ''' the column index, and part 1 that column's header class. Parse or index errors are
    ''' swallowed.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim vSort As String
            Dim vSortOrder As String = ""
            Dim sGetName As String = "BillingDraftSortOrder|" + Session("gs_user_Id")
            vSort = gf_GetSettings(vSortOrder, sGetName, "", "String")
            If vSort = "" Then
                Me.ViewState("sortBy") = "invoice_date ASC"
            Else
                Me.ViewState("sortBy") = vSort.Split("|")(2)
                Dim iSortCol As Integer = CType(vSort.Split("|")(0), Integer)
                ' textalignright is kept on right-aligned columns so that the restored sort class
                ' does not drop their alignment.
                If draftsGrd.Columns.Item(iSortCol).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                    draftsGrd.Columns.Item(iSortCol).HeaderStyle.CssClass = "textalignright " & vSort.Split("|")(1)
                Else
                    draftsGrd.Columns.Item(iSortCol).HeaderStyle.CssClass = vSort.Split("|")(1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a recipient-and-subject string and a comma list of invoice numbers for the checked
    ''' rows. Both are handed to gf_PreviewInvoice with email enabled. The radio buttons decide
    ''' whether principal addresses, project-leader addresses or both are looked up per invoice.
    ''' </summary>
    Private Sub fp_EmailInvoices(ByVal skipEmailFlagCheck As Boolean, Optional strOption As String = "Client",
         Optional ByVal pToEmailOrToPDF As String = "EMAIL",
         Optional ByVal openMultiWindow As Boolean = False)
        ' Enable multi select
        Dim lintCount As Integer
        Dim lintIndex As Integer

        Dim lstrInvoiceID As String = ""
        Dim strSQL As String = ""
        Dim strRecipientEmailInvoice As String = ""
        Dim lstrEmailAddresses As String = ""
        Dim strRecipientEmailArray(0) As String
        Dim strSingleRecipientEmailArray(0) As String
        Dim lstrInvoiceNumber As String = ""
        Dim strBillToClientEmail As String = ""
        Dim principal_id As String = ""
        Dim project_leader_id As String = ""
        Dim project_id As String = ""
        Dim invoice_number As String = ""
        Dim l_readerEmail As SqlClient.SqlDataReader = Nothing
        Dim lcmdEmail As New SqlClient.SqlCommand

        lintCount = fp_getGridSelectedItemsCount()

        Dim gtAddressIDEmployeeIDs As New Hashtable

        ' Email list limited to 10 as the performance is drastically reduced beyond that.
        If lintCount > 10 Then
            Alert.Show("You can email only 10 invoices at a time.")
            Exit Sub
        End If

        Session("UniqueKeyInvoice") = 0

        ' Only if more than one invoice is being attached.
        If (lintCount > 1) And (Not openMultiWindow) Then
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False
        End If

        For lintIndex = 0 To draftsGrd.Rows.Count - 1
            ' Unlike the other loops, this looks for chkSelect anywhere in the row rather than in
            ' cell 7. The invoice ID comes from the row's invoiceid hidden field.
            Dim result As HtmlControls.HtmlInputCheckBox = DirectCast(draftsGrd.Rows.Item(lintIndex).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
            If (result.Checked) Then
                lstrInvoiceID = DirectCast(draftsGrd.Rows.Item(lintIndex).FindControl("invoiceid"), HiddenField).Value

                If pToEmailOrToPDF = "EMAIL" Then
                    ' When the flag check is not skipped, an invoice is skipped unless
                    ' strBillToClientEmail is "-1". Page_Load's call passes True, so the check is
                    ' bypassed there.
                    If Not skipEmailFlagCheck Then
                        If Not (strBillToClientEmail = "-1") Then
                            GoTo SkipInvoice
                        End If
                    End If

                    strSQL = "SELECT  p.principle_id AS PrincipalId,p.project_leader_id as ProjectLeaderId, P.project_id AS ProjectID, I.Invoice_number " & _
                        "FROM project P INNER JOIN invoice I ON P.project_id = I.project_id " & _
                        "WHERE I.invoice_id = @InvoiceID;"

                    lcmdEmail.CommandText = strSQL
                    lcmdEmail.Parameters.Clear()
                    ' The parameters are cleared first because the same command object is reused
                    ' for every checked row.
                    lcmdEmail.Parameters.AddWithValue("@InvoiceID", lstrInvoiceID)
                    lcmdEmail.Connection = Session("cnGlobal")
                    l_readerEmail = lcmdEmail.ExecuteReader

                    lstrEmailAddresses = ""

                    If l_readerEmail.Read Then
                        Try
                            principal_id = If(l_readerEmail("PrincipalId").ToString(), "")
                            project_leader_id = If(l_readerEmail("ProjectLeaderId").ToString(), "")
                            project_id = If(l_readerEmail("ProjectID").ToString(), "")
                            invoice_number = If(l_readerEmail("invoice_number").ToString(), "")
                            ' Invoice numbers accumulate with a trailing comma, for example
                            ' "12,13,". The combined list is passed on after the loop.
                            lstrInvoiceNumber = lstrInvoiceNumber & l_readerEmail("invoice_number").ToString & ","
                        Catch ex As Exception
                        Finally
                            ' Each reader is closed before the command runs again on the same
                            ' session connection. SqlConnection allows only one open reader unless
                            ' multiple active result sets are enabled.
                            l_readerEmail.Close()
                        End Try

                        ' Only the first matching address row is read for the principal. This
                        ' assignment replaces the list rather than appending, and it ends with
                        ' ";".
                        If rbPrincipal.Checked Or rbBoth.Checked Then
                            strSQL = "select CC.description AS PrincipalEmail from user_table U " & _
                                                 "INNER JOIN Contact C ON U.contact_id = C.contact_id " & _
                                                 "INNER JOIN Address A ON C.contact_id = A.contact_id " & _
                                                 "INNER JOIN communications CC ON A.address_id = CC.address_id " & _
                                                 "INNER JOIN Project P ON P.principle_id = U.user_id " & _
                                                 "WHERE P.project_id = '" & project_id & "' AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.directory_flag = 1 " & _
                                                 "AND P.principle_id ='" & principal_id & "' ;"

                            Try
                                lcmdEmail.CommandText = strSQL
                                lcmdEmail.Connection = Session("cnGlobal")
                                l_readerEmail = lcmdEmail.ExecuteReader

                                If l_readerEmail.Read Then
                                    If Not l_readerEmail("PrincipalEmail") Is Nothing AndAlso Not String.IsNullOrEmpty(l_readerEmail("PrincipalEmail").ToString) Then
                                        If Not lstrEmailAddresses.Contains(l_readerEmail("PrincipalEmail")) Then
                                            lstrEmailAddresses = l_readerEmail("PrincipalEmail") & ";"
                                        End If
                                    End If
                                End If
                            Catch exError As Exception
                            Finally
                                l_readerEmail.Close()
                            End Try
                        End If

                        If rbProjectLeader.Checked Or rbBoth.Checked Then
                            'Get the email id of Project Leader.
                            strSQL = "select CC.description AS ProjectLeaderEmail from user_table U " & _
                                                 "INNER JOIN Contact C ON U.contact_id = C.contact_id " & _
                                                 "INNER JOIN Address A ON C.contact_id = A.contact_id " & _
                                                 "INNER JOIN communications CC ON A.address_id = CC.address_id " & _
                                                 "INNER JOIN Project P ON P.project_leader_id = U.user_id " & _
                                                 "WHERE P.project_id = '" & project_id & "' AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.directory_flag = 1 " & _
                                                 "AND P.project_leader_id ='" & project_leader_id & "' ;"

                            Try
                                lcmdEmail.CommandText = strSQL
                                lcmdEmail.Connection = Session("cnGlobal")
                                l_readerEmail = lcmdEmail.ExecuteReader

                                If l_readerEmail.Read Then

                                    If Not l_readerEmail("ProjectLeaderEmail") Is Nothing AndAlso Not String.IsNullOrEmpty(l_readerEmail("ProjectLeaderEmail").ToString) Then
                                        If Not lstrEmailAddresses.Contains(l_readerEmail("ProjectLeaderEmail")) Then
                                            ' The leader's address is appended with no separator
                                            ' after it. Principal P plus leader L gives "P;L",
                                            ' while the principal alone gives "P;".
                                            lstrEmailAddresses += l_readerEmail("ProjectLeaderEmail") & ""
                                        End If
                                    End If
                                End If
                            Catch exError As Exception
                            Finally
                                l_readerEmail.Close()
                            End Try
                        End If
                    End If
                End If

                ' Email invoice
                If pToEmailOrToPDF = "EMAIL" Then
                    l_readerEmail.Close()

                    Dim strCompanyName As String = Session("gs_CoName")

                    ' A trailing ";" is removed. For example, "P;" becomes "P" before the subject
                    ' text is added.
                    If lstrEmailAddresses.Trim.EndsWith(";") Then
                        lstrEmailAddresses = lstrEmailAddresses.Remove(lstrEmailAddresses.LastIndexOf(";"), 1)
                    End If
                    lstrEmailAddresses = lstrEmailAddresses & "|."
                    'Invoice No. Assigned from user
                    strSQL = "SELECT Project_Name FROM Project WHERE Project_ID='" & project_id & "';"
                    ' Each invoice adds a segment of the form "addresses|. Invoice No. N from
                    ' Company for ProjectName.|". The project name is fetched by a scalar query on
                    ' the project ID.
                    lstrEmailAddresses = lstrEmailAddresses & " Invoice No. " & invoice_number & " from " & strCompanyName & " for " &
                        gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    strRecipientEmailInvoice = strRecipientEmailInvoice & lstrEmailAddresses & ".|"
                End If

                If strOption <> "No Preview" Then

                End If
SkipInvoice:
                ' In PDF mode the loop stops after the first checked row. Page_Load's call uses
                ' "EMAIL", so this branch does not apply there.
                If pToEmailOrToPDF = "PDF" Then
                    Exit For
                End If
            End If
        Next lintIndex

        ' All collected invoice numbers and the concatenated recipient segments go to
        ' gf_PreviewInvoice in one call, together with the single-email flag set above.
        Invoice.gf_PreviewInvoice(lstrInvoiceNumber, True, strRecipientEmailInvoice, Session("gbAttachInvtoSingleEmail"), openMultiWindow)
    End Sub
    ''' <summary>
    ''' Counts the checked rows on the current grid page. If a row has no chkSelect control,
    ''' DirectCast yields Nothing and reading Checked throws. The catch then returns 0, so
    ''' fp_EmailInvoices sees no selection.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        ' Gets a count of "Selected" Items in the Grid (Based On the Select CheckBox)
        Try
            Dim vSelCount As Integer = 0
            For rowIndex As Integer = 0 To draftsGrd.Rows.Count - 1
                Dim result As HtmlControls.HtmlInputCheckBox = DirectCast(draftsGrd.Rows.Item(rowIndex).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
                If (result.Checked) Then
                    vSelCount = vSelCount + 1
                End If
            Next
            Return vSelCount
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region


End Class

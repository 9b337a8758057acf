Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture
''' <summary>
''' Page that lists one contact's transactions in a paged, sortable grid. The list can be filtered
''' by date range and project, and the page shows totals and a refund balance. The decimal fields
''' are per-request state: Page_Load sets the balance, fp_fillgrid sets the column sums, and the
''' grid's footer binding reads both.
''' </summary>
Public Class Contact_Transaction
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Finalized invoice total minus Contact.gf_ContactTotalPaid. For example, invoices of 1500 and
    ''' payments of 1200 give 300. It stays 0 when there is no ContactId in session.
    ''' </summary>
    Dim fd_Acct_Balance As Decimal = 0
    ''' <summary>
    ''' The four sums (payment, retainer, credit, refund) are set by fp_fillgrid before DataBind.
    ''' They are read when the footer binds, so they stay 0 when the query returns no rows or the
    ''' grid is not filled on this request.
    ''' </summary>
    Dim fd_payment As Decimal = 0
    Dim fd_Retainer As Decimal = 0
    Dim fd_Credit As Decimal = 0
    Dim fd_Refund As Decimal = 0
    ''' <summary>
    ''' Used by fp_FillTransactionFilters; fp_fillgrid declares its own local ls_sql instead.
    ''' </summary>
    Dim ls_sql As String = ""

    ''' <summary>
    ''' Runs on every request: it checks the session, computes the balance and sets the hidden
    ''' refund fields. Only the first load fills the filters, sort order, grid and project list.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session id that does not match the stored ID writes the timeout message and ends the
        ' response, so nothing below runs for that request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Session("ContactId") IsNot Nothing Then
            ' The balance is recomputed on postbacks too, before any grid fill, so the footer
            ' always has a current figure to show.
            Dim fdec_ContactTotalPaid As Decimal = Contact.gf_ContactTotalPaid(New Guid(Session("ContactId").ToString), 1)
            ' Appending "" before Val turns a NULL sum (no finalized invoices) into 0 instead of
            ' failing.
            Dim fd_total_amount_paid As Double = Val(gf_ExecuteQueryScalar("SELECT  SUM(ROUND(isnull( I.invoice_amount,0),2))   FROM 	invoice I  WHERE  I.contact_id ='" & Session("ContactId").ToString & "' AND I.flag_finalized =1", Session("cnGlobal")) & "")

            fd_Acct_Balance = (fd_total_amount_paid - fdec_ContactTotalPaid)
        End If
        If Not IsPostBack Then
            ' The flag is compared with "1" and passed to client script through a hidden field.
            If Session("SecContact")(41).ToString() = "1" Then
                hdnCanCreateTran.Value = True
            Else
                hdnCanCreateTran.Value = False
            End If
            ' The order matters. The stored sort order must be in ViewState("OrderBy") before
            ' fp_fillgrid builds its ORDER BY, and the project filter must exist with its blank
            ' item selected so the first fill is unfiltered.
            fp_getGridSortOrder()
            fp_FillTransactionFilters()
            fp_fillgrid()
            fp_fillActiveProjects()
            If Session("ContactId") IsNot Nothing Then
                hdncontactid.Value = Session("ContactId").ToString()
                gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Transaction", Session("Contactid"))
            End If
        Else
            ' On a postback whose event source id is "Transaction", the grid is refilled; other
            ' postbacks rely on their own handlers.
            If Page.Request.Params.Get(Me.postEventSourceID) = "Transaction" Then
                fp_fillgrid()
            End If
        End If
        hdnrefundamount.Value = fd_Acct_Balance
        ' hdnrefunmsg becomes 1 only when a contact is in session and has unpaid invoices,
        ' otherwise 0.
        If Session("ContactId") IsNot Nothing AndAlso Invoice.gf_CheckForUnpaidInvoicesForContact(New Guid(Session("ContactId").ToString)) = True Then
            hdnrefunmsg.Value = 1
        Else
            hdnrefunmsg.Value = 0
        End If
        gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub

    Private Sub fp_FillTransactionFilters()
        ' If ContactId is Nothing, Nothing & "" is "", so the second test is also false; the block
        ' runs only when ContactId is set.
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ' Lists only projects that already have transactions for this contact, not every
            ' project linked to the contact.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project,T.project_id FROM transaction_table T INNER JOIN project P ON T.project_id = p.project_id WHERE T.contact_id = '" & Session("ContactId").ToString & "' AND T.ol_client_id =  " & CInt(Session("gs_ol_client")) & " ORDER BY P.project_number + ': ' + P.project_name  ASC "

            dd_Transaction_projectfilter.DataSource = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
            dd_Transaction_projectfilter.DataValueField = "project_id"
            dd_Transaction_projectfilter.DataTextField = "project"
            dd_Transaction_projectfilter.DataBind()
            ' The blank item at index 0 means "all projects"; fp_fillgrid applies the project
            ' filter only when SelectedIndex > 0.
            dd_Transaction_projectfilter.Items.Insert("0", "")
        End If

    End Sub

    ''' <summary>
    ''' Builds the transaction query from the contact, the date range, the project filter and the
    ''' saved sort order, then binds it. It also fills the footer sums and keeps the page index in
    ''' range.
    ''' </summary>
    Private Sub fp_fillgrid()

        If Session("ContactId") IsNot Nothing Then
            Dim ls_sql As String
            ' Each transaction item becomes one row whose amount lands in PAYMENT, CREDIT,
            ' Retainer or REFUND according to upper(trans_type). A RETAINER item of 200 with
            ' flag_payment_from_retainer = 1 and no refund flag shows PAYMENT 200 and Retainer
            ' -200. Money moved to the retainer, or with the from-retainer flag at 2 or 3, shows
            ' as positive Retainer.
            ls_sql = "SELECT T.trans_id as Transaction_id,T.trans_no," _
                                & "P.project_name, T.transaction_date, TI.notes, " _
                                & "COALESCE(CASE   WHEN upper( TI.trans_type) = 'RETAINER' " _
                                       & " AND    " _
                                       & "    T.flag_payment_from_retainer = 1 And " _
                                       & " (TI.flag_retainer_refund Is NULL Or TI.flag_retainer_refund = 0)  " _
                                       & " THEN TI.amount " _
                                       & "WHEN upper( TI.trans_type) = 'PAYMENT' " _
                                       & "or upper( TI.trans_type) = 'OVERPAYMENT' " _
                                       & "THEN TI.amount " _
                                       & "ELSE 0 end,0) AS PAYMENT, COALESCE(CASE WHEN upper( TI.trans_type) = 'CREDIT' THEN TI.amount ELSE 0 end,0) AS CREDIT, " _
                                       & " COALESCE(CASE WHEN upper( TI.trans_type) = 'RETAINER' AND T.flag_payment_to_retainer = 1 THEN TI.amount" _
                                       & " WHEN upper(TI.trans_type) = 'RETAINER' AND T.flag_payment_from_retainer = 1 THEN TI.amount * -1" _
                                       & " WHEN upper(TI.trans_type) = 'RETAINER' AND (T.flag_payment_from_retainer = 2 OR T.flag_payment_from_retainer = 3) THEN TI.amount " _
                                       & " ELSE 0 END,0) AS 'Retainer',COALESCE(CASE WHEN upper( TI.trans_type) = 'REFUND' THEN TI.amount ELSE 0 end,0,0) AS REFUND , " _
                                       & " T.project_id " _
                                & " FROM [transaction_items] TI " _
                                       & "INNER JOIN [transaction_table] T " _
                                               & "ON T.trans_id = TI.trans_id " _
                                       & "INNER JOIN  " _
                                       & " project P " _
                                       & " ON p.project_id =ti.project_id  " _
                                 & "  WHERE T.Contact_id='" & Session("ContactID").ToString & "' " _
                                 & "AND T.ol_client_id = '" & Session("gs_ol_client").ToString & "' "
            ' The filter text is rewritten to system date format via gf_ConvertToSystemDate and
            ' written back into the textbox; Page_PreRender reformats it for display.
            Dim start As DateTime
            Dim [end] As DateTime
            If Not String.IsNullOrEmpty(TransFilter_FromDate.Text) Then
                TransFilter_FromDate.Text = AOCulture.gf_ConvertToSystemDate(TransFilter_FromDate.Text)
                If Not DateTime.TryParse(TransFilter_FromDate.Text, start) Then
                    ' An empty or unparseable from-date falls back to 200 years before today, so
                    ' in practice there is no lower bound.
                    start = DateTime.Now.AddYears(-200).Date
                End If
            Else
                start = DateTime.Now.AddYears(-200).Date
            End If

            If Not String.IsNullOrEmpty(TransFilter_ToDate.Text) Then
                TransFilter_ToDate.Text = AOCulture.gf_ConvertToSystemDate(TransFilter_ToDate.Text)
                If Not DateTime.TryParse(TransFilter_ToDate.Text, [end]) Then
                    ' An unparseable to-date becomes DateTime.MaxValue less 500 years (end of
                    ' 9499); an empty one becomes 100 years from today.
                    [end] = DateTime.MaxValue.AddYears(-500).Date
                End If
            Else
                [end] = DateTime.Now.AddYears(100).Date
            End If
            ' Both bounds are inserted using the DateTime's default string form, and BETWEEN
            ' includes both ends.
            ls_sql = ls_sql & " AND T.transaction_date BETWEEN '" & start & "' AND '" & [end] & "'"

            If dd_Transaction_projectfilter.SelectedIndex > 0 Then
                ls_sql = ls_sql & " AND T.project_id = '" & dd_Transaction_projectfilter.SelectedValue & "'"
            End If
            ' OrderBy comes from fp_getGridSortOrder or grid_Transaction_SortCommand and is
            ' inserted as-is, for example "transaction_date DESC".
            If Me.ViewState("OrderBy") IsNot Nothing Then
                ls_sql = ls_sql & " ORDER BY  " & Me.ViewState("OrderBy") & ""
            End If

            Dim dt As DataTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Sums run over every filtered row, not just the visible page. A DBNull result
                    ' from Compute falls back to 0.
                    fd_payment = IIf(dt.Compute("Sum(payment)", "") IsNot DBNull.Value, dt.Compute("Sum(payment)", ""), 0)
                    fd_Retainer = IIf(dt.Compute("Sum(Retainer)", "") IsNot DBNull.Value, dt.Compute("Sum(Retainer)", ""), 0)
                    fd_Credit = IIf(dt.Compute("Sum(Credit)", "") IsNot DBNull.Value, dt.Compute("Sum(Credit)", ""), 0)
                    fd_Refund = IIf(dt.Compute("Sum(Refund)", "") IsNot DBNull.Value, dt.Compute("Sum(Refund)", ""), 0)
                End If
            End If
            ' This keeps CurrentPageIndex valid for the new row count. With PageSize 10 and 25
            ' rows, page 2 starts at row 20 < 25 and is kept. If the filter then leaves 15 rows,
            ' 20 >= 15 and the index resets to 0.
            If dt IsNot Nothing AndAlso dt.Rows.Count <= grid_Transaction.PageSize Then
                grid_Transaction.CurrentPageIndex = 0
            ElseIf dt IsNot Nothing AndAlso grid_Transaction.CurrentPageIndex * grid_Transaction.PageSize < dt.Rows.Count Then
                grid_Transaction.CurrentPageIndex = grid_Transaction.CurrentPageIndex
            Else
                grid_Transaction.CurrentPageIndex = 0
            End If
            ' The source is set to Nothing before the new table is assigned, then DataBind raises
            ' ItemDataBound, which reads the sums computed above.
            grid_Transaction.DataSource = Nothing
            grid_Transaction.DataSource = dt
            grid_Transaction.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Adds sort tooltips to the header and sets each row's edit button. The footer pass copies the
    ''' balance and column sums into the total controls outside the grid.
    ''' </summary>
    Private Sub grid_Transaction_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_Transaction.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            For i As Integer = 0 To grid_Transaction.Columns.Count - 1 Step 1
                Dim st As String = "Sort by " & grid_Transaction.Columns(i).HeaderText
                e.Item.Cells(i).ToolTip = st
            Next i
        End If

        Select Case e.Item.ItemType
            Case Is = ListItemType.Item, ListItemType.AlternatingItem
                ' All three SecContact flags must be "1" to open the detail popup. The first flag
                ' that is not "1", checked outer to inner, picks which security message the button
                ' shows instead.
                If Session("SecContact")(45).ToString() = "1" Then
                    If Session("SecContact")(47).ToString() = "1" Then
                        If Session("SecContact")(49).ToString() = "1" Then
                            Dim ls_cancelurl As String = "&cancel=Contact_Transaction.aspx&requestFrom=../Contact/ContactEdit.aspx"
                            ' Transaction and project ids come from hidden fields inside each
                            ' row's template; the cancel and requestFrom parameters are appended
                            ' after this URL.
                            Dim ls_pageurl As String = "../Billing/TransactionDetail.aspx?Contact_id=" & Session("ContactID").ToString & "&TransID=" & CType(e.Item.FindControl("hdntransid"), HiddenField).Value() & "&ProjectID=" & CType(e.Item.FindControl("hndprojectid"), HiddenField).Value() & "&RQF=CONTACT"
                            Dim ls_windowattributes As String = "toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height= 765 ,width=965,left= 85 ,top= 140 "
                            CType(e.Item.FindControl("cmdEdit"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: var Nwnd= window.open('" & ls_pageurl & ls_cancelurl & "', 'TransactionDetail', '" & ls_windowattributes & "');Nwnd.focus();return false;")
                        Else
                            CType(e.Item.FindControl("cmdEdit"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Transaction','Billing & Payments');return false;")
                        End If
                    Else
                        CType(e.Item.FindControl("cmdEdit"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Preview and Print Transaction','Billing & Payments');return false;")
                    End If
                Else
                    CType(e.Item.FindControl("cmdEdit"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Transaction','Billing & Payments');return false;")
                End If

            Case ListItemType.Footer
                lnkrefundAmount.Text = gf_ApplyCurrencyFormat(fd_Acct_Balance, 2)
                ' The refund link is only ever made visible here; no branch hides it, so its
                ' hidden state comes from the markup.
                If fd_Acct_Balance <> 0 Then
                    lnkrefund.Visible = True
                End If
                txtPayment.Text = gf_ApplyCurrencyFormat(fd_payment.ToString, 2)
                txtRetainer.Text = gf_ApplyCurrencyFormat(fd_Retainer.ToString, 2)
                txtCredit.Text = gf_ApplyCurrencyFormat(fd_Credit.ToString, 2)
                txtRefund.Text = gf_ApplyCurrencyFormat(fd_Refund.ToString, 2)
        End Select
    End Sub

    ''' <summary>
    ''' Sets the clicked page and refills; fp_fillgrid keeps this index only if the page still
    ''' starts within the row count.
    ''' </summary>
    Private Sub grid_Transaction_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid_Transaction.PageIndexChanged

        'Set CurrentPageIndex to the page the user clicked.
        grid_Transaction.CurrentPageIndex = e.NewPageIndex

        'Rebind the DataGrid to show the selected page.
        fp_fillgrid()

    End Sub

    ''' <summary>
    ''' One handler serves the project dropdown and both date boxes, so a change to any filter
    ''' re-queries the grid.
    ''' </summary>
    Protected Sub dd_Transaction_projectfilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_Transaction_projectfilter.SelectedIndexChanged, TransFilter_ToDate.TextChanged, TransFilter_FromDate.TextChanged
        fp_fillgrid()

    End Sub

    Private Sub grid_Transaction_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid_Transaction.SortCommand
        'source is not used in the function
        'e is used to get which column is clicked

        If Me.ViewState("griddatasource") Is Nothing Then
            fp_fillgrid()
        End If

        ' Clicking the same field again flips ASC and DESC, while a new field starts at DESC.
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim ls_sortcssclass As String
        ' Column 0 is skipped. The header CSS class then decides the final OrderBy: NoSort and ASC
        ' go to DESC, DESC goes to ASC. Every other sortable column is reset to gridHeaderNoSort.
        For i As Integer = 1 To grid_Transaction.Columns.Count - 1 Step 1
            If grid_Transaction.Columns(i).SortExpression <> "" Then
                If e.SortExpression = grid_Transaction.Columns(i).SortExpression Then
                    If grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_sortcssclass = i & "|" & "gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_sortcssclass = i & "|" & "gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        ls_sortcssclass = i & "|" & "gridHeaderSortASC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    Else
                        grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If

            End If

        Next i
        ' Saved per user as "columnIndex|cssClass|orderBy", for example
        ' "3|gridHeaderSortDESC|transaction_date DESC". fp_getGridSortOrder splits this back apart
        ' on the next first load.
        Dim ls_Qry As String = "ContactTransactionSortOrder|" & Session("gs_user_Id").ToString()
        Dim ls_Value As String = ls_sortcssclass & "|" & Me.ViewState("OrderBy")
        gf_WriteSettings("", ls_Qry, ls_Value)

        ' fp_fillgrid bound the rows with the previous ORDER BY, so a DataView re-sorts that same
        ' table with the new order. Nothing rebinds if the source is not a DataTable.
        Dim dt = TryCast(grid_Transaction.DataSource, DataTable)

        If dt IsNot Nothing Then
            Dim dv = New DataView(dt)
            dv.Sort = Me.ViewState("OrderBy")
            grid_Transaction.DataSource = dv
            grid_Transaction.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Loads the contact's linked projects, excluding those with status Template, into
    ''' ddlAssignProject. With exactly one project its id is also stored in hdn_project_Id; zero
    ''' rows leave both controls untouched.
    ''' </summary>
    Private Sub fp_fillActiveProjects()
        Dim strSQLQry As String = "SELECT " _
        & "DISTINCT(p.project_id), " _
        & "p.project_number + ': ' + p.project_name as ProjectName " _
        & "FROM project_contact pc " _
        & "LEFT JOIN project p ON pc.project_id = p.project_id " _
        & " WHERE pc.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND pc.contact_id = '" & Session("ContactId") & "' AND p.status != 'Template'" _
        & " ORDER BY ProjectName"

        Dim dt As New DataTable
        dt = gf_GetDataTable2(Session("cnGlobal"), strSQLQry)

        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then

                ' One project fills hdn_project_Id; several clear it to "".
                If dt.Rows.Count = 1 Then
                    hdn_project_Id.Value = dt.Rows(0).Item("project_id").ToString
                Else
                    hdn_project_Id.Value = ""
                End If

                ' Bind data from DataTable "dt" to DropDownList "ddlAssignProject"
                ddlAssignProject.DataSource = dt
                ddlAssignProject.DataTextField = "ProjectName"
                ddlAssignProject.DataValueField = "project_id"
                ddlAssignProject.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the dates are cleared; the project filter keeps its selection before the refill.
    ''' </summary>
    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click
        TransFilter_FromDate.Text = ""
        TransFilter_ToDate.Text = ""

        fp_fillgrid()
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' This runs after any fp_fillgrid call, so the display format replaces the system date
        ' format written into the textboxes.
        gf_ApplyFormat(Format.AODate, TransFilter_FromDate, TransFilter_ToDate)
    End Sub


    ''' <summary>
    ''' Restores the saved sort into ViewState("OrderBy") and the header CSS class of the column it
    ''' names. Missing parts or a non-numeric index raise an exception that the empty Catch
    ''' swallows, leaving OrderBy as far as it was set.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim ls_Value As String = ""
            Dim ls_Qry As String = "ContactTransactionSortOrder|" + Session("gs_user_Id")
            Dim ls_cssclass As String = gf_GetSettings(ls_Value, ls_Qry, "", "String")
            If ls_cssclass = "" Then
                ' With no saved setting, the default is transaction_date and no header class
                ' changes.
                Me.ViewState("OrderBy") = "transaction_date"
                Exit Sub
            Else
                Me.ViewState("OrderBy") = ls_cssclass.Split("|")(2)
            End If
            ' Part 0 is the column index and part 1 its header CSS class, matching the format
            ' written by grid_Transaction_SortCommand.
            Dim ls_stringformateted As Integer = ls_cssclass.Split("|")(0)
            grid_Transaction.Columns.Item(ls_stringformateted).HeaderStyle.CssClass = ls_cssclass.Split("|")(1)

        Catch ex As Exception
        End Try
    End Sub
End Class

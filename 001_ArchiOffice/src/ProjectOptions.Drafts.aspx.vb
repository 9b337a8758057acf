' Runs the project page's phase grids and its draft-invoice actions. Phase rows get their percent
' labels rounded. Rows that have children are locked and bind a nested grid, one level deeper,
' from the phase table kept in ViewState and filtered by parent_id. Each draft action finds the
' project's draft invoice through the session project id and flag_draft=1, then shows or hides the
' same set of action links. The retainer variants call fp_FinalizeDraft first and stop if it
' returns False; otherwise they save a Retainer transaction and then run three SQL updates in a
' fixed order.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.Control
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Binds the top-level phase grid row by row: it rounds the three percent labels and, for
    ''' parent rows, locks the amount inputs and fills the nested ProjectPhaseGrd1 with that phase's
    ''' children.
    ''' </summary>
    Private Sub ProjectPhaseGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) _
    Handles ProjectPhaseGrd.RowDataBound
        Dim row As GridViewRow

        '/* Are we dealing with a Row eligible for subGrid processing? */
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' The last two characters of the label are dropped and the rest is rounded to 2
            ' places, half away from zero, before " %" is added back; "12.345 %" becomes "12.35
            ' %". Text of 2 characters or fewer is left as is, and the label must exist in the row
            ' template.
            Dim lbll = TryCast(e.Row.FindControl("percentagelbl"), Label)
            lbll.Text = If(lbll.Text.Length > 2, Math.Round(CDec(lbll.Text.Substring(0, lbll.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbll.Text)

            lbll = TryCast(e.Row.FindControl("actualpercentlbl"), Label)
            lbll.Text = If(lbll.Text.Length > 2, Math.Round(CDec(lbll.Text.Substring(0, lbll.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbll.Text)


            lbll = TryCast(e.Row.FindControl("lblPastPercent"), Label)
            lbll.Text = If(lbll.Text.Length > 2, Math.Round(CDec(lbll.Text.Substring(0, lbll.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbll.Text)
        End If

        row = e.Row

        ' DataItem is set only while the grid is being data-bound, so header and footer rows and
        ' rows restored from ViewState skip the child binding.
        If Not (row.DataItem Is Nothing) Then
            ' Concatenating with "" turns a null node_has_children into "", so at this top level a
            ' null or empty flag is treated like "1" and the row is bound as a parent.
            If (e.Row.DataItem("node_has_children") & "" = "") Or (e.Row.DataItem("node_has_children") & "" = "1") Then
                DirectCast(e.Row.FindControl("txtcurrpct"), TextBox).ReadOnly = True
                DirectCast(e.Row.FindControl("txtcurramt"), TextBox).ReadOnly = True

                ' The first nesting level's grid is looked up by its fixed ID; deeper levels are
                ' reached through ProjectPhaseGrdN_RowBound.
                Dim gv As GridView = row.FindControl("ProjectPhaseGrd1")
                ' The filter selects the child phases whose parent_id equals this row's
                ' project_phase_id, returned in sort_order.
                gv.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")

                gv.DataBind()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Row handler for the nested phase grids, attached without a Handles clause. It finds the next
    ''' level's grid by raising the last digit of the sender grid's ID by one, so each level binds
    ''' the one below it.
    ''' </summary>
    Protected Sub ProjectPhaseGrdN_RowBound(sender As Object, e As GridViewRowEventArgs)
        Dim row As GridViewRow
        Dim parent As GridView
        Dim nextGV As GridView
        Dim nextId As String
        Dim currId As String
        Dim strLastChar As String

        row = e.Row

        If Not (row.DataItem Is Nothing) Then
            parent = sender
            currId = parent.ID

            ' The last character must be a single digit, or CDbl throws; "ProjectPhaseGrd1" yields
            ' "1".
            strLastChar = currId.Substring(currId.Length - 1, 1)

            ' Replace changes every occurrence of that digit in the ID, so the digit may appear
            ' only at the end: "ProjectPhaseGrd1" becomes "ProjectPhaseGrd2".
            nextId = currId.Replace(strLastChar, CDbl(strLastChar) + 1)

            If e.Row.RowType = DataControlRowType.DataRow Then

                ' Same rounding as the top-level handler: the trailing two characters are
                ' stripped, the rest is rounded to 2 places, and " %" is appended.
                Dim lbll = TryCast(e.Row.FindControl("percentagelbl"), Label)
                lbll.Text = If(lbll.Text.Length > 2, Math.Round(CDec(lbll.Text.Substring(0, lbll.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbll.Text)

                lbll = TryCast(e.Row.FindControl("actualpercentlbl"), Label)
                lbll.Text = If(lbll.Text.Length > 2, Math.Round(CDec(lbll.Text.Substring(0, lbll.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbll.Text)

                lbll = TryCast(e.Row.FindControl("lblPastPercent"), Label)
                lbll.Text = If(lbll.Text.Length > 2, Math.Round(CDec(lbll.Text.Substring(0, lbll.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbll.Text)
            End If

            ' Unlike the top level, only an exact "1" marks a parent here; a null or empty flag
            ' leaves the row editable and binds no deeper grid.
            If (e.Row.DataItem("node_has_children") & "") = "1" Then

                DirectCast(e.Row.FindControl("txtcurrpct"), TextBox).ReadOnly = True
                DirectCast(e.Row.FindControl("txtcurramt"), TextBox).ReadOnly = True


                ' Each level's row template must contain a grid whose ID is the one computed
                ' above.
                nextGV = DirectCast(row.FindControl(nextId), GridView)
                nextGV.DataSource = ff_GridSource("parent_id = '" + e.Row.DataItem("project_phase_id").ToString + "'")
                nextGV.DataBind()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a new table with the same columns as ViewState("PhaseTable"), holding the rows that
    ''' match pFilter sorted by sort_order. When nothing matches it is empty but keeps its columns.
    ''' PhaseTable must already be in ViewState, or the cast fails.
    ''' </summary>
    Private Function ff_GridSource(pFilter As String) As DataTable
        Dim oTable As New DataTable
        Dim oPhasesV() As DataRow

        ' Clone copies only the structure, so the imported rows fit the columns without bringing
        ' the other phases along.
        oTable = CType(ViewState("PhaseTable"), DataTable).Clone
        oPhasesV = CType(ViewState("PhaseTable"), DataTable).Select(pFilter, "sort_order")


        For Each currRow As DataRow In oPhasesV
            ' ImportRow copies each row, because a DataRow can belong to one table only.
            oTable.ImportRow(currRow)
        Next

        Return oTable
    End Function

    Private Sub lnkFinalizeDraft_Click(sender As Object, e As EventArgs) Handles lnkFinalizeDraft.Click
        ' The Boolean result is not used here; fp_FinalizeDraft updates the page itself.
        fp_FinalizeDraft()
    End Sub
    ''' <summary>
    ''' Finalizes the project's draft invoice and returns whether it succeeded. On success it
    ''' updates the project balances, hides every draft action and removes the stored custom-number
    ''' entry. On failure it shows the actions again. Either way the phase grid and dates are
    ''' refreshed.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim strSQL As String
        Dim strInvoiceId As String
        ' The draft's invoice id is read before finalizing because the cleanup after success needs
        ' it.
        strSQL = "SELECT invoice_id from invoice WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1"
        Dim oReturnValue As String = ""
        strInvoiceId = mdlData.gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        ' Guid.Parse puts the project id into canonical GUID form and throws if the session value
        ' is not a GUID.
        Dim strSingleQuoteProjId As String = Guid.Parse(Session("pid")).ToString
        Dim blnFinalized As Boolean = Invoice.finalizeInvoice(strSingleQuoteProjId, oReturnValue)
        If blnFinalized Then
            Dim DtProjects As New DataTable
            DtProjects = ArchiOffice.Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString()), 1, Session("pid").ToString)
            If DtProjects IsNot Nothing AndAlso DtProjects.Rows.Count > 0 Then
                ' Both balance columns are read as strings, parsed as Decimal and stored as
                ' Double; a null column makes CStr throw.
                Dim OProject As New Project With {.clc_project_retainer_balance = CDbl(Decimal.Parse(CStr(DtProjects.Rows(0)("clc_project_retainer_balance")))), .clc_t_project_balance = CDbl(Decimal.Parse(CStr(DtProjects.Rows(0)("clc_t_project_balance"))))}
                ' Update_project runs twice: once with the project id from the fetched row and
                ' once with the session project id.
                OProject.Update_project(Guid.Parse(DtProjects.Rows(0)("project_id").ToString()), False)


                OProject.Update_project(Guid.Parse(Session("pid")), False)
            End If
            Contact.gf_BillingColor(Session("clientid").ToString())
            hdnDraftExists.Value = 0
            btnactionFinalize.Visible = False
            lnkViewDraft.Visible = False
            lnkDelDraft.Visible = False
            lnkFinalizeDraft.Visible = False
            lnkFinDraftAndPrint.Visible = False
            lnkFinRetDraft.Visible = False
            lnkFinRetDraftAndPrint.Visible = False
            ' Deletes the AOSTABLE row whose ParamName is the invoice id followed by
            ' "_CustomInvNo".
            strSQL = "DELETE FROM AOSTABLE WHERE ParamName = '" & Replace(strInvoiceId, "'", "''") & "_CustomInvNo'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
        Else
            ' When finalizing fails, the draft actions stay available. The two retainer links are
            ' added only when txtRetAvail holds a number above 0.
            btnactionFinalize.Visible = True
            lnkViewDraft.Visible = True
            lnkDelDraft.Visible = True
            lnkFinalizeDraft.Visible = True
            lnkFinDraftAndPrint.Visible = True
            If IsNumeric(txtRetAvail.Text) Then
                If CDbl(txtRetAvail.Text) > 0 Then
                    lnkFinRetDraft.Visible = True
                    lnkFinRetDraftAndPrint.Visible = True
                End If
            End If
        End If
        ' Runs on both paths, so the grid and date boxes always reflect the state after the
        ' attempt.
        lf_fillprojectPhase()
        fp_fillDates()
        Return blnFinalized
    End Function


#Region "Procedures & Functions"

    ''' <summary>
    ''' Floods the Dropdown lists for Interest terms 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FloodDD()

        ' Loads value list 6 once and binds that same table to both the interest-term and
        ' payment-term lists.
        Dim strSQL As String
        Dim DtDD As New DataTable

        Try
            strSQL = "SELECT vl_values_id, description " & _
                    "FROM value_lists_values " & _
                    "where vl_id = 6"

            DtDD = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlConnection), strSQL)

            If Not DtDD Is Nothing Then
                ' An empty row at index 0 gives each list a blank first item.
                DtDD.Rows.InsertAt(DtDD.NewRow(), 0)

                ddlInterestTerm.DataSource = DtDD
                ddlInterestTerm.DataTextField = "description"
                ddlInterestTerm.DataValueField = "vl_values_id"
                ddlInterestTerm.DataBind()

                ddlpaymentterm.DataSource = DtDD
                ddlpaymentterm.DataTextField = "description"
                ddlpaymentterm.DataValueField = "vl_values_id"
                ddlpaymentterm.DataBind()
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Runs on every render, so values set by the click handlers are formatted after those
        ' handlers finish.
        Try
            ' All the currency boxes are formatted here, including those whose formatting the
            ' retainer handlers remove before parsing.
            AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, pocfeeTxb, hourlyAmountTxb, txtTotActFee, _
                                txtTotPastAmt, txtTotCurrAmt, txtTotRem, txtRetAvail, txtRetApply, txtInvAmt, txtInvBal)

            Dim strAnnualRate As String
            strAnnualRate = txtannualrate.Text
            Dim decAnnualRate As Decimal = 0.0
            ' A plain number is treated as a percentage, divided by 100 and formatted with "P":
            ' "7.5" becomes 0.075, shown as about "7.50 %" depending on culture. Text already
            ' shown as "7.50 %" fails Decimal.TryParse, so it is not divided a second time.
            If Decimal.TryParse(strAnnualRate, decAnnualRate) Then
                txtannualrate.Text = (Single.Parse(txtannualrate.Text) / 100).ToString("P")
            End If

            ' When element 77 of ProjectSec is "0", the view link shows a security message in the
            ' browser, and "return false" cancels the postback.
            If Session("ProjectSec")(77) = "0" Then

                lnkViewDraft.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Preview and Print Invoices','Billing & Payments');return false;")

            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Finalizes the draft and then applies part of the retainer to the new invoice. Nothing is
    ''' applied if finalizing fails. When the amount to apply is not numeric, the invoice stays
    ''' finalized with no retainer applied.
    ''' </summary>
    Private Sub lnkFinRetDraft_Click(sender As Object, e As EventArgs) Handles lnkFinRetDraft.Click
        Dim sqlQ As String
        Dim strInvoiceId As String
        ' The id is read before finalizing, while the invoice is still a draft.
        sqlQ = "SELECT invoice_id FROM invoice WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1"
        strInvoiceId = gf_ExecuteQueryScalar(sqlQ, Context.Session("cnGlobal"))
        Dim DtInvoices As DataTable
        If Not fp_FinalizeDraft() Then Exit Sub

        ' The currency formatting is removed first so that IsNumeric and Decimal.TryParse see
        ' plain numbers.
        AOCulture.gf_RemoveFormat(AOCulture.Format.AOCurrency, txtRetApply, txtRetAvail, txtInvAmt)

        If IsNumeric(txtRetApply.Text) Then

            Dim oTDInvoice As TransactionDetailInvoiceList
            Dim OTransaction As Transaction
            '//////////////////////////////
            OTransaction = New Transaction(Guid.Parse(Session("pid").ToString),
                                           Guid.Parse(Session("clientid").ToString), Session("ol_client_id"))
            oTDInvoice = New TransactionDetailInvoiceList

            ' The invoice row is reloaded after finalizing so the transaction works from its
            ' current values; Rows(0) requires that the invoice exists.
            DtInvoices = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "SELECT * FROM invoice WHERE invoice_id = '" &
                                         Replace(strInvoiceId, "'", "''") & "'")
            '

            '*** SET header values
            OTransaction.trans_id = Guid.NewGuid()
            OTransaction.clc_retainer = 0
            OTransaction.clc_credit = 0
            OTransaction.clc_payment = 0
            OTransaction.clc_refund = 0
            ' Passing a property ByRef makes VB copy the parsed value back. If parsing fails, the
            ' amount becomes 0.
            Decimal.TryParse(txtRetApply.Text, OTransaction.amount)
            OTransaction.clc_transaction_type = "Retainer"
            OTransaction.clc_retainer = OTransaction.amount
            OTransaction.flag_payment = 0
            OTransaction.flag_payment_to_retainer = 0
            OTransaction.flag_credit = 0
            OTransaction.flag_refund = 0
            Decimal.TryParse(txtRetAvail.Text, OTransaction.clc_retainer_balance)
            OTransaction.clc_amount_remaining = 0
            OTransaction.created_by_id = New Guid(Session("gs_user_id").ToString)
            OTransaction.cl_client_id = 1
            OTransaction.transaction_date = Now.Date
            OTransaction.InvoiceCollection = New List(Of Invoice)
            ' The finalized invoice is the only item in both InvoiceCollection and
            ' AfecttedInvoices; both names refer to the same list.
            OTransaction.InvoiceCollection.Add(Invoice.convertToInvoice(DtInvoices.Rows(0)))
            OTransaction.AfecttedInvoices = OTransaction.InvoiceCollection
            OTransaction.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_" & _
                        "method, invoice_paid, invoice_remaining, flag_fully_paid"
            Decimal.TryParse(txtRetApply.Text, OTransaction.amounttoapply)
            OTransaction.flag_exported_to_accounting = 0
            OTransaction.flag_retainer = 1
            OTransaction.flag_payment_from_retainer = 1
            OTransaction.create_date = Now.Date
            OTransaction.Modify_date = Now.Date

            ' The second argument adds available and applied with Val: 300 available and 100 to
            ' apply pass 400.
            oTDInvoice.applyToInvoice(OTransaction.InvoiceCollection(0).invoice_id, Val(txtRetAvail.Text) +
                                      Val(txtRetApply.Text), OTransaction)

            '*** SAVE transaction ***
            OTransaction.gf_save()

            'Update the invoice option to show retainer
            sqlQ = "UPDATE invoice_options SET flag_show_retainer = 1 WHERE invoice_id = '" & Replace(strInvoiceId, "'", "''") & "'"
            gf_ExecuteQuery(Session("cnGlobal"), sqlQ)
            'Update the Invoice to reflect the amount applied payments, 
            sqlQ = "UPDATE invoice SET retainer_payment_from= isnull(retainer_payment_from,0) + amount, " &
                    "retainer_balance = ISNULL(retainer_balance, 0) - amount, account_balance = " &
                    "ISNULL(account_balance, 0) - amount " &
                    "FROM transaction_items TI " &
                    "INNER JOIN invoice ON TI.invoice_id = invoice.invoice_id " &
                    "WHERE TI.invoice_id='" & Replace(strInvoiceId, "'", "''") & "' AND invoice_id_on IS NULL"
            gf_ExecuteQuery(Session("cnGlobal"), sqlQ)
            'fil in the invoice_id_on value in the transaction item
            sqlQ = "UPDATE transaction_items SET invoice_id_on = '" & Replace(strInvoiceId, "'", "''") & "' " &
                    "FROM transaction_items TI " &
                    "WHERE TI.invoice_id='" & Replace(strInvoiceId, "'", "''") & "' AND invoice_id_on IS NULL"
            gf_ExecuteQuery(Session("cnGlobal"), sqlQ)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the Retainer controls for display on the Invoice Actions
    ''' To get the Retainer we need to first check if there are any retainer balance on the Endofmonth date
    ''' If there is then we add the retainer avail by every retainer payment to retainer from the start date
    ''' of the draft Invoice
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_setRetainerCtrls()
        ' Fills the retainer boxes. The available balance comes from the project's Transaction. It
        ' is shown as 0 when retainer payments made after the draft was created use it all up;
        ' otherwise the invoice amount and balance are filled in and the amount to apply is set to
        ' 0.
        Dim strSQL As String
        Dim decRet As Decimal
        Dim decRetRem As Decimal
        Dim oTransaction As New Transaction(Guid.Parse(Session("pid").ToString), _
                                            Guid.Parse(Session("clientid").ToString), Session("ol_client_id"))

        ' Sums the payments into the retainer made after the draft's create_date. With no draft,
        ' the subquery yields NULL, nothing matches, and the sum is 0. More than one draft for the
        ' project makes the subquery fail.
        strSQL = "SELECT ISNULL(SUM(ISNULL(amount, 0)), 0) " & _
                "FROM transaction_items TI WHERE flag_retainer_payment_to = 1 " & _
                "AND TI.project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' " & _
                "AND TI.create_date > (SELECT create_date FROM invoice WHERE flag_draft=1 AND project_id = '" & Replace(Session("pid").ToString, "'", "''") & "')"

        decRetRem = gf_ExecuteQueryScalar(strSQL, Context.Session("cnGlobal"))

        ' A missing balance is shown as 0.
        txtRetAvail.Text = If(oTransaction.clc_retainer_balance.HasValue, oTransaction.clc_retainer_balance.Value, 0)

        If IsNumeric(txtRetAvail.Text) Then
            decRet = CDec(txtRetAvail.Text)
        End If
        txtRetAvail.Text = Decimal.Round(decRet, 2, MidpointRounding.AwayFromZero)
        ' The later payments are subtracted only for this check, and the displayed balance keeps
        ' the full amount. A balance of 150 with 200 of later payments gives -50, so the box shows
        ' 0.
        If CDbl(txtRetAvail.Text) - decRetRem <= 0 Then
            txtRetAvail.Text = 0
            Exit Sub
        End If
        ' strSQL is reused to hold the draft's invoice amount.
        strSQL = gf_ExecuteQueryScalar("SELECT invoice_amount FROM invoice " &
                                       "WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") &
                                       "' AND flag_draft=1", Context.Session("cnGlobal"))
        ' A non-numeric or missing amount leaves the invoice boxes and the amount to apply
        ' unchanged.
        If IsNumeric(strSQL) Then
            decRet = Decimal.Round(CDec(strSQL), 2, MidpointRounding.AwayFromZero)
            txtInvAmt.Text = decRet
            txtInvBal.Text = decRet
            txtRetApply.Text = 0
        End If
    End Sub

    ''' <summary>
    ''' Setup the Custom dates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_fillDates()
        ' Loads the invoice date and the cut-off start and end dates from the settings, formats
        ' each for display, and copies each into both its hidden field and its text box.
        Dim strSQL As String
        Dim strKey As String
        Dim strDefault As String
        Dim strInvDate As String
        Dim strCutOffDate As String
        Dim strCutOfStartDate As String

        'This is the invoice date
        strKey = ""
        strDefault = "INVOICEDATE"
        ' Despite the swapped variable names, all three reads pass "" first and the setting name
        ' second. This matches the gf_WriteSettings("", name, value) calls in btnContinue_Click.
        strSQL = gf_GetSettings(strKey, strDefault, "", "String")
        strInvDate = AOCulture.gf_ApplyDateFormat(strSQL)

        'This is the cut-off end date
        strDefault = ""
        strKey = "CUTOFENDDATE"
        strSQL = gf_GetSettings(strDefault, strKey, "", "String")
        strCutOffDate = AOCulture.gf_ApplyDateFormat(strSQL)

        'This is the cut-off start date
        strKey = ""
        strDefault = "CUTOFSTARTDATE"
        strSQL = gf_GetSettings(strKey, strDefault, "", "String")
        strCutOfStartDate = AOCulture.gf_ApplyDateFormat(strSQL)

        ' The hidden fields are what btnContinue_Click reads back and saves.
        hdncutofenddate.Value = strCutOffDate
        hdninvoicedate.Value = strInvDate

        invoicedateTxt.Text = strInvDate
        cutofenddateTxt.Text = strCutOffDate

        hdncutofstartdate.Value = strCutOfStartDate
        cutofstartdateTxt.Text = strCutOfStartDate

    End Sub

    ''' <summary>
    ''' Finalizes the draft and opens the finalized invoice's preview. The finalize result is
    ''' ignored, so the preview runs even if finalizing failed.
    ''' </summary>
    Private Sub lnkFinDraftAndPrint_Click(sender As Object, e As EventArgs) Handles lnkFinDraftAndPrint.Click
        Dim strSQL As String
        Dim strInvoiceId As String

        strSQL = "SELECT invoice_id from invoice WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1"
        strInvoiceId = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

        'Finalize the draft
        fp_FinalizeDraft()

        'Get the invocie_number
        strInvoiceId = gf_ExecuteQueryScalar("SELECT invoice_number FROM invoice WHERE invoice_id ='" &
                                             Replace(strInvoiceId, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))

        'enable the preview of new invoice
        Invoice.gf_PreviewInvoice(strInvoiceId, False, "", False, False)
        ' When AbortTemplateLoad is True after the preview, the flag is reset and no report window
        ' opens.
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
            Exit Sub
        End If

        ' Opens ReportCenter with CONTEXTREPORT in a popup. The key "MyWin" allows one such block
        ' per request.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=" &
                                                    "Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT" &
                                                    "&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800," &
                                                    "scrollbars=1,resizable=1, width=900');</script>")

    End Sub

    ''' <summary>
    ''' Same as lnkFinRetDraft_Click, followed by a preview of the finalized invoice. Both the
    ''' retainer application and the preview run only when the amount to apply is numeric.
    ''' </summary>
    Private Sub lnkFinRetDraftAndPrint_Click(sender As Object, e As EventArgs) Handles lnkFinRetDraftAndPrint.Click
        Dim sqlQ As String
        Dim strInvoiceNumber As String
        Dim strInvoiceid As String
        Dim DtInvoices As DataTable

        strInvoiceid = gf_ExecuteQueryScalar("SELECT invoice_id FROM invoice WHERE project_id = '" &
                                             Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1", Context.Session("cnGlobal"))
        'First finalize the invoice
        If Not fp_FinalizeDraft() Then Exit Sub
        ' The number is read after a successful finalize, looked up by the id captured while the
        ' invoice was still a draft.
        strInvoiceNumber = gf_ExecuteQueryScalar("SELECT invoice_number FROM invoice " &
                                                 "WHERE invoice_id = '" & Replace(strInvoiceid, "'", "''") & "'", Context.Session("cnGlobal"))
        'Then Apply the Retainer
        AOCulture.gf_RemoveFormat(AOCulture.Format.AOCurrency, txtRetApply, txtRetAvail, txtInvAmt)

        If IsNumeric(txtRetApply.Text) Then


            Dim oTDInvoice As TransactionDetailInvoiceList
            Dim OTransaction As Transaction
            '//////////////////////////////
            OTransaction = New Transaction(Guid.Parse(Session("pid").ToString),
                                           Guid.Parse(Session("clientid").ToString), Session("ol_client_id"))
            oTDInvoice = New TransactionDetailInvoiceList

            DtInvoices = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "SELECT * FROM invoice WHERE invoice_id = '" &
                                         Replace(strInvoiceid, "'", "''") & "'")
            '

            '*** SET header values
            OTransaction.trans_id = Guid.NewGuid()
            OTransaction.clc_retainer = 0
            OTransaction.clc_credit = 0
            OTransaction.clc_payment = 0
            OTransaction.clc_refund = 0
            Decimal.TryParse(txtRetApply.Text, OTransaction.amount)
            OTransaction.clc_transaction_type = "Retainer"
            OTransaction.clc_retainer = OTransaction.amount
            OTransaction.flag_payment = 0
            OTransaction.flag_payment_to_retainer = 0
            OTransaction.flag_credit = 0
            OTransaction.flag_refund = 0
            Decimal.TryParse(txtRetAvail.Text, OTransaction.clc_retainer_balance)
            OTransaction.clc_amount_remaining = 0
            OTransaction.created_by_id = New Guid(Session("gs_user_id").ToString)
            OTransaction.cl_client_id = 1
            OTransaction.transaction_date = Now.Date
            OTransaction.InvoiceCollection = New List(Of Invoice)
            OTransaction.InvoiceCollection.Add(Invoice.convertToInvoice(DtInvoices.Rows(0)))
            OTransaction.AfecttedInvoices = OTransaction.InvoiceCollection
            OTransaction.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_" & _
                        "method, invoice_paid, invoice_remaining, flag_fully_paid"
            Decimal.TryParse(txtRetApply.Text, OTransaction.amounttoapply)
            OTransaction.flag_exported_to_accounting = 0
            OTransaction.flag_retainer = 1
            OTransaction.flag_payment_from_retainer = 1
            OTransaction.create_date = Now.Date
            OTransaction.Modify_date = Now.Date

            ' As in lnkFinRetDraft_Click, available plus applied is passed; 300 and 100 pass 400.
            oTDInvoice.applyToInvoice(OTransaction.InvoiceCollection(0).invoice_id, Val(txtRetAvail.Text) +
                                      Val(txtRetApply.Text), OTransaction)

            '*** SAVE transaction ***
            OTransaction.gf_save()

            'Update the invoice option to show retainer
            sqlQ = "UPDATE invoice_options SET flag_show_retainer = 1 WHERE invoice_id = '" & Replace(strInvoiceid, "'", "''") & "'"
            gf_ExecuteQuery(Session("cnGlobal"), sqlQ)
            'Update the Invoice to reflect the amount applied payments, 
            sqlQ = "UPDATE invoice SET retainer_payment_from= isnull(retainer_payment_from,0) + amount, " &
                    "retainer_balance = ISNULL(retainer_balance, 0) - amount, account_balance = " &
                    "ISNULL(account_balance, 0) - amount " &
                    "FROM transaction_items TI " &
                    "INNER JOIN invoice ON TI.invoice_id = invoice.invoice_id " &
                    "WHERE TI.invoice_id='" & Replace(strInvoiceid, "'", "''") & "' AND invoice_id_on IS NULL"
            gf_ExecuteQuery(Session("cnGlobal"), sqlQ)
            'fil in the invoice_id_on value in the transaction item
            sqlQ = "UPDATE transaction_items SET invoice_id_on = '" & Replace(strInvoiceid, "'", "''") & "' " &
                    "FROM transaction_items TI " &
                    "WHERE TI.invoice_id='" & Replace(strInvoiceid, "'", "''") & "' AND invoice_id_on IS NULL"
            gf_ExecuteQuery(Session("cnGlobal"), sqlQ)

            'Prepare
            Invoice.gf_PreviewInvoice(strInvoiceNumber, False, "", False, False)
            ' An aborted template load skips the report window.
            If Session("AbortTemplateLoad") = True Then
                Session("AbortTemplateLoad") = False
                Exit Sub
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=" &
                                                        "Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT" &
                                                        "&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800," &
                                                        "scrollbars=1,resizable=1, width=900');</script>")
        End If

    End Sub
  
    ''' <summary>
    ''' Continues past the invoice dialog: keeps its dates as the user settings and generates the
    ''' project's draft invoice for that period; the draft actions are then shown.
    ''' </summary>
    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Dim LinvNo As String
        ' These defaults apply when a date box is empty: the period starts 01/01/2000 and ends
        ' today.
        Dim beginBillingDate As Date = CDate("01/01/2000")
        Dim endBillingDate As Date = Today.Date
        Try
            ' The dialog dates are stored in system date format as user settings before the
            ' invoice is generated.
            gf_WriteSettings("", "INVOICEDATE", CType(AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value), String))
            gf_WriteSettings("", "CUTOFENDDATE", CType(AOCulture.gf_ConvertToSystemDate(hdncutofenddate.Value), String))
            If hdncutofstartdate.Value <> "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", CType(AOCulture.gf_ConvertToSystemDate(hdncutofstartdate.Value), String))
            Else
                ' An empty start date is written as "" so that the stored start date is cleared.
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If
            ' The dates are reloaded from the settings, so the period read next comes from what
            ' was just stored.
            fp_fillDates()
            If cutofstartdateTxt.Text <> "" Then beginBillingDate = AOCulture.gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            If cutofenddateTxt.Text <> "" Then endBillingDate = AOCulture.gf_ConvertToSystemDate(cutofenddateTxt.Text)
            ' hdnPermitted must hold "True" or "False" for CBool.
            LinvNo = Invoice.gf_GenerateInvoice(Session("pid").ToString, Me, AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value), beginBillingDate, endBillingDate, False, True, CBool(hdnPermitted.Value), hdnCustInvNo.Value)
            ' Results "4" to "7" are passed to the client script as sDialog and leave the draft
            ' actions unchanged. Any other non-empty result counts as success, and an empty result
            ' changes nothing.
            If LinvNo = "4" OrElse LinvNo = "5" OrElse LinvNo = "6" OrElse LinvNo = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = " & LinvNo & ";", True)
            ElseIf LinvNo <> "" Then
                ' After a successful generation, the custom number and permission are reset for
                ' the next run, and the page is marked as having a draft.
                hdnCustInvNo.Value = ""
                hdnPermitted.Value = "False"
                hdnDraftExists.Value = 1
                btnactionFinalize.Visible = True
                lnkViewDraft.Visible = True
                lnkDelDraft.Visible = True
                lnkFinalizeDraft.Visible = True
                lnkFinDraftAndPrint.Visible = True
                lf_fillprojectPhase()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closes the tax dialog with the taxes applied: the options, taxes among them, are saved.
    ''' </summary>
    Private Sub btntaxdone_Click(sender As Object, e As EventArgs) Handles btntaxdone.Click
        fp_SaveAll()
    End Sub

    ''' <summary>
    ''' Deletes the project's draft invoice (its slips go back to unbilled) and hides the draft actions.
    ''' </summary>
    Private Sub lnkDelDraft_Click(sender As Object, e As EventArgs) Handles lnkDelDraft.Click
        Dim strInvoiceId As String
        ' Appending "" turns a missing id into "", so deletion is attempted only when a draft
        ' exists.
        strInvoiceId = gf_ExecuteQueryScalar("SELECT invoice_id from invoice WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1", HttpContext.Current.Session("cnGlobal")) & ""
        If strInvoiceId <> "" AndAlso Invoice.deleteAnyInvoice(strInvoiceId, Session("pid").ToString, Session("gs_ol_client").ToString, True) Then
            hdnDraftExists.Value = 0
            btnactionFinalize.Visible = False
            lnkViewDraft.Visible = False
            lnkDelDraft.Visible = False
            lnkFinalizeDraft.Visible = False
            lnkFinDraftAndPrint.Visible = False
            lnkFinRetDraft.Visible = False
            lnkFinRetDraftAndPrint.Visible = False
        End If
        ' The grid and dates are refreshed whether or not the delete succeeded.
        lf_fillprojectPhase()
        fp_fillDates()
    End Sub

    ''' <summary>
    ''' Shows the project's draft invoice in the report center.
    ''' </summary>
    Private Sub lnkViewDraft_Click(sender As Object, e As EventArgs) Handles lnkViewDraft.Click
        Dim strInvoiceNumber As String
        ' With no draft, the number is missing and is passed to the preview as is.
        strInvoiceNumber = gf_ExecuteQueryScalar("SELECT invoice_number from invoice WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1", HttpContext.Current.Session("cnGlobal"))
        Invoice.gf_PreviewInvoice(strInvoiceNumber, False, "", False, False)
        ' An aborted template load skips the report window.
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
            Exit Sub
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=" &
                                                    "Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT" &
                                                    "&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800," &
                                                    "scrollbars=1,resizable=1, width=900');</script>")
    End Sub
End Class

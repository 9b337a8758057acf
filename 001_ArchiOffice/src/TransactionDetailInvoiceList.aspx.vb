' Lets a user spread the amount of the transaction kept in Session("transObj") over open invoices,
' either one chosen invoice or a whole project, and shows the result in three grids: projects with
' their balances, unpaid invoices, and the transaction items created so far. Each request reloads
' the transaction from the session and rebuilds the project and invoice grids. Grid selection
' events then call applyToInvoice, applyToProject or the removal of an item; these change
' invoices, add TransactionItem objects and adjust the balance columns of the transaction's
' HelperTable. Footer totals live in page fields that seProjectFooter and setinvoiceFooter fill
' and the RowDataBound handlers read, so those methods must run before each DataBind. Balances are
' then rounded to two places and copied into hidden fields for the client.
Imports System.Web
Imports System.Web.UI.WebControls

Public Class TransactionDetailInvoiceList
    Inherits System.Web.UI.Page


#Region "Parameters"
    ''' <summary>
    ''' Project that amounts are applied to; it starts from TransactionDetail._projectId and is
    ''' replaced by the key of a selected project row or by the project of a passed transaction.
    ''' </summary>
    Private _projectId As Guid?
    Private _clientid As Guid?
    ''' <summary>
    ''' Working transaction, read again from Session("transObj") on every request; its
    ''' InvoiceCollection, TransactionItems, ProjectCollection and HelperTable are what the methods
    ''' below read and change.
    ''' </summary>
    Private _transaction As Transaction
    ''' <summary>
    ''' Invoice footer sums of amount, paid and remaining, set by setinvoiceFooter and shown by
    ''' projectinvoiceGrd_RowDataBound.
    ''' </summary>
    Public _invtotal As Decimal
    Protected _paidtotal As Decimal
    Protected _duetotal As Decimal
    ''' <summary>
    ''' Sum of the amounts of transaction items not marked Deleted; shown in the item grid footer
    ''' and copied into _transAppliedAmount.
    ''' </summary>
    Protected _transaitemtotla As Decimal
    ''' <summary>
    ''' Sums over every HelperTable row of the project balance and retainer balance columns, set by
    ''' seProjectFooter for the project grid footer; _projectbalance also becomes the transaction's
    ''' account balance.
    ''' </summary>
    Public _projectbalance As Decimal
    Protected _retainderbalance As Decimal

#End Region

#Region "Methods"
    ''' <summary>
    ''' Page Load Event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A request whose session no longer holds its own ID ends here: the timeout message is
        ' written and Response.End stops the page before the session transaction is touched.
        If Session("ID") <> Session.SessionID Then
            'Session has expired
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Put user code to initialize the page here
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' Project and client come from shared fields of TransactionDetail, not from this
            ' page's controls.
            _projectId = TransactionDetail._projectId
            _clientid = TransactionDetail._clientid
            _transaction = CType(Session("transObj"), Transaction)
            ' The project and invoice grids are rebuilt on every request so their footers match
            ' the session state, while the item grid is only bound on first load; postback
            ' handlers that change items call ff_FillTransactionDetailGrd themselves.
            Call ff_FillProjectGrd()
            Call ff_FillInvoiceGrd()
            If Not Page.IsPostBack Then

                Call ff_FillTransactionDetailGrd()
                AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            End If

        Catch ex As Exception

        Finally
            ' Runs even when loading throws, so date and currency settings are still registered;
            ' on a first load they are added twice, once inside the If.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End Try

    End Sub
    ''' <summary>
    ''' Method to fill th Invoice Grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ff_FillInvoiceGrd()
        Try
            Dim transHelperTable = _transaction.HelperTable
            ' Only invoices whose flag_fully_paid is Nothing or anything other than 1 are listed,
            ' so an invoice drops out of the grid once applyToInvoice or applyToProject marks it
            ' paid.
            Dim lstInvoices = _transaction.InvoiceCollection.Where(Function(i) i.flag_fully_paid Is Nothing OrElse Not (i.flag_fully_paid = 1)).Select(Function(i) i).ToList
            ' Footer totals must be computed before DataBind because the footer row is filled
            ' during binding; they cover the whole InvoiceCollection, fully paid invoices
            ' included.
            setinvoiceFooter()
            If lstInvoices.Count = 0 Then
                ' The condition 1>2 is never true, so the query returns the invoice columns with
                ' no rows, letting the grid bind an empty source of the right shape.
                Dim _invoiceTable As DataTable = TypeHelper.gf_GetDataTable("select * from invoice where 1>2")
                projectinvoiceGrd.DataSource = _invoiceTable
                projectinvoiceGrd.DataBind()
            Else
                projectinvoiceGrd.DataSource = lstInvoices
                projectinvoiceGrd.DataBind()
            End If

        Catch ex As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Method to fill the Transaction detail Grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ff_FillTransactionDetailGrd()
        Try
            If _transaction.TransactionItems.Count = 0 Then
                ' The never-true condition yields only the two columns, so the grid can bind with
                ' no rows when the transaction has no items.
                Dim _transactionItem As DataTable = TypeHelper.gf_GetDataTable("select transaction_item_id ,case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then null else invoice_id_on end as tInvoice_id_on from transaction_items where 1>2")
                transItemDetailGrd.DataSource = _transactionItem
            Else
                ' Items flagged Deleted stay in TransactionItems but are hidden here; when they
                ' are the only items, the grid gets an empty schema table as in the branch above.
                transItemDetailGrd.DataSource = _transaction.TransactionItems.Where(Function(t) Not t.State = BoState.Deleted).ToList
                If Not transItemDetailGrd.DataSource Is Nothing AndAlso transItemDetailGrd.DataSource.count = 0 Then
                    Dim _transactionItem As DataTable = TypeHelper.gf_GetDataTable("select transaction_item_id,case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then null else invoice_id_on end as tInvoice_id_on from transaction_items where 1>2")
                    transItemDetailGrd.DataSource = _transactionItem
                End If
            End If
            transItemDetailGrd.DataBind()
        Catch ex As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Method to fill the Project grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ff_FillProjectGrd()
        Try
            ' Balance sums are computed first for the footer; when HelperTable has no rows the
            ' grid is not rebound.
            Call seProjectFooter()

            If _transaction.HelperTable IsNot Nothing AndAlso _transaction.HelperTable.Rows.Count > 0 Then
                projectsGrd.DataSource = _transaction.HelperTable
                projectsGrd.DataBind()
            End If


        Catch ex As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try
    End Sub
    Public Sub fillTransactionDetail()
        Try

            Dim _transaction = Session("transObj")


        Catch ex As Exception

        End Try
    End Sub
    Private Sub projectinvoiceGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projectinvoiceGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Footer Then
            ' Formats the totals computed by setinvoiceFooter with two decimals in the currency
            ' format of AOCulture.
            CType((e.Row.FindControl("lblinvoicetotal")), Label).Text = AOCulture.gf_ApplyCurrencyFormat(_invtotal.ToString, 2)
            CType((e.Row.FindControl("lblpaidtotal")), Label).Text = AOCulture.gf_ApplyCurrencyFormat(_paidtotal.ToString, 2)
            CType((e.Row.FindControl("lblduetotal")), Label).Text = AOCulture.gf_ApplyCurrencyFormat(_duetotal.ToString, 2)
        End If
    End Sub
    Protected Sub projectinvoiceGrd_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles projectinvoiceGrd.SelectedIndexChanged
        ' The data key of the selected row is the invoice id; its invoice_remaining, or 0 when the
        ' invoice or the value is missing, is passed as the limit the applied amount may not
        ' exceed.
        If projectinvoiceGrd.SelectedDataKey IsNot Nothing Then
            Dim _InvId = New Guid(projectinvoiceGrd.SelectedDataKey.Value.ToString)
            Dim _invamount As Decimal = 0
            If _transaction IsNot Nothing AndAlso _transaction.InvoiceCollection IsNot Nothing Then
                Dim _selInvoice = _transaction.InvoiceCollection.Where(Function(i) i.invoice_id = _InvId).Select(Function(i) i).DefaultIfEmpty().First
                If _selInvoice IsNot Nothing AndAlso _selInvoice.invoice_remaining IsNot Nothing Then
                    _invamount = CType(_selInvoice.invoice_remaining, Decimal)
                End If
            End If
            applyToInvoice(_InvId, _invamount)
            ' applyToInvoice adds the new item but does not rebind the item grid, so it is rebound
            ' here.
            Call ff_FillTransactionDetailGrd()

        End If
    End Sub


    ''' <summary>
    '''To Control the trans data control
    ''' </summary>
    ''' <param name="_transaction"></param>
    ''' <param name="panelcontrol"></param>
    ''' <remarks></remarks>
    Public Shared Sub setTransactionControlData(ByRef _transaction As Transaction, ByRef panelcontrol As Panel)
        ' Each failing statement is skipped and the next one runs, so a missing control or a
        ' Nothing value leaves that control unchanged rather than raising.
        On Error Resume Next
        Dim _ctr As Object

        ' The absolute amount to apply is subtracted from amount and the rest is added to the
        ' previous remaining value. Example: amount 500, amounttoapply 200 and
        ' clc_amount_remaining 0 give 300; a second call with the same values gives 600, so the
        ' result builds on earlier calls.
        _transaction.clc_amount_remaining = (_transaction.amount) - Math.Abs(_transaction.amounttoapply) + _transaction.clc_amount_remaining

        _ctr = panelcontrol.FindControl("_transDate")


        _ctr = panelcontrol.FindControl("_transAmount")
        ' _ctr is late bound, so Value is set on whatever control carries that id.
        If Not _ctr Is Nothing Then _ctr.Value = _transaction.amount

        _ctr = panelcontrol.FindControl("_transAmountRemaing")
        If Not _ctr Is Nothing Then _ctr.Value = _transaction.clc_amount_remaining
        _ctr = panelcontrol.FindControl("_transAmountApply")
        ' The apply field receives the remaining amount, not amounttoapply.
        If Not _ctr Is Nothing Then _ctr.Value = _transaction.clc_amount_remaining
    End Sub

    ''' <summary>
    ''' Applies the transaction's amounttoapply to one invoice in InvoiceCollection, capped by
    ''' _InvIdRemaining rounded to cents. When pTransaction is passed, it and its project_id replace
    ''' the page's, the panel is not read, and the method returns right after the invoice, item and
    ''' HelperTable changes without touching controls or grids.
    ''' </summary>
    Public Sub applyToInvoice(ByVal _InvId As Guid, ByVal _InvIdRemaining As Decimal, Optional ByVal pTransaction As Transaction = Nothing)
        Try
            If Not pTransaction Is Nothing Then
                _transaction = pTransaction
                _projectId = _transaction.project_id
            End If


            Dim _ctr As Object
            If Not _transaction Is Nothing AndAlso pTransaction Is Nothing Then
                ' Only for the page's own transaction is TransactionDetail.setMainTransactionData
                ' run with transFieldspnl, before amounttoapply is read below.
                TransactionDetail.setMainTransactionData(_transaction, transFieldspnl)
            End If
            Dim _transRemaing = _transaction.clc_amount_remaining
            Dim _transactionAmountApply = _transaction.clc_amount_remaining

            Dim _transAmount = _transaction.amounttoapply

            Dim _invoice = _transaction.InvoiceCollection.Where(Function(invcl) invcl.invoice_id = _InvId).Select(Function(invc) invc).DefaultIfEmpty().First

            ' An id missing from InvoiceCollection ends the method with nothing changed.
            If _invoice Is Nothing Then Exit Sub
            Dim _transitem As New TransactionItem
            ' Zero or negative amounts skip the application but, for the page's own transaction,
            ' still refresh the balances and grids below.
            If _transAmount > 0 Then

                If _transAmount <= Math.Round(_InvIdRemaining, 2, MidpointRounding.AwayFromZero) Then
                    If _transAmount = Math.Round(_InvIdRemaining, 2, MidpointRounding.AwayFromZero) Then
                        ' When the amount equals the remaining amount only after rounding, the
                        ' unrounded remaining is used so the invoice is not overpaid. Example:
                        ' remaining 99.995 rounds away from zero to 100.00; an amount of 100.00
                        ' passes both tests and is cut to 99.995.
                        If _transAmount > _InvIdRemaining Then
                            _transAmount = _InvIdRemaining
                        End If
                    End If

                    If _invoice.invoice_paid Is Nothing Then _invoice.invoice_paid = 0
                    _invoice.invoice_paid += _transAmount

                    If _invoice.payment_received Is Nothing Then _invoice.payment_received = 0
                    _invoice.payment_received += _transAmount
                    ' A Nothing invoice_remaining stays Nothing through the subtraction and
                    ' becomes 0 on the next line.
                    _invoice.invoice_remaining -= _transAmount
                    If _invoice.invoice_remaining Is Nothing Then _invoice.invoice_remaining = 0

                    ' Cent-level residue, such as 0.004 left after a payment, is cleared so the
                    ' invoice can count as fully paid.
                    If Math.Round(_invoice.invoice_remaining.Value, 2, MidpointRounding.AwayFromZero) = 0 Then
                        _invoice.invoice_remaining = 0
                    End If
                    _invoice.State = BoState.Dirty
                    _invoice.modify_date = Date.Now
                    _invoice.modified_by_id = New Guid(Session("gs_user_id").ToString)
                    ' A paid-off invoice gets flag_fully_paid 1, which removes it from the invoice
                    ' grid, and clc_outstanding follows that flag.
                    If _invoice.invoice_remaining <= 0 Then
                        _invoice.flag_fully_paid = 1
                        _invoice.invoice_remaining = 0
                    End If

                    If _invoice.flag_fully_paid = 1 Then
                        _invoice.clc_outstanding = 0
                    Else
                        _invoice.clc_outstanding = 1
                    End If

                    ' Each changed invoice is recorded once in AfecttedInvoices, however many
                    ' times amounts are applied to it.
                    If Not _transaction.AfecttedInvoices.Contains(_invoice) Then
                        _transaction.AfecttedInvoices.Add(_invoice)
                    End If
                    ' The invoice is moved to the page's project, and the new item takes the
                    ' invoice's project name and number and the transaction's account, notes, date
                    ' and type flags, with the applied amount.
                    _invoice.project_id = _projectId
                    _transitem = New TransactionItem
                    _transitem.create_date = Date.Now
                    _transitem._tProjectName = _invoice.clc_project_name
                    _transitem._tProjectnumber = _invoice.clc_project_number
                    _transitem.transaction_item_id = Guid.NewGuid()
                    _transitem.created_by_id = New Guid(Session("gs_user_id").ToString)
                    _transitem.invoice_id = _invoice.invoice_id
                    ' ol_client_id is fixed at 1, the same value the queries in applyToProject
                    ' filter on.
                    _transitem.ol_client_id = 1
                    _transitem.project_id = _projectId
                    _transitem.trans_id = _transaction.trans_id
                    _transitem.trans_type = _transaction.clc_transaction_type
                    _transitem.notes = _transaction.notes
                    _transitem.tran_item_date = _transaction.transaction_date
                    _transitem.TInvoice_Number = _invoice.invoice_number
                    _transitem.account_code = _transaction.account_code
                    _transitem.account_text = _transaction.account_name
                    _transitem.amount = _transAmount
                    _transitem.created_by_id = New Guid(Session("gs_user_id").ToString)
                    _transitem.flag_payment = _transaction.flag_payment
                    _transitem.flag_credit = _transaction.flag_credit
                    _transitem.flag_refund = _transaction.flag_refund
                    _transitem.flag_retainer = _transaction.flag_retainer
                    ' A Nothing remaining amount becomes 0 so setTransactionControlData has a
                    ' number to add to.
                    If _transaction.clc_amount_remaining Is Nothing Then
                        _transaction.clc_amount_remaining = 0
                    End If

                    _transaction.TransactionItems.Add(_transitem)

                    'get the project transaction helable is total up to date or not 
                    ''For Projects


                    Dim _ResultTable = (From pr In _transaction.HelperTable
                        Where pr.Field(Of Guid)("project_id") = _invoice.project_id OrElse pr.Field(Of String)("project_number") = _invoice.clc_project_number).DefaultIfEmpty.First


                    ' The project row is matched by project id or by project number; the applied
                    ' amount comes off its project balance and, for retainer transactions, off its
                    ' retainer balance too, with DBNull counted as 0. Example: balance 1200 and
                    ' amount 200 leave 1000.
                    If Not _ResultTable Is Nothing Then

                        Dim colList As New List(Of String)
                        colList.Add("clc_t_project_balance")

                        If _transaction.flag_retainer = 1 Then
                            colList.Add("clc_project_retainer_balance")
                        End If
                        For Each fl In colList
                            Dim _ctrValue As Object
                            _ctrValue = If(_ResultTable(fl) Is DBNull.Value, 0, _ResultTable(fl))
                            If Not _ctrValue Is Nothing OrElse Not _ctrValue Is DBNull.Value Then
                                _ResultTable(fl) = _ctrValue - (_transAmount)
                            End If
                        Next
                    End If   '_ResultTable
                Else

                    ' An amount above the invoice's rounded remaining is refused with a browser
                    ' alert and nothing is changed.
                    ClientScript.RegisterStartupScript(Me.Page.GetType(), "alertme", "<script>alert('You can not apply more than the balance owed for the invoice.')</script>")

                End If
            End If

            ' Callers that passed their own transaction get only the data changes.
            If Not pTransaction Is Nothing Then
                Exit Sub
            End If


            ' Project amounts are taken for the project id in Session("pid"), then the transaction
            ' fields, the invoice grid and the project grid are refreshed from the changed data.
            TransactionDetail.gf_setProjectAmount(New Guid(Session("pid").ToString), _transaction.HelperTable, _hiddenprojectbalance, _hiddenretainerbalance)
            setTransactionControlData(_transaction, transFieldspnl)
            ff_FillInvoiceGrd()
            ff_FillProjectGrd()
            If _transaction.HelperTable IsNot Nothing AndAlso _transaction.HelperTable.Rows.Count > 0 Then


                Dim _ResultTable = (From pr In _transaction.HelperTable
                         Where pr.Field(Of Guid)("project_id") = _transaction.project_id).DefaultIfEmpty.First

                ' Only the transaction's own project row decides the balances: a retainer
                ' transaction takes that row's retainer balance when it parses as Decimal, and the
                ' account balance becomes the sum of project balances over all rows from
                ' seProjectFooter.
                If Not _ResultTable Is Nothing Then
                    Dim _dpretainerBalance As Decimal
                    If _transaction.flag_retainer = 1 AndAlso Decimal.TryParse(_ResultTable("clc_project_retainer_balance"), _dpretainerBalance) Then
                        _transaction.clc_retainer_balance = _dpretainerBalance
                    End If
                    Call seProjectFooter()
                    _transaction.clc_account_balance = _projectbalance
                End If

                '<!-- Added 042013 -->
                If _transaction.clc_account_balance Is Nothing Then _transaction.clc_account_balance = 0
                ' Both balances are rounded to cents before going into the hidden fields read by
                ' the client.
                _transaction.clc_account_balance = Math.Round(_transaction.clc_account_balance.Value, 2, MidpointRounding.AwayFromZero)
                _hiddenretainerbalance.Value = Math.Round(_transaction.clc_retainer_balance.Value, 2, MidpointRounding.AwayFromZero)
                _hiddenprojectbalance.Value = _transaction.clc_account_balance
            End If
            '<!-- Added 042013 Above
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Selecting a row of the item grid removes that item: its data key is the item id, which
    ''' TransactionDetail.deleteTransactionItem receives along with the transaction's items,
    ''' invoices and HelperTable.
    ''' </summary>
    Protected Sub transItemDetailGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles transItemDetailGrd.SelectedIndexChanged
        Dim tItemId = New Guid(transItemDetailGrd.SelectedDataKey.Value.ToString)
        Dim _HelperTable As DataTable = _transaction.HelperTable


        TransactionDetail.deleteTransactionItem(_transaction, tItemId, _transaction.TransactionItems, _transaction.InvoiceCollection, _HelperTable)


        ' Balances here use _projectId, not Session("pid") as in applyToInvoice and
        ' applyToProject, and the grids are rebuilt before lf_SetPbalance so _projectbalance holds
        ' fresh sums.
        TransactionDetail.gf_setProjectAmount(_projectId, _transaction.HelperTable, _hiddenprojectbalance, _hiddenretainerbalance)
        Call ff_FillInvoiceGrd()
        Call ff_FillProjectGrd()
        Call ff_FillTransactionDetailGrd()
        Call lf_SetPbalance()
    End Sub

    ''' <summary>
    ''' Recomputes the balances from the transaction's own project row and copies them to the hidden
    ''' fields. For retainer transactions only the retainer balance changes: always for payments to
    ''' the retainer, and for payments from it only when a value is already set; other transactions
    ''' take the account balance from seProjectFooter.
    ''' </summary>
    Private Sub lf_SetPbalance()
        Dim _ctr As Object
        Try
            '<!-- Added 042013 -->
            If _transaction.HelperTable IsNot Nothing AndAlso _transaction.HelperTable.Rows.Count > 0 Then
                Dim _ResultTable = (From pr In _transaction.HelperTable
                         Where pr.Field(Of Guid)("project_id") = _transaction.project_id).DefaultIfEmpty.First
                If Not _ResultTable Is Nothing Then
                    Dim _dpretainerBalance As Decimal
                    If _transaction.flag_retainer = 1 Then
                        If Decimal.TryParse(_ResultTable("clc_project_retainer_balance"), _dpretainerBalance) Then
                            If _transaction.flag_payment_to_retainer = 1 Then
                                _transaction.clc_retainer_balance = _dpretainerBalance
                            ElseIf _transaction.flag_payment_from_retainer = 1 Then
                                If _transaction.clc_retainer_balance IsNot Nothing Then
                                    _transaction.clc_retainer_balance = _dpretainerBalance
                                End If
                            End If
                        End If
                    Else
                        Call seProjectFooter()
                        _transaction.clc_account_balance = _projectbalance

                    End If
                End If
                '<!-- Added 042013 -->
                If _transaction.clc_account_balance Is Nothing Then _transaction.clc_account_balance = 0
                ' For the REFUNDRDO type the account balance is the project sum even on the
                ' retainer path, using _projectbalance from the latest seProjectFooter call, which
                ' ff_FillProjectGrd makes before each call of this method.
                If _transType.Value.ToUpper = "REFUNDRDO" Then
                    _transaction.clc_account_balance = _projectbalance
                End If
                _transaction.clc_account_balance = Math.Round(_transaction.clc_account_balance.Value, 2, MidpointRounding.AwayFromZero)
                _hiddenretainerbalance.Value = Math.Round(_transaction.clc_retainer_balance.Value, 2, MidpointRounding.AwayFromZero)
                _hiddenprojectbalance.Value = _transaction.clc_account_balance
                '<!-- Added 042013 Above
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub setinvoiceFooter()
        On Error Resume Next
        ' Every statement runs on its own under On Error Resume Next, so a Nothing collection
        ' leaves that total at its earlier value; Nothing amounts are filtered out before summing.
        _invtotal = _transaction.InvoiceCollection.Where(Function(i) i.invoice_amount IsNot Nothing).Select(Function(i) i.invoice_amount).Sum
        _paidtotal = _transaction.InvoiceCollection.Where(Function(i) i.invoice_paid IsNot Nothing).Select(Function(i) i.invoice_paid).Sum
        _duetotal = _transaction.InvoiceCollection.Where(Function(i) i.invoice_remaining IsNot Nothing).Select(Function(i) i.invoice_remaining).Sum
        _transaitemtotla = _transaction.TransactionItems.Where(Function(t) (Not t.State = BoState.Deleted) AndAlso t.amount IsNot Nothing).Select(Function(t) t.amount).Sum
        ' The item total also goes to _transAppliedAmount so the client sees how much has been
        ' spread over items.
        _transAppliedAmount.Value = _transaitemtotla
    End Sub

    Public Sub seProjectFooter()
        'the progect on the datasource is all the affacted projects so we sum all of them to get the total balance form project and
        _projectbalance = (From tbl In _transaction.HelperTable Select Convert.ToDecimal(If(String.IsNullOrEmpty(tbl.Item("clc_t_project_balance").ToString), 0, tbl.Item("clc_t_project_balance")))).Sum
        _retainderbalance = (From tbl In _transaction.HelperTable Select Convert.ToDecimal(If(String.IsNullOrEmpty(tbl.Item("clc_project_retainer_balance").ToString), 0, tbl.Item("clc_project_retainer_balance")))).Sum
        ' Same item total as in setinvoiceFooter, so whichever of the two runs last sets
        ' _transAppliedAmount.
        _transaitemtotla = _transaction.TransactionItems.Where(Function(t) (Not t.State = BoState.Deleted) AndAlso t.amount IsNot Nothing).Select(Function(t) t.amount).Sum
        _transAppliedAmount.Value = _transaitemtotla


    End Sub

    Protected Sub transItemDetailGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles transItemDetailGrd.RowDataBound
        ' The handler runs for header and footer rows too, where transtypeLbl may not be found; On
        ' Error Resume Next skips the failing statement instead of raising.
        On Error Resume Next
        Dim transtypelbl = CType((e.Row.FindControl("transtypeLbl")), Label)

        ' Stored transaction type codes are replaced by their display text from TransactionDetail.
        transtypelbl.Text = TransactionDetail.gf_GetTransactionTypeDisplay(transtypelbl.Text)

        If e.Row.RowType = DataControlRowType.Footer Then
            CType((e.Row.FindControl("lbltransactiontotal")), Label).Text = AOCulture.gf_ApplyCurrencyFormat(_transaitemtotla.ToString, 2)
        End If
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub

    Private Sub projectsGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projectsGrd.RowDataBound
        Try
            If e.Row.RowType = DataControlRowType.Footer Then

                ' The footer shows the sums from seProjectFooter, which ff_FillProjectGrd computes
                ' before DataBind.
                CType((e.Row.FindControl("lblretainerbalance")), Label).Text = AOCulture.gf_ApplyCurrencyFormat(_retainderbalance, 2)
                CType((e.Row.FindControl("lblprojectbalance")), Label).Text = AOCulture.gf_ApplyCurrencyFormat(_projectbalance, 2)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub projectsGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectsGrd.SelectedIndexChanged
        ' The selected row's data key becomes the project that applyToProject fills, and the name
        ' and number labels go onto the items it creates.
        _projectId = New Guid(projectsGrd.SelectedDataKey.Value.ToString)

        Dim _pName As String = CType((projectsGrd.SelectedRow.FindControl("projectnamelbl")), Label).Text
        Dim _pNumber As String = CType((projectsGrd.SelectedRow.FindControl("projectnumberlbl")), Label).Text
        applyToProject(_pName, _pNumber)
        Call ff_FillTransactionDetailGrd()
    End Sub

    ''' <summary>
    ''' Spreads amounttoapply over one project's open invoices, oldest create_date first, and books
    ''' any leftover as one extra item. The transaction is read afresh from the session into a local
    ''' that hides the page field, while updateProjectTable still uses the field.
    ''' </summary>
    Private Sub applyToProject(_pName As String, _pNumber As String)
        Try

            Dim _transaction = CType(Session("transObj"), Transaction)
            If Not _transaction Is Nothing Then
                TransactionDetail.setMainTransactionData(_transaction, _transFieldspnl)
            End If
            Dim _ctr As Object
            Dim _transAmount As Decimal = _transaction.amounttoapply
            Dim _itemAmount As Decimal = 0
            Dim _transactionAmountApply As Decimal = _transaction.amounttoapply
            ' Work is done only for a positive amount or for a transaction marked as paid from the
            ' retainer.
            If _transactionAmountApply > 0 OrElse _transaction.flag_payment_from_retainer <> 0 Then
                Dim _transacType = Transaction.gf_GetTransactionType(_transaction.clc_transaction_type)
                ' AndAlso binds tighter than OrElse, so invoices are paid for credits and for
                ' payments not made to the retainer; other types skip the loop and their whole
                ' amount goes to the leftover item.
                If _transacType = TransactionType.Payment AndAlso (_transaction.flag_payment_to_retainer Is Nothing OrElse _transaction.flag_payment_to_retainer = 0) OrElse _transacType = TransactionType.Credit Then


                    Dim _transitem As New TransactionItem
                    Dim _project As Project = Nothing
                    ' Each project's invoices are loaded once and kept in ProjectCollection, so a
                    ' later selection of the same project works on amounts already reduced in
                    ' memory.
                    If _transaction.ProjectCollection Is Nothing Then
                        _transaction.ProjectCollection = New List(Of Project)
                    Else
                        _project = _transaction.ProjectCollection.Where(Function(p) p.project_id = _projectId.Value).Select(Function(p) p).DefaultIfEmpty.First
                    End If
                    If _project Is Nothing Then
                        ' Only finalized invoices with a positive remaining amount and not flagged
                        ' fully paid are loaded, each turned into an Invoice by convertToInvoice.
                        Dim lstinv = From pi In Invoice.gf_GetTable("SELECT * 	FROM 	invoice I  WHERE	I.ol_client_id = 1 AND 	I.project_id = '" & _projectId.Value.ToString & "' AND 	I.invoice_remaining > 0 AND (i.flag_fully_paid IS NULL OR i.flag_fully_paid = 0)  AND flag_finalized = 1  ORDER BY i.invoice_date ").AsEnumerable
                                     Select convertToInvoice(pi)
                        Dim _invoicList = lstinv.ToList
                        _project = New Project
                        _project.project_id = _projectId.Value
                        _project.invoiceCollecton = New List(Of Invoice)
                        _project.invoiceCollecton = _invoicList

                        _transaction.ProjectCollection.Add(_project)
                    End If
                    Dim _invList = _project.invoiceCollecton

                    '<!-- Added 042013 -->
                    Dim iCounts As Integer = _invList.Count
                    Dim idx = 0
                    If _invList IsNot Nothing Then
                        ' The list is re-sorted by create_date, so that order, not the query's
                        ' invoice_date order, decides which invoice is paid first.
                        _invList = _invList.OrderBy(Function(invc) invc.create_date).Select(Function(invc) invc).ToList
                        ' The loop ends when every invoice was visited or the amount is used up.
                        ' Example: 500 against invoices with 300 and 400 remaining pays off the
                        ' first (item 300, 200 left), then cuts the second to 200 (item 200,
                        ' nothing left).
                        Do While _invList IsNot Nothing AndAlso idx < iCounts AndAlso _transAmount > 0
                            Dim _invc = _invList(idx)
                            If _invc.flag_fully_paid = 1 AndAlso _invc.invoice_remaining = 0 Then
                                idx += 1
                                Continue Do
                            End If


                            ' If the transaction already holds this invoice, that instance
                            ' replaces the cached one so both collections change the same object;
                            ' otherwise the cached invoice is added to InvoiceCollection and
                            ' AfecttedInvoices.
                            Dim _tinv = _transaction.InvoiceCollection.Where(Function(p) p.invoice_id = _invc.invoice_id).Select(Function(p) p).DefaultIfEmpty.First
                            If _tinv Is Nothing Then
                                _transaction.InvoiceCollection.Add(_invc)

                                _transaction.AfecttedInvoices.Add(_invc)

                            Else
                                _tinv.project_id = _invc.project_id
                                _invc = _tinv
                            End If
                            _invList(idx) = _invc
                            Dim _invoice_id = _invc.invoice_id
                            ' Only invoices of the selected project are paid.
                            If _invc.project_id = _projectId Then
                                If _invc.invoice_paid Is Nothing Then _invc.invoice_paid = 0
                                If _invc.invoice_remaining >= _transAmount Then
                                    _invc.invoice_remaining -= _transAmount
                                    _invc.invoice_paid += _transAmount
                                    _itemAmount = _transAmount
                                    ' Nothing assigned to a Decimal gives 0, which ends the loop
                                    ' after this invoice.
                                    _transAmount = Nothing
                                    _invc.modified_by_id = New Guid(Session("gs_user_id").ToString)
                                    _invc.State = BoState.Dirty
                                Else
                                    If _invc.flag_fully_paid = 1 AndAlso _invc.invoice_remaining = 0 Then
                                        idx += 1
                                        Continue Do
                                    End If
                                    ' When the invoice needs less than is left, it is paid off and
                                    ' only its remaining amount is booked.
                                    _invc.invoice_paid += _invc.invoice_remaining
                                    _itemAmount = CType(_invc.invoice_remaining, Decimal)
                                    _transAmount -= CType(_invc.invoice_remaining, Decimal)
                                    _invc.invoice_remaining = 0

                                    _invc.State = BoState.Dirty
                                End If

                                If _invc.invoice_remaining Is Nothing Then _invc.invoice_remaining = 0
                                If Math.Round(_invc.invoice_remaining.Value, 2, MidpointRounding.AwayFromZero) = 0 Then
                                    _invc.invoice_remaining = 0
                                End If

                                ' As in applyToInvoice, a zero remaining after rounding marks the
                                ' invoice fully paid and clears clc_outstanding.
                                If _invc.invoice_remaining = 0 Then
                                    _invc.flag_fully_paid = 1
                                    _invc.invoice_remaining = 0
                                End If

                                If _invc.flag_fully_paid = 1 Then
                                    _invc.clc_outstanding = 0
                                Else
                                    _invc.clc_outstanding = 1
                                End If

                                ' One item per paid invoice carries the project name and number
                                ' from the selected row.
                                _transitem = New TransactionItem
                                _transitem.create_date = Date.Now
                                _transitem.created_by_id = New Guid(Session("gs_user_id").ToString)
                                _transitem._tProjectName = _pName
                                _transitem._tProjectnumber = _pNumber
                                _transitem.TInvoice_Number = _invc.invoice_number
                                _transitem.invoice_id = _invc.invoice_id
                                _transitem.ol_client_id = 1
                                _transitem.project_id = _projectId
                                _transitem.trans_id = _transaction.trans_id
                                _transitem.trans_type = _transaction.clc_transaction_type
                                _transitem.notes = _transaction.notes
                                _transitem.tran_item_date = _transaction.transaction_date
                                _transitem.account_code = _transaction.account_code
                                _transitem.account_text = _transaction.account_name
                                _transitem.amount = _itemAmount
                                _transitem.flag_payment = _transaction.flag_payment
                                _transitem.flag_credit = _transaction.flag_credit
                                _transitem.flag_refund = _transaction.flag_refund
                                _transitem.flag_retainer = _transaction.flag_retainer
                                _transitem.create_date = Date.Now()
                                _transitem.ol_client_id = 1
                                _transitem.modify_date = Date.Now

                                _transaction.TransactionItems.Add(_transitem)
                            End If
                            idx += 1    'next invoice if there is
                        Loop
                    End If

                End If

                '<!-- Added 042013 Above
                If Math.Round(_transAmount, 2, MidpointRounding.AwayFromZero) > 0 OrElse _transaction.flag_payment_from_retainer <> 0 Then
                    'entring what was left at the affect project so the Transaction_Item will go out of balance
                    Dim _aCodeTable As DataTable
                    ' An amount still above zero after rounding, or any payment from the retainer,
                    ' is booked as an item without an invoice for the selected project; account
                    ' codes are read once per session and kept in Session("AccountcodeTbl").
                    If Session("AccountcodeTbl") Is Nothing Then
                        _aCodeTable = Invoice.gf_GetTable("SELECT name, code, account_code_id FROM account_code WHERE ol_client_id = 1")
                        Session("AccountcodeTbl") = _aCodeTable
                    Else
                        _aCodeTable = CType(Session("AccountcodeTbl"), DataTable)
                    End If

                    Dim _transac = New TransactionItem

                    _transac.ol_client_id = 1
                    _transac.project_id = _projectId
                    _transac.trans_id = _transaction.trans_id
                    _transac.trans_type = _transaction.clc_transaction_type

                    _transac.notes = _transaction.notes
                    _transac.tran_item_date = _transaction.transaction_date
                    ' The leftover amount is the part not spent on invoices, or the whole amount
                    ' when the invoice loop was skipped.
                    _transac.amount = _transAmount
                    _transac._tProjectName = _pName
                    _transac._tProjectnumber = _pNumber
                    _transac.created_by_id = New Guid(Session("gs_user_id").ToString)
                    _transac.modify_date = Date.Now
                    _transac.ol_client_id = 1
                    ' Notes from the _transNotes field replace the transaction's notes set above.
                    _transac.notes = _transNotes.Value
                    _transac.create_date = Date.Now

                    ' The item's type follows the transaction type: payments become Overpayment,
                    ' credits Credit, retainers Retainer with the payment-to-retainer flag, and
                    ' anything else Refund.
                    Select Case _transacType
                        Case TransactionType.Payment
                            _transac.trans_type = "Overpayment"
                            _transac.flag_payment = 1
                            ' Without an account, the overpayment is booked to the account named
                            ' Checking Account, compared case-insensitively, and that account is
                            ' also set on the transaction.
                            If _transac.account_code Is Nothing AndAlso _transac.account_text Is Nothing Then

                                Dim checkingAccountRow = (From ac In _aCodeTable.AsEnumerable
                                               Where ac.Field(Of String)("name").ToUpper = "Checking Account".ToUpper).DefaultIfEmpty.First
                                If Not checkingAccountRow Is Nothing Then
                                    _transac.account_code = CType(checkingAccountRow.Item("code"), String)
                                    _transac.account_text = "Checking Account"
                                    _transaction.account_code = _transac.account_code
                                    _transaction.account_name = _transac.account_text
                                End If

                            End If

                        Case TransactionType.Credit
                            _transac.trans_type = "Credit"
                            _transac.flag_credit = 1
                        Case TransactionType.Retainer
                            _transac.trans_type = "Retainer"
                            _transac.flag_retainer = 1
                            _transac.flag_retainer_payment_to = _transaction.flag_payment_to_retainer

                        Case Else
                            _transac.trans_type = "Refund"
                            _transac.flag_refund = 1
                    End Select

                    _transaction.TransactionItems.Add(_transac)
                End If 'The new Transactionitems

                setTransactionControlData(_transaction, transFieldspnl)
                ' Project balances are adjusted with the full amount to apply as it was before
                ' distribution, not with what is left.
                Call updateProjectTable(_transactionAmountApply)
                'call the update of  for the project table if necesary and also for the project banlances 
                Dim _pid As New Guid(Session("pid").ToString)
                Dim _HelperTable As DataTable = _transaction.HelperTable
                ' Then amounts for the project in Session("pid") are taken, the grids rebuilt and
                ' the hidden balance fields set by lf_SetPbalance.
                TransactionDetail.gf_setProjectAmount(_pid, _HelperTable, _hiddenprojectbalance, _hiddenretainerbalance)
                Call ff_FillInvoiceGrd()
                Call ff_FillProjectGrd()
                Call lf_SetPbalance()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adjusts the balance columns of the HelperTable row for _projectId by the applied amount
    ''' according to the transaction's retainer and refund flags; it returns True on every path.
    ''' </summary>
    Private Function updateProjectTable(ByVal _applyAmount As Decimal) As Boolean
        Dim _retvalue As Boolean
        Dim _tbl = _transaction.HelperTable
        Dim _ResultTable = (From pr In _tbl
                        Where pr.Field(Of Guid)("project_id") = _projectId.Value).DefaultIfEmpty.First
        If Not _ResultTable Is Nothing Then
            Dim _dpretainerBalance As Decimal
            Dim idx = "clc_t_project_balance"
            ' A payment to the retainer raises that project's retainer balance, rounded to cents,
            ' by the amount, and a DBNull balance is replaced by the amount; returning here skips
            ' the adjustment of the transaction's own project below.
            If _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_to_retainer = 1 Then
                idx = "clc_project_retainer_balance"
                Dim _ctrValue As Object
                _ctrValue = _ResultTable.Item(idx)
                If Not _ctrValue Is Nothing AndAlso _ctrValue IsNot DBNull.Value Then
                    _ctrValue = Math.Round(_ctrValue, 2, MidpointRounding.AwayFromZero)
                End If
                If _ctrValue IsNot DBNull.Value OrElse _ctrValue Is Nothing Then
                    _ResultTable.Item(idx) = _ctrValue + _applyAmount
                Else
                    _ResultTable.Item(idx) = _applyAmount
                End If
                Return True
            ElseIf _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_from_retainer <> 0 Then
                ' For payments from the retainer the retainer balance falls by the absolute
                ' amount, except for flag value 3, where it rises, and clc_retainer_balance is set
                ' from the same old value. Example: balance 800 and amount 300 give 500, or 1100
                ' with flag 3. The column then switches to the project balance for the step after
                ' the If.
                idx = "clc_project_retainer_balance"
                Dim _ctrValue As Object
                _ctrValue = _ResultTable.Item(idx)
                If _ctrValue IsNot DBNull.Value OrElse _ctrValue Is Nothing Then
                    If _transaction.flag_payment_from_retainer <> 3 Then
                        _ResultTable.Item(idx) = _ctrValue - Math.Abs(_applyAmount)
                    Else
                        _ResultTable.Item(idx) = _ctrValue + Math.Abs(_applyAmount)
                    End If
                Else
                    _ResultTable.Item(idx) = _applyAmount

                End If

                If Not _ctrValue Is Nothing Then
                    _ctrValue = Math.Round(_ctrValue, 2, MidpointRounding.AwayFromZero)
                End If

                If _transaction.clc_retainer_balance Is Nothing Then _transaction.clc_retainer_balance = 0
                If _transaction.flag_payment_from_retainer = 3 Then
                    _transaction.clc_retainer_balance = _ctrValue + Math.Abs(_applyAmount)
                Else
                    _transaction.clc_retainer_balance = _ctrValue - Math.Abs(_applyAmount)
                End If
                idx = "clc_t_project_balance"

            ElseIf _transaction.flag_refund Then
                ' A refund outside the retainer cases adds the amount to the project balance and
                ' returns, skipping the adjustment below.
                Dim _ctrValue As Object
                _ctrValue = _ResultTable.Item(idx)
                If Not _ctrValue Is Nothing Then
                    _ctrValue = Math.Round(_ctrValue, 2, MidpointRounding.AwayFromZero)
                End If
                _ResultTable.Item(idx) = _ctrValue + _applyAmount
                Return True
            End If

            Dim _prjCtrValue As Object
            _prjCtrValue = _ResultTable.Item(idx)

            ' Reached on the payment-from-retainer path and by transactions matching none of the
            ' cases; only flag_payment_from_retainer 1 lowers the project balance, rounding before
            ' and after. Example: 1000.00 less 250 gives 750.00.
            If _transaction.flag_payment_from_retainer = 1 Then
                If _prjCtrValue IsNot DBNull.Value OrElse _prjCtrValue Is Nothing Then
                    If Not _prjCtrValue Is Nothing Then
                        _prjCtrValue = Math.Round(_prjCtrValue, 2, MidpointRounding.AwayFromZero)
                    End If
                    _ResultTable.Item(idx) = Math.Round(_prjCtrValue - Math.Abs(_applyAmount), 2, MidpointRounding.AwayFromZero)
                Else
                    _applyAmount = (Math.Round(_applyAmount, 2, MidpointRounding.AwayFromZero))
                    _ResultTable.Item(idx) = _applyAmount
                End If

            End If

        End If
        ' When the chosen project is not the transaction's own project, the retainer balance on
        ' the transaction's own project row is also reduced by the full amount to apply, and with
        ' flag_payment_from_retainer 1 its project balance too.
        If _projectId <> _transaction.project_id Then
            'check for the retainer account info 
            Dim _ResultTable2 = (From pr In _tbl
                            Where pr.Field(Of Guid)("project_id") = _transaction.project_id).DefaultIfEmpty.First
            If Not _ResultTable2 Is Nothing Then
                Dim idx = "clc_project_retainer_balance"
                If _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_from_retainer <> 0 Then
                    Dim _ctrValue As Object
                    _ctrValue = _ResultTable2.Item(idx)
                    If _ctrValue IsNot DBNull.Value OrElse _ctrValue Is Nothing Then
                        ' Here the transaction's own amounttoapply is used rather than
                        ' _applyAmount, and a DBNull balance is replaced by it.
                        _ResultTable2.Item(idx) = _ctrValue - Math.Abs(_transaction.amounttoapply)
                    Else
                        _ResultTable2.Item(idx) = _transaction.amounttoapply

                    End If

                    If Not _ctrValue Is Nothing Then
                        _ctrValue = Math.Round(_ctrValue, 2, MidpointRounding.AwayFromZero)
                    End If
                    If _transaction.clc_retainer_balance Is Nothing Then _transaction.clc_retainer_balance = 0
                    _transaction.clc_retainer_balance = _ctrValue - Math.Abs(_transaction.amounttoapply)
                    ' As above, the project balance column follows the retainer update.
                    idx = "clc_t_project_balance"
                End If
                Dim _ctrValue2 As Object
                _ctrValue2 = _ResultTable2.Item(idx)
                If _transaction.flag_payment_from_retainer = 1 Then
                    If _ctrValue2 IsNot DBNull.Value OrElse _ctrValue2 Is Nothing Then
                        If Not _ctrValue2 Is Nothing Then
                            _ctrValue2 = Math.Round(_ctrValue2, 2, MidpointRounding.AwayFromZero)
                        End If
                        _ResultTable2.Item(idx) = Math.Round(_ctrValue2 - Math.Abs(_transaction.amounttoapply), 2, MidpointRounding.AwayFromZero)
                    Else
                        _applyAmount = Math.Round(_transaction.amounttoapply, 2, MidpointRounding.AwayFromZero)
                        _ResultTable2.Item(idx) = _applyAmount
                    End If
                End If
            End If


        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds an Invoice from a data row by reflection: each non-DBNull column is written to the
    ''' public property of the same name, columns without such a property are ignored, and DBNull
    ''' leaves the property's default. Any exception, such as a value whose type does not fit its
    ''' property, makes the result Nothing.
    ''' </summary>
    Public Function convertToInvoice(ByVal _row As DataRow) As Invoice
        Dim retInvoice As Invoice
        Try
            Dim invc = New Invoice
            Dim _invType = invc.GetType
            Dim _invTypeProperties = _invType.GetProperties()
            For Each _col As DataColumn In _row.Table.Columns
                If _row(_col) IsNot DBNull.Value Then
                    Dim _property As String = _col.ColumnName
                    Dim fi As Reflection.PropertyInfo = _invType.GetProperty(_property)
                    If Not fi Is Nothing Then fi.SetValue(invc, _row(_col), Nothing)
                End If
            Next
            retInvoice = invc
        Catch ex As Exception
            retInvoice = Nothing
        End Try

        Return retInvoice
    End Function


    ''' <summary>
    ''' Client script stores the grid name and row index in the gridname and rowid fields; SelectRow
    ''' raises that grid's SelectedIndexChanged handler, which applies the amount, and the grids are
    ''' rebuilt afterwards. Any other grid name only rebuilds them.
    ''' </summary>
    Private Sub btnapplyamount_Click(sender As Object, e As EventArgs) Handles btnapplyamount.Click
        Dim rowid As String = Me.rowid.Value
        Dim gridname As String = Me.gridname.Value
        If gridname = "projectinvoiceGrd" Then
            Me.projectinvoiceGrd.SelectRow(Convert.ToInt16(rowid))
        ElseIf gridname = "projectsGrd" Then
            Me.projectsGrd.SelectRow(Convert.ToInt16(rowid))
        End If
        ff_FillProjectGrd()
        ff_FillInvoiceGrd()
    End Sub

#End Region

End Class

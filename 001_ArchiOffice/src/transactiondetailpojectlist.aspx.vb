' Code-behind for a page that spreads a transaction's amount across the invoices of a chosen
' project and lists the resulting transaction items. The Transaction object kept in session under
' "transObj" holds the shared state: its HelperTable feeds the project grid and balance totals,
' and its TransactionItems, InvoiceCollection and ProjectCollection gather the allocation results.
' Selecting a project runs applyToProject, which pays open invoices oldest first, adds one item
' per invoice touched plus one item for any remainder, and adjusts the project row. Selecting an
' item row deletes that item. After each change ff_FillGrd rebinds both grids and recomputes the
' totals that Page_PreRender shows.
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class TransactionDetailPojectList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Project whose invoices receive the amount; loaded from session on every request, then
    ''' replaced by the selected grid row's key.
    ''' </summary>
    Private _projectId As Guid?
    Private _clientid As Guid?

    ''' <summary>
    ''' Same session Transaction that applyToProject and the delete handler change, so changes
    ''' persist across postbacks without being saved here.
    ''' </summary>
    Private _transaction As Transaction
    ''' <summary>
    ''' The totals below are set only by setinvoiceFooter and formatted in Page_PreRender; on a
    ''' request where ff_FillGrd does not run they keep their default of zero.
    ''' </summary>
    Public _projectbalance As Decimal
    Protected _retainderbalance As Decimal
    Protected _duetotal As Decimal
    Protected _transaitemtotla As Decimal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored "ID" and the live session id counts as an expired session:
        ' the timeout message is written and Response.End stops the page before any session data
        ' is read.
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Any missing or malformed session value is swallowed here, leaving the matching field
        ' Nothing; later use of _transaction then fails inside the handlers' own Try blocks and is
        ' only traced.
        Try
            _projectId = New Guid(Session("Pid").ToString())
            _clientid = New Guid(Session("clientid").ToString())
            _transaction = CType(Session("transObj"), Transaction)
        Catch ex As Exception

        End Try

        ' Postbacks skip this because the event handlers rebind the grids themselves after
        ' changing the transaction.
        If Not Page.IsPostBack Then
            ff_FillGrd()
        End If

        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub

    ''' <summary>
    ''' Binds both grids from the session transaction and then recomputes the footer totals; any
    ''' failure, such as a Nothing transaction, is written to the trace.
    ''' </summary>
    Sub ff_FillGrd()
        Try
            ' The project grid is rebound only when there are rows, so an empty or absent
            ' HelperTable leaves the grid as it was.
            If (Not _transaction.HelperTable Is Nothing) Then
                If (_transaction.HelperTable.Rows.Count > 0) Then
                    projectsGrd.DataSource = _transaction.HelperTable
                    projectsGrd.DataBind()
                End If
            End If
            ' Deleted items stay in the collection but are hidden here; DefaultIfEmpty gives a
            ' one-element list holding Nothing when no live item remains.
            transItemDetailGrd.DataSource = _transaction.TransactionItems.Where(Function(t) t.State <> BoState.Deleted).DefaultIfEmpty.ToList
            transItemDetailGrd.DataBind()
            setinvoiceFooter()
        Catch ex As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try
    End Sub

    Sub setinvoiceFooter()
        ' A DBNull cell gives an empty string from ToString, so missing balances count as 0 in
        ' both sums.
        _projectbalance = Aggregate tbl In _transaction.HelperTable Into Sum(Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("clc_t_project_balance").ToString()), 0, tbl("clc_t_project_balance"))))

        _retainderbalance = Aggregate tbl In _transaction.HelperTable Into Sum(Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("clc_project_retainer_balance").ToString()), 0, tbl("clc_project_retainer_balance"))))
        ' Skips deleted items and items without an amount; e.g. live items of 300 and 200 plus a
        ' deleted item of 50 give 500.
        _transaitemtotla = Aggregate t In _transaction.TransactionItems Where t.State <> BoState.Deleted AndAlso t.amount.HasValue Into Sum(t.amount)
        ' The hidden field passes the applied total to the client page.
        _transAppliedAmount.Value = CStr(_transaitemtotla)
    End Sub

    Private Sub projectsGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectsGrd.SelectedIndexChanged
        ' The selected row's data key becomes the project id that applyToProject and
        ' updateProjectTable match against.
        _projectId = New Guid(projectsGrd.SelectedDataKey.Value.ToString())
        Dim pname As String = CType(projectsGrd.SelectedRow.FindControl("projectnamelbl"), Label).Text
        Dim projectnumber As String = CType(projectsGrd.SelectedRow.FindControl("projectnumberlbl"), Label).Text
        applyToProject(pname, projectnumber)
    End Sub

    ''' <summary>
    ''' Only acts when amounttoapply is above zero. _updatedAmount is what is still left to place:
    ''' it falls with each invoice paid, and whatever remains becomes one extra item typed by the
    ''' transaction kind.
    ''' </summary>
    Private Sub applyToProject(ByVal _pName As String, _pNumber As String)
        Dim _transaction = CType(Session("transObj"), Transaction)
        If Not _transaction Is Nothing Then
            ' Copies the panel's field values into the transaction before its amount is read.
            TransactionDetail.setMainTransactionData(_transaction, transFieldspnl)
        End If

        Dim _updatedAmount As Decimal = _transaction.amounttoapply

        Dim _applyAMount As Decimal = 0D
        Dim _transamount = _transaction.amounttoapply

        Dim transitem As New TransactionItem
        If _transamount > 0 Then
            Dim _invoiceCol As List(Of Invoice)
            Dim _transactionType As TransactionType
            _transactionType = Transaction.gf_GetTransactionType(_transaction.clc_transaction_type)
            ' Invoice allocation runs only for payments whose flag_payment_to_retainer is Nothing
            ' or non-zero; every other case skips straight to the remainder item with the whole
            ' amount.
            If _transactionType = TransactionType.Payment AndAlso (_transaction.flag_payment_to_retainer Is Nothing OrElse Not _transaction.flag_payment_to_retainer = 0) Then

                Dim _project As Project = Nothing
                If _transaction.ProjectCollection Is Nothing Then
                    _transaction.ProjectCollection = New List(Of Project)
                Else
                    ' DefaultIfEmpty.First yields Nothing when the project is not cached yet,
                    ' which triggers the database load below.
                    _project = (From p In _transaction.ProjectCollection
                                Where p.project_id = _projectId.Value Select p).DefaultIfEmpty.First

                End If
                If (_project Is Nothing) Then
                    ' Loads only invoices with something left to pay and not flagged fully paid,
                    ' ordered by invoice_date so the oldest is paid first; the list is cached on a
                    ' new Project so repeat selections reuse these objects and see the reduced
                    ' remainders.
                    _invoiceCol = (From pi As DataRow In Invoice.gf_GetTable("SELECT * 	FROM 	invoice I  WHERE	I.ol_client_id = 1 AND 	I.project_id = '" & _projectId.Value.ToString & "'" & " AND 	I.invoice_remaining > 0 AND (i.flag_fully_paid IS NULL OR i.flag_fully_paid = 0)  ORDER BY i.invoice_date ").AsEnumerable
                    Select convertToInvoice(pi)).ToList
                    _project = New Project
                    _project.project_id = _projectId.Value
                    _project.invoiceCollecton = New List(Of Invoice)
                    _project.invoiceCollecton = _invoiceCol
                    _transaction.ProjectCollection.Add(_project)
                End If

                _invoiceCol = _project.invoiceCollecton
                Dim invct As Integer = _invoiceCol.Count

                ' The loop visits every invoice, but the check below stops any work once the
                ' amount is used up.
                For i = 0 To invct - 1 Step 1
                    If _updatedAmount > 0 Then
                        Dim invo As Invoice = _invoiceCol.Item(i)
                        ' An invoice already held by the transaction is reused so earlier payments
                        ' to it stay in effect, and the cached list entry is swapped for that
                        ' instance; a new one is added to both the invoice and affected-invoice
                        ' collections.
                        Dim qinvoice = (From invc As Invoice In _transaction.InvoiceCollection Where invc.invoice_id = invo.invoice_id Select invc).DefaultIfEmpty.First
                        If (qinvoice Is Nothing) Then
                            _transaction.InvoiceCollection.Add(invo)
                            _transaction.AfecttedInvoices.Add(invo)
                        Else
                            qinvoice.project_id = invo.project_id
                            invo = qinvoice
                        End If
                        _invoiceCol.Item(i) = invo
                        Dim tranCreditId = invo.invoice_id

                        If invo.project_id = _projectId Then

                            If invo.invoice_paid Is Nothing Then invo.invoice_paid = 0.0
                            ' Example: 500 to apply over invoices with 300 and 400 left. The first
                            ' gets 300, is marked fully paid, and 200 stays; the second takes the
                            ' 200 here, keeps 200 open, and the amount drops to 0.
                            If invo.invoice_remaining >= Convert.ToDouble(_updatedAmount) Then
                                invo.invoice_remaining = invo.invoice_remaining - Convert.ToDouble(_updatedAmount)
                                invo.invoice_paid = invo.invoice_paid + Convert.ToDouble(_updatedAmount)
                                _applyAMount = _updatedAmount
                                _updatedAmount = 0
                                invo.modified_by_id = New Guid(Session("gs_user_id").ToString)
                                invo.State = BoState.Dirty
                            Else
                                invo.invoice_paid = invo.invoice_paid + invo.invoice_remaining
                                _applyAMount = invo.invoice_remaining
                                _updatedAmount = Convert.ToDouble(_updatedAmount) - invo.invoice_remaining
                                invo.invoice_remaining = 0.0
                                invo.State = BoState.Dirty
                            End If

                            ' Any invoice brought to zero by either branch is flagged fully paid.
                            If invo.invoice_remaining = 0 Then
                                invo.flag_fully_paid = 1
                                invo.invoice_remaining = 0.0
                            End If

                            ' One item per invoice touched, carrying just the amount placed on
                            ' that invoice.
                            transitem = New TransactionItem

                            transitem.create_date = Date.Now()
                            transitem.created_by_id = New Guid(Session("gs_user_id").ToString)
                            transitem._tProjectName = _pName
                            transitem._tProjectnumber = _pNumber
                            transitem.invoice_id = invo.invoice_id

                            transitem.ol_client_id = 1
                            transitem.project_id = _projectId
                            transitem.trans_id = _transaction.trans_id
                            transitem.trans_type = _transaction.clc_transaction_type

                            transitem.notes = _transaction.notes

                            transitem.tran_item_date = _transaction.transaction_date
                            transitem.account_code = _transaction.account_code
                            transitem.account_text = _transaction.account_name
                            transitem.amount = CDbl(_applyAMount)
                            transitem.flag_payment = _transaction.flag_payment
                            transitem.flag_credit = _transaction.flag_credit
                            transitem.flag_refund = _transaction.flag_refund
                            transitem.flag_retainer = _transaction.flag_retainer
                            transitem.create_date = Date.Now()
                            transitem.ol_client_id = 1
                            transitem.modify_date = Date.Now()
                            _transaction.TransactionItems.Add(transitem)

                        End If
                    End If
                Next
            End If
            ' Reached with the amount left after invoices, or the whole amount when allocation was
            ' skipped; e.g. 800 over invoices with 300 and 400 left leaves 100 for this item.
            If _updatedAmount > 0 Then
                Dim rowaccount As DataRow
                Dim accountCodetbl As DataTable
                ' The account code table is fetched once and then reused from session.
                If (Session("AccountcodeTbl") Is Nothing) Then
                    accountCodetbl = Invoice.gf_GetTable("SELECT name, code, account_code_id FROM account_code WHERE ol_client_id = 1")
                    Session("AccountcodeTbl") = accountCodetbl
                Else
                    accountCodetbl = Session("AccountcodeTbl")
                End If

                transitem = New TransactionItem
                transitem.ol_client_id = 1
                transitem.project_id = _projectId
                transitem.trans_id = _transaction.trans_id
                transitem.trans_type = _transaction.clc_transaction_type
                transitem.notes = _transaction.notes
                transitem.tran_item_date = _transaction.transaction_date
                transitem.account_code = _transaction.account_code
                transitem.account_text = _transaction.account_name
                transitem.amount = _updatedAmount
                transitem._tProjectName = _pName
                transitem._tProjectnumber = _pNumber
                transitem.created_by_id = New Guid(Session("gs_user_id").ToString)
                transitem.modify_date = Date.Now()
                transitem.ol_client_id = 1
                ' Replaces the notes copied from the transaction above, so the item keeps the
                ' page's notes field.
                transitem.notes = _transNotes.Value
                transitem.create_date = Date.Now()
                If _transactionType = TransactionType.Payment Then
                    transitem.trans_type = "Overpayment"
                    transitem.flag_payment = 1
                    ' A payment with no account set defaults to the account named "Checking
                    ' Account" (compared ignoring case), and the transaction takes the same
                    ' account so later items match.
                    If String.IsNullOrEmpty(transitem.account_code) AndAlso String.IsNullOrEmpty(transitem.account_text) Then
                        rowaccount = (From ac As DataRow In accountCodetbl Where ac.Field(Of String)("name").ToUpper = "Checking Account".ToUpper Select ac).DefaultIfEmpty.First
                        If Not rowaccount Is Nothing Then
                            transitem.account_code = CStr(rowaccount.Item("code"))
                            transitem.account_text = "Checking Account"
                            _transaction.account_code = transitem.account_code
                            _transaction.account_name = transitem.account_text
                        End If
                    End If
                ElseIf _transactionType = TransactionType.Credit Then
                    transitem.trans_type = "Credit"
                    transitem.flag_credit = 1
                    transitem.account_code = _transaction.account_code
                    transitem.account_text = _transaction.account_name
                ElseIf _transactionType = TransactionType.Retainer Then
                    transitem.trans_type = "Retainer"
                    transitem.flag_retainer = 1
                    transitem.flag_retainer_payment_to = _transaction.flag_payment_to_retainer
                Else
                    transitem.trans_type = "Refund"
                    transitem.flag_refund = 1
                End If

                _transaction.TransactionItems.Add(transitem)
            End If

            TransactionDetailInvoiceList.setTransactionControlData(_transaction, transFieldspnl)
            ' The whole amount to apply reaches the project row: every invoice item and the
            ' remainder item together.
            updateProjectTable(_transamount)
            TransactionDetail.gf_setProjectAmount(New Guid(Session("pid").ToString()), _transaction.HelperTable, _hiddenprojectbalance, _hiddenretainerbalance)
            ff_FillGrd()

        End If

    End Sub

    ''' <summary>
    ''' Applies the amount to the selected project's HelperTable row. A retainer payment to the
    ''' retainer adds to the retainer balance and stops; a retainer payment from the retainer takes
    ''' it from the retainer balance and then also from the project balance; any other case takes it
    ''' from the project balance only. Example: project balance 1000 and 250 applied gives 750. The
    ''' result is always True.
    ''' </summary>
    Private Function updateProjectTable(ByVal _transamount As Decimal) As Boolean

        ' Nothing when the project has no row, in which case no balance changes.
        Dim updateRow As DataRow = (From pr As DataRow In _transaction.HelperTable Where pr.Field(Of Guid)("project_id") = _projectId.Value Select pr).DefaultIfEmpty.First
        If Not updateRow Is Nothing Then
            Dim _fieldName As String = "clc_t_project_balance"
            Dim _projectbalanceValue As Object
            If _transaction.flag_retainer = 1 Then
                If _transaction.flag_payment_to_retainer = 1 Then
                    _fieldName = "clc_project_retainer_balance"
                    _projectbalanceValue = updateRow.Item(_fieldName)

                    If Not _projectbalanceValue Is DBNull.Value OrElse _projectbalanceValue Is Nothing Then
                        updateRow.Item(_fieldName) = _projectbalanceValue + _transamount
                    Else
                        updateRow.Item(_fieldName) = _transamount
                    End If
                    Return True
                End If
            End If
            If _transaction.flag_retainer = 1 Then
                If _transaction.flag_payment_from_retainer = 1 Then
                    _fieldName = "clc_project_retainer_balance"
                    _projectbalanceValue = updateRow.Item(_fieldName)

                    If Not _projectbalanceValue Is DBNull.Value OrElse _projectbalanceValue Is Nothing Then
                        updateRow.Item(_fieldName) = _projectbalanceValue - _transamount
                    Else
                        updateRow.Item(_fieldName) = _transamount
                    End If

                    _fieldName = "clc_t_project_balance"
                End If
            End If
            _projectbalanceValue = updateRow.Item(_fieldName)

            If Not _projectbalanceValue Is DBNull.Value OrElse _projectbalanceValue Is Nothing Then
                updateRow.Item(_fieldName) = _projectbalanceValue - _transamount
            Else
                updateRow.Item(_fieldName) = _transamount
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills a new Invoice by reflection: each non-null column sets the public property of the
    ''' same, case-sensitive, name, and columns without such a property are ignored. Any failure,
    ''' such as a value of the wrong type, returns Nothing instead of a partial object.
    ''' </summary>
    Function convertToInvoice(ByVal _row As DataRow) As Invoice
        Try


            Dim invobject As New Invoice
            Dim tipes = invobject.GetType
            Dim arrayprops = tipes.GetProperties()
            For Each column As DataColumn In _row.Table.Columns

                If _row.Item(column) IsNot DBNull.Value Then
                    Dim _PropName As String = column.ColumnName
                    Dim _pinfo = tipes.GetProperty(_PropName)
                    If Not _pinfo Is Nothing Then
                        _pinfo.SetValue(invobject, _row.Item(column), Nothing)

                    End If

                End If

            Next

            Return invobject

        Catch ex As Exception
            Return Nothing

        End Try

    End Function

    Protected Sub transItemDetailGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles transItemDetailGrd.RowDataBound
        ' Errors are ignored so rows without the label, such as header and footer, pass through
        ' unchanged.
        On Error Resume Next
        With CType(e.Row.FindControl("transtypeLbl1"), Label)
            ' Replaces the stored type code with its display text.
            .Text = TransactionDetail.gf_GetTransactionTypeDisplay(.Text)
        End With
    End Sub

    ''' <summary>
    ''' Selecting an item row deletes that item; the project balances are then recomputed into the
    ''' hidden fields and both grids rebound.
    ''' </summary>
    Protected Sub transItemDetailGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles transItemDetailGrd.SelectedIndexChanged
        Try
            Dim _tran As Guid = New Guid(transItemDetailGrd.SelectedDataKey.Value.ToString())
            Dim _helperTable As DataTable = _transaction.HelperTable
            TransactionDetail.deleteTransactionItem(_transaction, _tran, _transaction.TransactionItems, _transaction.InvoiceCollection, _helperTable)
            TransactionDetail.gf_setProjectAmount(New Guid(Session("pid").ToString()), _helperTable, _hiddenprojectbalance, _hiddenretainerbalance)
            ff_FillGrd()
        Catch ex As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' "c" formats as currency for the current culture.
        lblretainerbalance.Text = _retainderbalance.ToString("c")
        lbltransactiontotal.Text = _transaitemtotla.ToString("c")
        lblprojectbalance.Text = _projectbalance.ToString("c")
    End Sub
End Class

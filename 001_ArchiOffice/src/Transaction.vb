' Loads, saves and deletes one money transaction (payment, credit, refund or retainer movement)
' along with its item rows and the invoices those items touch. gf_save writes the header, then
' each item according to its State, then the dirty invoices, all in one SQL transaction on one
' connection. gf_Delete undoes each item's effect on its invoices, deletes the items and then the
' header, and recalculates invoice totals in that same transaction. After a commit, both methods
' rebuild the contact's project balances on a separate connection, and both call
' Contact.gf_BillingColor however they end. The constructors and gf_GetTransaction preload the
' number, names, balances and State that gf_save relies on.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class Transaction

    ''' <summary>
    ''' Row key. On a retainer-transfer copy made in gf_save, the original key is moved into
    ''' transfer_trans_id and a fresh key is generated.
    ''' </summary>
    Public Property trans_id As Guid
    ''' <summary>
    ''' The constructors fill this from TransactionDAL.gf_GetNewTransactionNumber. Each transfer
    ''' copy gets this number plus one, so several transfers from one save share the same number.
    ''' </summary>
    Public Property trans_no As Integer

    Public Property project_id As Nullable(Of Guid)
    Public Property contact_id As Nullable(Of Guid)
    Public Property cl_client_id As Nullable(Of Integer)

    Public Property create_date As Nullable(Of Date)

    Public Property Modify_date As Nullable(Of Date)
    Public Property account_code As String
    Public Property account_name As String
    Public Property retainer_amount As Nullable(Of Double)
    Public Property amount As Nullable(Of Double)
    Public Property flag_credit As Nullable(Of Integer)
    Public Property flag_exported_to_accounting As Nullable(Of Integer)
    Public Property project_number As String
    ''' <summary>
    ''' Holds the full note text. Only the getter shortens it.
    ''' </summary>
    Private snote As String
    ''' <summary>
    ''' Reads return at most the first 298 characters, while the setter keeps the whole value. A
    ''' 400-character note therefore reads back, and is saved, as its first 298 characters.
    ''' </summary>
    Public Property notes() As String
        Get
            Return Left(snote, 298)
        End Get
        Set(value As String)
            snote = value
        End Set
    End Property
    Public Property flag_payment As Nullable(Of Integer)
    Public Property flag_payment_to_retainer As Nullable(Of Integer)
    Public Property flag_refund As Nullable(Of Integer)
    Public Property flag_refund_retainer As Nullable(Of Integer)
    Public Property transaction_date As Nullable(Of Date)
    Public Property flag_retainer As Nullable(Of Integer)
    Public Property last_bill_id As Nullable(Of Integer)
    Public Property clc_refund As Nullable(Of Double)
    Public Property clc_retainer As Nullable(Of Double)
    Public Property clc_payment As Nullable(Of Double)
    Public Property clc_credit As Nullable(Of Double)
    Public Property modified_by_id As Nullable(Of Guid)
    Public Property created_by_id As Nullable(Of Guid)
    Public Property clc_contact_name As String
    Public Property clc_project_number As String
    Public Property clc_project_name As String
    Public Property credit_amount As Nullable(Of Double)
    Public Property cetainer_amount As Nullable(Of Double)
    Public Property temp_project_number As String
    Public Property clc_transaction_type As String
    Public Property flag_payment_from_retainer As Nullable(Of Integer)
    Public Property clc_amount_remaining As Nullable(Of Double)
    Public Property clc_account_balance As Nullable(Of Double)
    Public Property clc_retainer_balance As Nullable(Of Double)
    Public Property qblinkid As String
    ''' <summary>
    ''' New makes gf_save insert the header; any other value makes it update. The transid
    ''' constructor and gf_GetTransaction set Old.
    ''' </summary>
    Public Property State As BoState = BoState.New
    Public Property amounttoapply As Decimal
    ''' <summary>
    ''' Column list handed to InvoiceDAL.gf_UpdateInvoice. gf_save appends ",clc_outstanding" to it.
    ''' gf_Delete overwrites it, and leaves it changed on this object afterwards.
    ''' </summary>
    Public Property helperInvocieFields As String
    ''' <summary>
    ''' Set only on the copies created by the retainer-transfer path in gf_save, where it points
    ''' back to the transaction they were split from.
    ''' </summary>
    Public Property transfer_trans_id As Nullable(Of Guid)
    Public Property reference_no As String

    ''' <summary>
    ''' gf_save walks this list and inserts, updates or deletes each item by its own State.
    ''' gf_Delete reverses and deletes every item in the list.
    ''' </summary>
    Public Property TransactionItems As New List(Of TransactionItem)
    ''' <summary>
    ''' Filled by gf_GetTransaction with the invoices named by the items' invoice_id. gf_save writes
    ''' back only the ones marked Dirty.
    ''' </summary>
    Public Property AfecttedInvoices As New List(Of Invoice)
    Public Property InvoiceCollection As New List(Of Invoice)

    Public Property ProjectCollection As List(Of Project)

    ''' <summary>
    ''' Replaced by lf_UpdateClientProjectBalance with the client's project rows whenever that
    ''' method takes its non-retainer branch.
    ''' </summary>
    Public Property HelperTable As New DataTable
    ''' <summary>
    ''' Returns 1 after a commit. Every SQL or other exception is rethrown, and the Finally block
    ''' still refreshes the contact's billing colour.
    ''' </summary>
    Public Function gf_save() As Integer
        Try
            Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If _con.State <> ConnectionState.Open Then
                    _con.Open()
                End If
                ' Every write below shares this transaction. If an exception escapes before
                ' Commit, disposing the connection rolls back everything written so far.
                Dim _trn As SqlClient.SqlTransaction = _con.BeginTransaction

                ' The header row has to exist before the item rows that reference its trans_id are
                ' written.
                If Me.State = BoState.New Then
                    TransactionDAL.gf_AddTransaction(Me, _con, _trn)
                Else
                    TransactionDAL.gf_UpdateTransaction(Me, _con, _trn)
                End If

                ' Ensures the header's amount is negated once, even when several items go down the
                ' transfer path.
                Dim amountSignFlipped As Boolean = False
                For Each p As TransactionItem In Me.TransactionItems
                    ' True only when the item belongs to a different project and the header pays
                    ' from retainer with mode 3. If either project_id is Nothing, the result is
                    ' Nothing or False, and the If treats that as false, so the item takes the
                    ' ordinary path.
                    Dim tflagPaymentFrRetCantBeGreater As Boolean? = (p.project_id <> Me.project_id And Me.flag_payment_from_retainer = 3)

                    If tflagPaymentFrRetCantBeGreater Then

                        ' MemberwiseClone gives a shallow copy, so the clone shares this object's
                        ' item and invoice lists. It is typed Object, so the property sets below
                        ' are late-bound.
                        Dim _newTraction As Object = Me.MemberwiseClone
                        _newTraction.transfer_trans_id = _newTraction.trans_id
                        _newTraction.trans_id = Guid.NewGuid
                        _newTraction.project_id = p.project_id
                        _newTraction.amount = p.amount
                        _newTraction.flag_payment_from_retainer = 0
                        _newTraction.flag_payment_to_retainer = 1
                        ' Example: header number 500 gives the copy number 501.
                        _newTraction.trans_no = (trans_no + 1)
                        ' Takes the header's amount as it stands at this moment. For every
                        ' transfer item after the first, that amount has already been negated.
                        _newTraction.clc_retainer_balance = amount
                        _newTraction.clc_project_name = p._tProjectName
                        _newTraction.clc_project_number = p._tProjectnumber

                        ' The copy is inserted as a new transaction into the receiving project,
                        ' marked as a payment to retainer.
                        TransactionDAL.gf_AddTransaction(_newTraction, _con, _trn)

                        ' First item row: the item's own amount, stored under the copy in the
                        ' item's original project.
                        p.flag_exported_for_accounting = Me.flag_exported_to_accounting
                        p.flag_payment = _newTraction.flag_payment
                        p.trans_id = _newTraction.trans_id
                        ' A default note is applied only when the note is exactly empty.
                        If p.notes = "" Then
                            p.notes = "Retainer Transfer"
                        End If
                        p.flag_retainer_payment_to = 1
                        TransactionItemDALC.gf_CreateNewTransactionItem(p, _con, _trn)

                        ' The same item object is then repointed to the header, given a new id and
                        ' project, and written a second time. Example: moving 200 from project A
                        ' to project B stores +200 under the copy in B and −200 under the header
                        ' in A. The object keeps these header values after the loop.
                        p.trans_id = Me.trans_id
                        p.transaction_item_id = Guid.NewGuid
                        p.project_id = Me.project_id
                        p._tProjectName = Me.clc_project_name
                        p._tProjectnumber = Me.clc_project_number
                        ' The negated amount offsets the positive row written under the copy.
                        p.amount = (p.amount * -1)
                        p.flag_retainer_payment_to = 0
                        TransactionItemDALC.gf_CreateNewTransactionItem(p, _con, _trn)

                        ' Runs once per transfer item. The sign of this transaction's amount is
                        ' flipped only for the first one, and the row is rewritten inside the same
                        ' database transaction.
                        If Not amountSignFlipped Then
                            Me.amount = (Me.amount * -1)
                            amountSignFlipped = True
                        End If
                        ' The header is rewritten for every transfer item so that its row holds
                        ' the negated amount.
                        TransactionDAL.gf_UpdateTransaction(Me, _con, _trn)
                    Else

                        ' Ordinary items inherit the header's export flag whatever their State.
                        ' Items in Old state are not written at all.
                        p.flag_exported_for_accounting = Me.flag_exported_to_accounting

                        ' Only new items pick up the header's payment flag. Dirty items keep their
                        ' own.
                        If p.State = BoState.New Then
                            p.flag_payment = Me.flag_payment
                            TransactionItemDALC.gf_CreateNewTransactionItem(p, _con, _trn)

                        ElseIf p.State = BoState.Dirty Then

                            TransactionItemDALC.gf_UpdateTransactionItem(p, _con, _trn)

                        ElseIf p.State = BoState.Deleted Then
                            TransactionItemDALC.gf_DeleteTransactionItem(p.transaction_item_id, _con, _trn)
                        End If
                    End If
                Next
                ' Only invoices marked Dirty are written, with the helper column list plus
                ' clc_outstanding. If the helper list is Nothing, just ",clc_outstanding" is
                ' passed.
                For Each i As Invoice In Me.AfecttedInvoices
                    If i.State = BoState.Dirty Then
                        InvoiceDAL.gf_UpdateInvoice(i, _con, _trn, Me.helperInvocieFields & ",clc_outstanding")
                    End If
                Next
                If Not _trn Is Nothing Then
                    _trn.Commit()
                    ' Balances are rebuilt only for a transaction that has a contact.
                    If Me.contact_id.HasValue Then
                        ' Runs on its own connection after the commit, so it reads the committed
                        ' rows. A failure there cannot undo the save.
                        lf_UpdateClientProjectBalance(Me.contact_id.Value)
                    End If
                    Return 1
                Else
                    Return 0
                End If
            End Using

        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. An empty contact_id becomes an empty string here.
            Contact.gf_BillingColor(Me.contact_id.ToString)
        End Try
    End Function
    ''' <summary>
    ''' For each item, the header flags pick one reversal, checked in this order: item retainer flag
    ''' (deposit, or payment from retainer), then credit, then payment, then refund, then a default.
    ''' The item row is deleted after its reversal, and the header row after all items. Returns −1
    ''' when a retainer deposit's project already has payments drawn from retainer; that exit leaves
    ''' without a commit, so disposing the connection rolls back every change made before it.
    ''' Returns 1 after a commit.
    ''' </summary>
    Public Function gf_Delete() As Integer
        ' Starts as Nothing. VB string concatenation treats Nothing as empty, so the first append
        ' just gives the new text.
        Dim invoiceIdsInString As String
        Try
            Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If _con.State <> ConnectionState.Open Then
                    _con.Open()
                End If
                Dim _trn As SqlClient.SqlTransaction = _con.BeginTransaction
                ' Initial column list. Each item's uvs starts as a copy of whatever this field
                ' holds when that item begins.
                helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining,flag_fully_paid"
                Dim _prj As New Project
                ' Invoice ids and project ids touched by the payment path, each stored once. They
                ' feed the recalculations after the loop.
                Dim tempinvoicelist As New List(Of Guid)
                Dim templist As New List(Of Guid)
                Dim tempinvoiceDeatilsList As New List(Of Invoice)


                ' The list is rebuilt for each item, so only the invoices collected for the
                ' current item are adjusted.
                For Each p As TransactionItem In TransactionItems
                    Dim uvs As String = helperInvocieFields
                    Dim oInvoice As Invoice = Nothing
                    tempinvoiceDeatilsList = New List(Of Invoice)


                    If p.flag_retainer = 1 Then

                        If Me.flag_payment_to_retainer = 1 Then

                            If Not Me.project_id Is Nothing Then
                                ' Sums the amounts of this project's transactions paid from
                                ' retainer with mode 1. It runs on the session's connection,
                                ' outside this method's transaction, so it does not see changes
                                ' made here.
                                Dim retainerrunds As String = mdlData.gf_ExecuteQueryScalar("select ISNULL(SUM(  amount ),0) as amount from transaction_table where project_id='" & Me.project_id.Value.ToString & "' and  flag_payment_from_retainer=1", DirectCast(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                                If Not String.IsNullOrEmpty(retainerrunds) Then
                                    ' A zero total, or an empty result, lets the deletion
                                    ' continue.
                                    If Decimal.Parse(retainerrunds) = Decimal.Zero Then
                                    Else
                                        ' Returning here skips the commit, so the rollback also
                                        ' undoes the changes made for earlier items.
                                        Return -1
                                    End If
                                End If
                            End If

                            ' Deposit item: the invoice it was recorded on has its
                            ' retainer_payment_to lowered by the item amount, e.g. 1000 − 300 =
                            ' 700.
                            If p.invoice_id_on Is Nothing Then
                            Else
                                oInvoice = lf_GetInvoice(p.invoice_id_on, _con, _trn)
                                ' lf_GetInvoice never returns Nothing. When no row matches, this
                                ' adjusts a blank Invoice.
                                oInvoice.retainer_payment_to = oInvoice.retainer_payment_to - p.amount
                                oInvoice.State = BoState.Dirty
                                InvoiceDAL.gf_UpdateInvoice(oInvoice, _con, _trn, "invoice_id,retainer_payment_to")
                            End If


                        ElseIf Me.flag_payment_from_retainer <> 0 Then
                            ' Any non-zero from-retainer mode reverses the payment on the paid
                            ' invoice: paid goes down and remaining goes up by the item amount.
                            If p.invoice_id Is Nothing Then
                            Else
                                oInvoice = lf_GetInvoice(p.invoice_id, _con, _trn)
                                oInvoice.invoice_paid = oInvoice.invoice_paid - p.amount
                                oInvoice.invoice_remaining = oInvoice.invoice_remaining + p.amount
                                oInvoice.State = BoState.Dirty
                                oInvoice.flag_fully_paid = 0
                                InvoiceDAL.gf_UpdateInvoice(oInvoice, _con, _trn, "invoice_id,invoice_paid,invoice_remaining,flag_fully_paid")
                                ' Lowers retainer_payment_from by the item amount, either on the
                                ' same invoice (when invoice_id_on matches) or on the project's
                                ' next invoice created after this one.
                                lf_UpdateInvoices(oInvoice.project_id, oInvoice.create_date, oInvoice.invoice_id, p.invoice_id_on, "retainer_payment_from", p.amount, _con, _trn)
                                ' When the payment and the retainer entry sit on the same invoice,
                                ' that invoice's retainer_balance is rebuilt as
                                ' retainer_payment_to plus retainer_payment_from, with nulls
                                ' counted as 0.
                                If p.invoice_id_on.HasValue AndAlso p.invoice_id = p.invoice_id_on.Value Then
                                    Dim reatincmd As SqlClient.SqlCommand = _con.CreateCommand
                                    reatincmd.Transaction = _trn
                                    reatincmd.CommandText = "update invoice set retainer_balance=isnull(retainer_payment_to, 0)+isnull(retainer_payment_from, 0) where project_id='" & Me.project_id.ToString & "' and invoice_id='" & p.invoice_id.Value.ToString & "'  "
                                    reatincmd.ExecuteNonQuery()
                                End If
                            End If


                        End If
                    ElseIf Me.flag_credit = 1 Then
                        ' The credit path builds its own column list and prefers invoice_id over
                        ' invoice_id_on.
                        uvs = String.Empty
                        If Not p.invoice_id Is Nothing Then
                            oInvoice = lf_GetInvoice(p.invoice_id, _con, _trn)
                        ElseIf Not p.invoice_id_on Is Nothing Then
                            oInvoice = lf_GetInvoice(p.invoice_id_on, _con, _trn)
                        End If
                        If Not oInvoice Is Nothing Then
                            oInvoice.flag_fully_paid = 0
                            oInvoice.invoice_paid = oInvoice.invoice_paid - p.amount
                            oInvoice.invoice_remaining = oInvoice.invoice_remaining + p.amount
                            ' credit_payment is moved back only when it is already non-zero.
                            If oInvoice.credit_payment <> 0 Then oInvoice.credit_payment = oInvoice.credit_payment + p.amount

                            ' Clamps after the reversal. Example: amount 1000, paid 200, remaining
                            ' 800, item 300 gives paid −100, clamped to 0, and remaining 1100,
                            ' which is above the amount, so it becomes 1000.
                            If oInvoice.invoice_paid < 0 Then oInvoice.invoice_paid = 0
                            If oInvoice.invoice_remaining < 0 OrElse oInvoice.invoice_remaining > oInvoice.invoice_amount Then oInvoice.invoice_remaining = oInvoice.invoice_amount
                            oInvoice.State = BoState.Dirty
                            uvs = uvs & "invoice_id,invoice_remaining,invoice_paid,flag_fully_paid,credit_payment"
                            InvoiceDAL.gf_UpdateInvoice(oInvoice, _con, _trn, uvs)
                        End If
                    ElseIf Me.flag_payment = 1 Then

                        ' When both ids are present, they are compared as uppercase text. Equal
                        ' ids add one invoice; different ids add both. With only one id present,
                        ' that invoice is used.
                        If Not p.invoice_id Is Nothing AndAlso Not p.invoice_id_on Is Nothing Then
                            If p.invoice_id_on.ToString.ToUpper = p.invoice_id.ToString.ToUpper Then
                                oInvoice = lf_GetInvoice(p.invoice_id, _con, _trn)
                                If oInvoice Is Nothing Then
                                Else
                                    tempinvoiceDeatilsList.Add(oInvoice)
                                End If
                            Else
                                oInvoice = lf_GetInvoice(p.invoice_id, _con, _trn)
                                If oInvoice Is Nothing Then
                                Else

                                    tempinvoiceDeatilsList.Add(oInvoice)
                                End If
                                oInvoice = lf_GetInvoice(p.invoice_id_on, _con, _trn)
                                If oInvoice Is Nothing Then
                                Else
                                    tempinvoiceDeatilsList.Add(oInvoice)
                                End If
                            End If
                        Else
                            If Not p.invoice_id Is Nothing Then
                                oInvoice = lf_GetInvoice(p.invoice_id, _con, _trn)
                                If oInvoice Is Nothing Then
                                Else
                                    tempinvoiceDeatilsList.Add(oInvoice)
                                End If
                            ElseIf Not p.invoice_id_on Is Nothing Then
                                oInvoice = lf_GetInvoice(p.invoice_id_on, _con, _trn)
                                If oInvoice Is Nothing Then
                                Else
                                    tempinvoiceDeatilsList.Add(oInvoice)
                                End If
                            End If

                        End If
                        ' Each collected invoice has its paid amount reversed. When invoice_id_on
                        ' is set, its payment_received is reversed too.
                        For Each i As Invoice In tempinvoiceDeatilsList

                            If Not i Is Nothing Then
                                ' Changes the shared field for later items. When invoice_id_on is
                                ' Nothing, uvs keeps the list copied at the start of this item,
                                ' which has no payment_received column.
                                helperInvocieFields = "invoice_id,invoice_paid,flag_fully_paid"
                                If Not p.invoice_id_on Is Nothing Then
                                    uvs = helperInvocieFields & ",payment_received"
                                    ' An overpayment item takes back the header's whole amount.
                                    ' Other items take back only their own amount. Both are
                                    ' floored at 0.
                                    If p.trans_type.ToUpper = "OVERPAYMENT" Then
                                        i.payment_received = i.payment_received - Me.amount
                                    Else
                                        i.payment_received = i.payment_received - p.amount
                                    End If
                                End If
                                If i.payment_received < 0 Then i.payment_received = 0
                                i.flag_fully_paid = 0
                                ' invoice_remaining is not touched here. The bulk update after the
                                ' loop recomputes it, together with invoice_paid, for every
                                ' collected invoice.
                                i.invoice_paid = i.invoice_paid - p.amount
                                If i.invoice_paid < 0 Then i.invoice_paid = 0
                                If Not tempinvoicelist.Contains(i.invoice_id) Then tempinvoicelist.Add(i.invoice_id)
                                If Not templist.Contains(i.project_id) Then templist.Add(i.project_id)
                                i.State = BoState.Dirty
                                InvoiceDAL.gf_UpdateInvoice(i, _con, _trn, uvs)

                                ' Looks up the project's earliest invoice created after this one,
                                ' excluding this invoice itself, inside the same transaction.
                                Dim dt As New DataTable
                                Dim comm As SqlClient.SqlCommand = _con.CreateCommand
                                comm.Connection = _con
                                comm.Transaction = _trn
                                ' gf_GetMeDate supplies the date text, and create_date must have a
                                ' value.
                                comm.CommandText = "select  top(1) * from Invoice where project_id='" & i.project_id.ToString & "' and create_date>'" & gf_GetMeDate(i.create_date.Value) & "'and invoice_id<>'" & i.invoice_id.ToString & "' order by create_date "

                                Dim da As New SqlClient.SqlDataAdapter(comm)
                                da.Fill(dt)
                                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                                Else

                                    Dim dr_ As DataRow = dt(0)
                                    Dim _invct As New Invoice
                                    Guid.TryParse(dr_("invoice_id").ToString(), _invct.invoice_id)
                                    Decimal.TryParse(dr_("payment_received").ToString(), _invct.payment_received)
                                    ' If the next invoice's payment_received is zero, or fails to
                                    ' parse, it is left alone. Otherwise only its payment_received
                                    ' is lowered by the item amount.
                                    If _invct.payment_received = Decimal.Zero Then
                                    Else
                                        _invct.payment_received = _invct.payment_received - p.amount
                                        InvoiceDAL.gf_UpdateInvoice(_invct, _con, _trn, "invoice_id,payment_received")
                                    End If
                                End If


                            End If
                        Next

                    ElseIf Me.flag_refund = 1 Then
                        ' The refund path prefers invoice_id_on. Example: refund_amount 0 plus
                        ' item 150 gives 150.
                        If Not p.invoice_id_on Is Nothing Then
                            oInvoice = lf_GetInvoice(p.invoice_id_on, _con, _trn)
                        ElseIf Not p.invoice_id Is Nothing Then
                            oInvoice = lf_GetInvoice(p.invoice_id, _con, _trn)
                        End If
                        If Not oInvoice Is Nothing Then
                            oInvoice.refund_amount = oInvoice.refund_amount + p.amount

                            oInvoice.State = BoState.Dirty
                            InvoiceDAL.gf_UpdateInvoice(oInvoice, _con, _trn, "invoice_id,refund_amount")
                        End If
                    Else
                        ' The default path changes an invoice only when invoice_id_on is set.
                        ' Items that have only invoice_id are deleted without any invoice change.
                        If p.invoice_id Is Nothing AndAlso p.invoice_id_on Is Nothing Then
                        Else
                            ' Reverses the item on that invoice: paid and payment_received go down
                            ' and remaining goes up, each by the item amount, with no clamping.
                            If Not p.invoice_id_on Is Nothing Then
                                oInvoice = lf_GetInvoice(p.invoice_id_on, _con, _trn)
                                oInvoice.flag_fully_paid = 0
                                oInvoice.invoice_paid = oInvoice.invoice_paid - p.amount
                                oInvoice.payment_received = oInvoice.payment_received - p.amount
                                oInvoice.invoice_remaining = oInvoice.invoice_remaining + p.amount
                                oInvoice.State = BoState.Dirty
                                InvoiceDAL.gf_UpdateInvoice(oInvoice, _con, _trn, "invoice_id,payment_received,invoice_remaining,invoice_paid,flag_fully_paid")
                            End If
                        End If
                    End If
                    ' Deleted inside the transaction, so the bulk update below no longer counts
                    ' this item.
                    TransactionItemDALC.gf_DeleteTransactionItem(p.transaction_item_id, _con, _trn)
                Next
                ' The header row is deleted only after all of its items.
                TransactionDAL.gf_Delete(Me.trans_id, _con, _trn)
                Dim csm As SqlClient.SqlCommand = _con.CreateCommand
                csm.Connection = _con
                csm.Transaction = _trn

                ' Recal_Inv_Previous_Balance runs once for each project collected by the payment
                ' path. The single parameter is reused for each project id.
                csm.CommandType = CommandType.StoredProcedure
                csm.CommandText = "Recal_Inv_Previous_Balance"
                csm.Parameters.Add(New SqlClient.SqlParameter("@in_proj", SqlDbType.UniqueIdentifier))

                For Each p As Guid In templist
                    csm.Parameters.Item("@in_proj").Value = p
                    csm.ExecuteNonQuery()
                Next

                ' Builds a quoted, comma-separated id list, e.g. 'a','b', with a trailing comma.
                For Each p As Guid In tempinvoicelist
                    invoiceIdsInString = invoiceIdsInString & "'" & p.ToString & "',"
                Next

                ' The last entry closes the trailing comma, so the IN list stays well-formed even
                ' when the payment path collected no invoices.
                invoiceIdsInString = invoiceIdsInString & "'" & Guid.Empty.ToString & "'"
                csm.CommandType = CommandType.Text
                ' For each collected invoice: paid becomes the sum of the item amounts still
                ' linked to it, and remaining becomes its amount minus that sum. Example: amount
                ' 1000 with 400 of items left gives paid 400 and remaining 600. clc_outstanding is
                ' set from flag_fully_paid, which the payment path has already cleared.
                csm.CommandText = "update i set i.invoice_remaining=(ISNULL( i.invoice_amount,0)-ISNULL(ti.pymt,0)) ,i.invoice_paid=isnull(ti.pymt,0),clc_outstanding=case when flag_fully_paid=1 then 0 else 1 end  from invoice i left join (select sum(amount) as pymt,invoice_id from transaction_items group by invoice_id) ti on i.invoice_id=ti.invoice_id  where i.invoice_id in(" & invoiceIdsInString & ")"
                ' The parameter left over from the stored-procedure calls must be removed before
                ' this text command runs.
                csm.Parameters.Clear()
                csm.ExecuteNonQuery()

                If Not _trn Is Nothing Then
                    _trn.Commit()
                    If Me.contact_id.HasValue Then
                        lf_UpdateClientProjectBalance(Me.contact_id.Value)
                    End If
                    Return 1
                Else
                    Return 0
                End If
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        Finally
            Contact.gf_BillingColor(Me.contact_id.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Uses its own connection with no transaction. On Error Resume Next means any failing
    ''' statement is skipped and no error reaches the caller. The header's retainer flag, not the
    ''' client, decides which balance is rebuilt.
    ''' </summary>
    Public Function lf_UpdateClientProjectBalance(ByVal clientid As Guid)
        On Error Resume Next
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If _con.State <> ConnectionState.Open Then
                _con.Open()
            End If
            Dim cmd_ As New SqlClient.SqlCommand

            ' The retainer branch recomputes the retainer balance of every project under this
            ' contact where ol_client_id is 1.
            If Me.flag_retainer = 1 Then
                ' Balance = deposit items − (mode-1 items + the negation of mode-2 and mode-3
                ' items). Example: deposits 1000, mode-1 items 300, a mode-3 item stored as −200:
                ' 1000 − (300 + 200) = 500. With no rows at all, the result is 0.
                cmd_.CommandText = "update project set clc_project_retainer_balance=  (select isnull(SUM(case when t.flag_payment_to_retainer =1 then ti.amount else 0 end)-  SUM(case when t.flag_payment_from_retainer = 1 then ti.amount else CASE WHEN t.flag_payment_from_retainer = 2 OR t.flag_payment_from_retainer = 3 THEN ti.amount * -1 else 0 end end),0)" & _
                                   " from transaction_items ti inner join transaction_table t " & _
                                     " on t.trans_id=ti.trans_id " & _
                                      " where ti.flag_retainer=1 and ti.project_id=project.project_id )" & _
                                       " where ol_client_id=1 and project.contact_id='" & clientid.ToString & "'"
                cmd_.Connection = _con
                cmd_.Transaction = Nothing
                cmd_.ExecuteNonQuery()

            Else
                ' The other branch copies each row's clc_t_project_balance back to its project. A
                ' row whose balance cannot be parsed raises an error, and that update is skipped.
                Me.HelperTable = Project.gf_GetClientProjects(clientid, 1, "")
                cmd_.Connection = _con
                For Each row_ In Me.HelperTable.Rows()
                    cmd_.CommandText = "update project set clc_t_project_balance=" & Decimal.Parse(row_("clc_t_project_balance")) & " where " & " project_id='" & Guid.Parse(row_("project_id").ToString()).ToString & "'"

                    cmd_.ExecuteNonQuery()
                Next
            End If
        End Using
    End Function
    ''' <summary>
    ''' Runs inside the caller's transaction, so it sees changes not yet committed. Only the first
    ''' row fills the result.
    ''' </summary>
    Private Function lf_GetInvoice(ByVal invocieid As Guid, _con As SqlClient.SqlConnection, _trn As SqlClient.SqlTransaction) As Invoice
        Dim dt As New DataTable
        Dim comm As SqlClient.SqlCommand = _con.CreateCommand
        comm.Connection = _con
        comm.Transaction = _trn
        comm.CommandText = "select  top(1) * from Invoice where Invoice_id='" & invocieid.ToString & "' "

        Dim da As New SqlClient.SqlDataAdapter(comm)
        da.Fill(dt)
        ' Starts as a blank Invoice, so a missing row returns an unfilled object rather than
        ' Nothing.
        Dim projectinvoice As New Invoice
        For Each dr_ In dt.Rows
            projectinvoice = New Invoice
            TypeHelper.gf_FillObjectProperties(projectinvoice, dr_)
            Exit For
        Next

        Return projectinvoice

    End Function
    ''' <summary>
    ''' Subtracts tAmount from the named column on one invoice and returns the number of rows
    ''' updated. Under SQL rules, a NULL column stays NULL.
    ''' </summary>
    Private Function lf_UpdateInvoices(ByVal project_id As Guid, ByVal create_date As Date, ByVal invoice_id As Guid, ByVal invoice_id_ON As Nullable(Of Guid), ByVal columnName As String, ByVal tAmount As Decimal, _con As SqlClient.SqlConnection, _trn As SqlClient.SqlTransaction) As Integer
        Dim comm As SqlClient.SqlCommand = _con.CreateCommand
        comm.Connection = _con
        comm.Transaction = _trn
        ' Same invoice when invoice_id_ON matches; otherwise the project's earliest invoice
        ' created after create_date, excluding invoice_id.
        If invoice_id_ON.HasValue AndAlso invoice_id_ON.Value = invoice_id Then
            comm.CommandText = "update invoice set  " & columnName & "=" & columnName & "-(" & tAmount & ") where  project_id='" & project_id.ToString & "' and invoice_id='" & invoice_id.ToString & "'  "
        Else
            comm.CommandText = "update invoice set  " & columnName & "=" & columnName & "-(" & tAmount & ") where  invoice_id=( select top 1 invoice_id from invoice where project_id='" & project_id.ToString & "' and create_date>'" & gf_GetMeDate(create_date) & "'and invoice_id<>'" & invoice_id.ToString & "' order by create_date asc ) "

        End If
        Return comm.ExecuteNonQuery

    End Function
    ''' <summary>
    ''' Only Decimal is handled: DBNull gives 0.0 and any other value is converted with CDec. Every
    ''' other type gives 0.
    ''' </summary>
    Private Function gettablefieldval(ByVal field As Object, ByVal fieldtype As System.Data.SqlDbType)

        If fieldtype = SqlDbType.Decimal Then
            If field Is DBNull.Value Then
                Return 0.0
            Else
                Return CDec(field)
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Prepares a new transaction for a project. The contact_id argument is used only for the
    ''' project lookup. When the project row is found, contact_id, names and retainer balance come
    ''' from that row; when it is missing, only the number and the zeroed amounts are set.
    ''' </summary>
    Public Sub New(ByVal projectid As Guid, ByVal contactid As Guid, ByVal olclient As Byte)
        Me.amount = 0
        Me.clc_amount_remaining = 0
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If (cn.State <> ConnectionState.Open) Then
                    cn.Open()
                End If

                ' The number is fetched on a connection with no transaction when the object is
                ' created.
                Me.trans_no = TransactionDAL.gf_GetNewTransactionNumber(cn, Nothing)

                ' The retainer balance column is coalesced to 0.00, so a project with no retainer
                ' history reads as zero.
                Dim dt As DataTable = Project.gf_GetProjectColumnValue(New List(Of String)({"COALESCE(clc_project_retainer_balance,0.00) as retainerBalnce", "project_name", "project_number", "contact_id", "clc_t_project_balance"}), projectid, olclient, contactid, cn)
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then

                Else
                    Me.clc_retainer_balance = dt(0)("retainerBalnce")
                    Me.clc_project_name = dt(0)("project_name")
                    Me.project_number = dt(0)("project_number")
                    Me.clc_project_number = Me.project_number
                    ' This overrides the contact passed in with the project's own contact.
                    Me.contact_id = dt(0)("contact_id")
                    Me.project_id = projectid
                    Me.clc_account_balance = 0.0
                    Dim clientName As String = gf_ExecuteQueryScalar("SELECT contact_name FROM contact WHERE contact_id = '" & Me.contact_id.ToString & "'", cn)
                    ' A Nothing name compares equal to "" in VB, so the name is copied only when
                    ' it is non-empty.
                    If Not clientName Is Nothing And clientName <> "" Then
                        Me.clc_contact_name = clientName
                    End If
                End If
            End Using


        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a new transaction for a contact with no project: zero amounts, a fresh number, and
    ''' the contact's name when it is non-empty.
    ''' </summary>
    Public Sub New(ByVal contactid As Guid, ByVal olclient As Byte)
        Me.amount = 0
        Me.clc_amount_remaining = 0
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If (cn.State <> ConnectionState.Open) Then
                    cn.Open()
                End If

                Me.trans_no = TransactionDAL.gf_GetNewTransactionNumber(cn, Nothing)
                Me.contact_id = contactid
                Dim clientName As String = gf_ExecuteQueryScalar("SELECT contact_name FROM contact WHERE contact_id = '" & Me.contact_id.ToString & "'", cn)
                If Not clientName Is Nothing And clientName <> "" Then
                    Me.clc_contact_name = clientName
                End If
            End Using


        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Wraps an existing stored transaction. State Old makes gf_save update it. Only the retainer
    ''' balance, trans_no, amount and clc_amount_remaining are loaded.
    ''' </summary>
    Public Sub New(ByVal transid As Guid, ByVal projectid As Guid, ByVal contactid As Guid, ByVal olclient As Byte)
        Me.State = BoState.Old
        Me.trans_id = transid
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If (cn.State <> ConnectionState.Open) Then
                    cn.Open()
                End If
                ' The list is built and then cleared, so only the retainer balance column is
                ' requested.
                Dim fld As New List(Of String)({"SUM(clc_t_project_balance)"})
                fld.Clear()
                fld.Add("COALESCE(clc_project_retainer_balance,0.00) as retainerBalnce")

                Dim dt As DataTable = Project.gf_GetProjectColumnValue(fld, projectid, olclient, contactid, cn)
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then

                Else

                    Me.clc_retainer_balance = dt(0)("retainerBalnce")


                End If
                ' When the stored row is missing, trans_no keeps its default and the amounts stay
                ' unset.
                dt = TransactionDAL.gf_GetTransactionByID(Me.trans_id, cn, Nothing)
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then

                Else
                    If Not dt(0)("trans_no") Is DBNull.Value Then Me.trans_no = CInt(dt(0)("trans_no"))
                    ' A NULL amount in the database loads as 0.
                    Me.amount = gettablefieldval(dt(0)("amount"), SqlDbType.Decimal)

                    Me.clc_amount_remaining = gettablefieldval(dt(0)("clc_amount_remaining"), SqlDbType.Decimal)
                End If


            End Using


        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Leaves State as New. gf_GetTransaction fills this object from a row and then sets it to Old.
    ''' </summary>
    Public Sub New()

    End Sub
#Region "Shared Functions"

    ''' <summary>
    ''' Omitted dates widen the range to 30 years before and 10 years after the current time.
    ''' </summary>
    Public Shared Function gf_GetProjectTransactions(projectId As Guid, olclientID As Integer, Optional ByVal invoiceFromDate As Date? = Nothing, Optional ByVal invoiceToDate As Date? = Nothing) As DataTable

        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If (cn.State <> ConnectionState.Open) Then
                    cn.Open()
                End If
                ' The connection is passed with no transaction.
                Return TransactionDAL.gf_GetProjectTransactions(projectId, olclientID, If(invoiceFromDate.HasValue, invoiceFromDate.Value, Date.Now.AddYears(-30)), If(invoiceToDate.HasValue, invoiceToDate.Value, Date.Now.AddYears(10)), cn, Nothing)
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try


    End Function


    ''' <summary>
    ''' Matches the text case-insensitively. Any unmatched text returns the enum's default value,
    ''' and Nothing throws when ToUpper is called.
    ''' </summary>
    Public Shared Function gf_GetTransactionType(_transtype As String) As TransactionType
        Select Case _transtype.ToUpper
            Case "Payment".ToUpper
                Return TransactionType.Payment
            Case "Credit".ToUpper
                Return TransactionType.Credit
            Case "Refund".ToUpper
                Return TransactionType.Refund
            Case "Retainer".ToUpper
                Return TransactionType.Retainer
            Case "Overpayment".ToUpper
                Return TransactionType.Overpayment
        End Select

    End Function

    ''' <summary>
    ''' Returns Nothing when no row exists. Otherwise it returns the header, its items and the
    ''' invoices the items pay, all in Old state, so gf_save rewrites only what a caller later marks
    ''' as changed.
    ''' </summary>
    Public Shared Function gf_GetTransaction(ByVal transaction_id As Guid) As Transaction
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If (cn.State <> ConnectionState.Open) Then
                    cn.Open()
                End If
                Dim dt As DataTable = TransactionDAL.gf_GetTransactionByID(transaction_id, cn, Nothing)
                Dim rv As Transaction = Nothing
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                Else
                    rv = New Transaction
                    TypeHelper.gf_FillObjectProperties(rv, dt(0))

                    ' The retainer balance is recomputed only when the transaction has a project
                    ' and the stored balance is not NULL. The formula is the same one
                    ' lf_UpdateClientProjectBalance uses.
                    If rv.project_id Is Nothing Then
                    Else
                        Dim comm As SqlClient.SqlCommand = cn.CreateCommand
                        comm.CommandText = "select isnull(SUM(case when t.flag_payment_to_retainer =1 then ti.amount else 0 end)-  SUM(case when t.flag_payment_from_retainer = 1 then ti.amount else CASE WHEN t.flag_payment_from_retainer = 2 OR t.flag_payment_from_retainer = 3 THEN ti.amount * -1 else 0 end end),0) from transaction_items ti inner join transaction_table t  on t.trans_id=ti.trans_id  where ti.flag_retainer=1 and ti.project_id=t.project_id and t.project_id='" & rv.project_id.Value.ToString & "'"

                        Dim val_ = comm.ExecuteScalar

                        If rv.clc_retainer_balance Is Nothing Then

                        Else
                            Decimal.TryParse(CStr(val_), rv.clc_retainer_balance)
                        End If
                    End If
                    ' Old makes a later gf_save update this header instead of inserting it.
                    rv.State = BoState.Old
                    dt = TransactionItemDALC.gf_GetTransactionItemsByTransID(transaction_id, cn, Nothing)
                    Dim invoiceIdsInString As String = ""
                    Dim pt As TransactionItem
                    For Each n In dt.Rows
                        pt = New TransactionItem
                        TypeHelper.gf_FillObjectProperties(pt, n)
                        ' Only invoice_id is collected, not invoice_id_on, as space-separated
                        ' quoted ids.
                        If Not pt.invoice_id Is Nothing Then invoiceIdsInString = invoiceIdsInString & "'" & pt.invoice_id.Value.ToString & "' "
                        pt.State = BoState.Old

                        rv.TransactionItems.Add(pt)

                    Next
                    ' Trimming and replacing spaces turns "'a' 'b' " into "'a','b'".
                    invoiceIdsInString = invoiceIdsInString.Trim.Replace(" ", ",")
                    ' Invoices are loaded only when at least one item names an invoice.
                    If Not String.IsNullOrEmpty(invoiceIdsInString) Then
                        dt = InvoiceDAL.gf_GetInvoicesDetailbyIDs(invoiceIdsInString, cn, Nothing)
                        For Each n In dt.Rows
                            Dim projectinvoice As New Invoice
                            TypeHelper.gf_FillObjectProperties(projectinvoice, n)
                            projectinvoice.State = BoState.Old
                            rv.AfecttedInvoices.Add(projectinvoice)
                        Next
                    End If

                End If
                Return rv
            End Using
        Catch sqlex As SqlException
            Throw sqlex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


End Class

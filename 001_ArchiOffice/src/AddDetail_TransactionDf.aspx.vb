#Region "Imports Statement"
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
#End Region

'loaded from Transaction List page
'Purpose- create new transaction
Public Class TransactionDetail
    Inherits System.Web.UI.Page

#Region "Variables"
    ' Kept in the user's session, so one user's request can't overwrite another's ids.
    Public Shared Property _projectId As Guid?
        Get
            Return HttpContext.Current.Session("TransactionDetail_projectId")
        End Get
        Set(value As Guid?)
            HttpContext.Current.Session("TransactionDetail_projectId") = value
        End Set
    End Property
    Public Shared Property _clientid As Guid?
        Get
            Return HttpContext.Current.Session("TransactionDetail_clientid")
        End Get
        Set(value As Guid?)
            HttpContext.Current.Session("TransactionDetail_clientid") = value
        End Set
    End Property
    Dim _transaction As Transaction
    Dim _transactiontype As TransactionType
#End Region
#Region "Page Events"

    ''' <summary>
    ''' Every request runs in a fixed order: a session check, then rebuilding the ids for a new
    ''' transaction from the query string, then first-load setup (or reloading the transaction from
    ''' Session("transObj") on postback), then the delete postback, and finally the culture
    ''' formatting. The click handlers run after this method, so they depend on _transaction having
    ''' been set here.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load


        ' When the stored Session("ID") no longer matches the current session id, the session is
        ' treated as expired. The timeout message is written and Response.End stops the request,
        ' so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            'This code block is written to handle abrupt log out from user when user session expired 
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Register flavor & mode
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            ' Only on the first load are the session-backed ids cleared. This stops a project or
            ' client id left over from an earlier transaction in the same session from carrying
            ' into this one.
            If Not Page.IsPostBack Then
                _projectId = Nothing
                _clientid = Nothing

                ' The RQF value is kept in a hidden field because the query string must still be
                ' read after postbacks. lnklist_Click uses it to decide which window to send back
                ' to the list.
                If (Page.Request.QueryString("RQF") IsNot Nothing) Then
                    hdnRequestFrom.Value = Page.Request.QueryString("RQF")
                End If

            End If


            ' This block runs on postbacks as well. The project comes from the ProjectID query
            ' value first, and otherwise from Session("Pid"). The result is written back to
            ' Session("Pid"), or an empty Guid is stored when neither source gives a value.
            If Page.Request.QueryString("TransID") IsNot Nothing Then
                If Page.Request.QueryString("TransID").ToUpper = "NEW".ToUpper Then
                    If Request.QueryString("ProjectID") IsNot Nothing Then
                        _projectId = New Guid(Request.QueryString("ProjectID").ToString)
                    ElseIf Session("Pid") IsNot Nothing Then
                        _projectId = New Guid(Session("Pid").ToString)
                    End If
                    If _projectId.HasValue Then

                        Session("Pid") = _projectId.ToString
                    Else
                        Session("Pid") = Guid.Empty
                    End If

                    ' The contact comes from the ContactID query value when present; otherwise it
                    ' is the contact_id stored on the project row. A non-empty id becomes
                    ' _clientid and is mirrored as a string in Session("clientid").
                    Dim cid As String
                    If Page.Request.QueryString("ContactID") IsNot Nothing Then
                        cid = Page.Request.QueryString("ContactID")
                    Else
                        cid = gf_ExecuteQueryScalar("SELECT contact_id FROM project WHERE project_id = '" & _projectId.ToString & "'", HttpContext.Current.Session("cnGlobal"))
                    End If
                    If cid IsNot Nothing And cid <> String.Empty Then
                        _clientid = New Guid(cid)
                        Session("clientid") = _clientid.ToString
                    Else
                        Session("clientid") = Guid.Empty.ToString
                    End If
                End If
            End If


            If Not Page.IsPostBack Then

                ' The Projects security value is fetched once per session and then reused from
                ' Session("ProjectSec"). Its character at position 74 decides whether hdnDelTran
                ' is set to "0".
                If Session("ProjectSec") Is Nothing Then
                    Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)

                End If

                If Session("ProjectSec")(74) = "0" Then
                    hdnDelTran.Value = "0"
                End If


                If Page.Request.QueryString.Count > 0 Then

                    Dim TranID = Page.Request.QueryString("TransID")

                    ' For an existing transaction, the client and project ids are taken from the
                    ' stored record and replace anything set from the query string. The balance is
                    ' computed first. lf_SetTransactionMiscellaneousData reads _clientid.Value, so
                    ' the client id must already be assigned before that call.
                    If Not TranID.ToUpper = "New".ToUpper Then
                        _transaction = Transaction.gf_GetTransaction(New Guid(TranID))

                        _clientid = _transaction.contact_id

                        _projectId = _transaction.project_id

                        lf_SetTransactionBalance()
                        lf_SetTransactionMiscellaneousData(_transaction, False)
                        If _projectId.HasValue Then

                            ' The project's invoices are attached only when a project is known.
                            ' The new-transaction path uses a similar field list that also
                            ' includes project_id.
                            _transaction.InvoiceCollection = Invoice.gf_GetInvoicesByProjectID(_projectId.Value, 1)
                            _transaction.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining, flag_fully_paid"
                        End If
                        lf_ControlValue()

                    Else
                        ' The mere presence of a Refund query value selects refund mode. Its
                        ' numeric value is parsed later, in CreateNewTransaction, as the refund
                        ' amount.
                        If Page.Request.QueryString("Refund") IsNot Nothing Then
                            refundRdo.Checked = True
                            selectedtranstype.Value = "refundRdo"
                            _transactiontype = TransactionType.Refund
                        Else
                            paymentRdo.Checked = True
                            selectedtranstype.Value = "paymentRdo"

                        End If
                        ' CreateNewTransaction uses the _projectId and _clientid values set
                        ' earlier in this same request by the TransID=NEW block.
                        CreateNewTransaction()

                    End If

                End If
                ' lf_fillDDL reloads _transaction from Session("transObj"). The dropdowns are
                ' therefore bound only if one of the paths above has stored the object.
                lf_fillDDL()

                If _projectId.HasValue Then
                    hdntranProjectID.Value = _projectId.Value.ToString
                End If

            Else
                ' On postback, the working transaction exists only in the session. If the first
                ' load never stored it, _transaction stays Nothing here.
                _transaction = Session("transObj")

            End If

            If _transaction IsNot Nothing Then
                If _transaction.State = BoState.[New] Then
                    hndTransactionTypeStatus.Value = "NEW"
                Else
                    hndTransactionTypeStatus.Value = "OLD"
                End If
                If _transaction.contact_id.HasValue Then
                    hdnclientid.Value = _transaction.contact_id.Value.ToString
                End If


            End If

            ' A postback whose event source value is "Delete" removes the transaction. A result of
            ' -1 from gf_Delete keeps the window open and shows the retainer message; any other
            ' result closes the window.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).Trim = "Delete" Then
                    Dim delresult As Integer = _transaction.gf_Delete
                    If delresult = -1 Then
                        ClientScript.RegisterStartupScript(Page.GetType, "showRetainer", "<script>lf_showDialog($('#amountTxt'),'The project has some payment from retainer. You cannot delete this retainer');</script>")
                    Else
                        ClientScript.RegisterStartupScript(Me.Page.GetType, "close", "<script>closeMe();</script>")
                    End If
                End If
            End If

            ' On postback the culture formatting is stripped from the date and amount boxes so
            ' their text can be parsed on the server. The Finally block adds the date and currency
            ' info back on every request, even when an exception is rethrown.
            If (Page.IsPostBack) Then
                ' Exclude all date controls
                AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, transDate)
                AOCulture.gf_RemoveFormat(AOCulture.Format.AOCurrency, amountTxt)
            End If

        Catch ex As Exception
            Throw
        Finally
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End Try


    End Sub


    ''' <summary>
    ''' Fills the form from a loaded transaction. A null clc_amount_remaining is set to 0 first,
    ''' because its .Value is read below. transnoTxt ends up showing trans_no, because that later
    ''' assignment overwrites the trans_id text.
    ''' </summary>
    Private Sub lf_ControlValue()

        If _transaction.clc_amount_remaining Is Nothing Then
            _transaction.clc_amount_remaining = 0
        End If
        notesTxt.Text = _transaction.notes
        amountTxt.Text = _transaction.amount.Value
        amountremaingTxt.Text = _transaction.clc_amount_remaining.Value
        transnoTxt.Text = _transaction.trans_id.ToString
        transDate.Text = _transaction.transaction_date.Value
        amountbalanceTxt.Text = If(_transaction.clc_account_balance Is Nothing, 0, _transaction.clc_account_balance.Value)
        retainerbalanceTxt.Text = If(_transaction.clc_retainer_balance Is Nothing, 0, _transaction.clc_retainer_balance.Value)
        amountTxt.Text = _transaction.amount.Value.ToString
        amounttoapplyTxt.Text = _transaction.clc_amount_remaining.Value.ToString
        billingclinetTXt.Text = _transaction.clc_contact_name
        ' When flag_exported_to_accounting is Nothing, IIf yields Nothing, which converts to
        ' False, so the box is unchecked.
        chkexported.Checked = IIf(_transaction.flag_exported_to_accounting Is Nothing, Nothing, _transaction.flag_exported_to_accounting = 1)
        transnoTxt.Text = _transaction.trans_no.ToString
        refernceTxt.Text = If(_transaction.reference_no IsNot Nothing, _transaction.reference_no.ToString, "")
        ' The type text is compared case-insensitively. A Payment also sets flag_payment to 1. A
        ' Retainer copies flag_payment_to_retainer into the hidden field as 1 or 0, so a null flag
        ' becomes 0.
        Select Case _transaction.clc_transaction_type.ToUpper
            Case "Payment".ToUpper

                paymentRdo.Checked = True
                _transaction.flag_payment = 1
            Case "Retainer".ToUpper
                retainerRdo.Checked = True
                _paymentToRetainer.Value = IIf(_transaction.flag_payment_to_retainer IsNot Nothing AndAlso _transaction.flag_payment_to_retainer = 1, 1, 0)
            Case "Credit".ToUpper
                creditRdo.Checked = True
            Case "Refund".ToUpper
                refundRdo.Checked = True
        End Select


    End Sub

    ''' <summary>
    ''' Both project dropdowns are bound to the same HelperTable rows with project_id as their
    ''' value, so the number list and the name list stay aligned item for item.
    ''' </summary>
    Private Sub lf_fillDDL()
        _transaction = Session("transObj")

        If _transaction IsNot Nothing Then

            ddlproject.DataTextField = "project_number"
            ddlproject.DataValueField = "project_id"
            ddlproject.DataSource = _transaction.HelperTable
            ddlproject.DataBind()
            ddlprojectname.DataTextField = "project_name"
            ddlprojectname.DataValueField = "project_id"
            ddlprojectname.DataSource = _transaction.HelperTable
            ddlprojectname.DataBind()


            Dim dtaccountcodetbl As Data.DataTable

            ' The account code table is cached in the session under one key, shared with
            ' lf_SetTransactionMiscellaneousData. Whichever method runs first fills the cache for
            ' the other.
            If Session("AccountcodeTbl") Is Nothing Then
                dtaccountcodetbl = Invoice.gf_GetTable("SELECT name, code, account_code_id FROM account_code WHERE ol_client_id = 1 order by name ")
                Session("AccountcodeTbl") = dtaccountcodetbl
            Else
                dtaccountcodetbl = Session("AccountcodeTbl")
            End If
            creditaccountlst.DataSource = dtaccountcodetbl
            creditaccountlst.DataTextField = "name"
            creditaccountlst.DataValueField = "code"
            creditaccountlst.DataBind()
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Handles the Done button. When items exist, the form values are copied onto the session
    ''' transaction and saved; the window is closed whether or not anything was saved. The four clc_
    ''' amounts are zeroed first so that only the one matching the chosen type carries the amount.
    ''' </summary>
    Protected Sub donBtn_Click(sender As Object, e As EventArgs) Handles donBtn.Click
        If Session("transObj") IsNot Nothing Then

            If _transaction.TransactionItems.Count > 0 Then
                _transaction.notes = notesTxt.Text
                _transaction.reference_no = refernceTxt.Text
                ' An entry that fails to parse writes the type's default back into the property:
                ' Date.MinValue for the date, and 0 for the amount below.
                Date.TryParse(transDate.Text, _transaction.transaction_date)
                _transaction.clc_retainer = 0
                _transaction.clc_credit = 0
                _transaction.clc_payment = 0
                _transaction.clc_refund = 0
                Decimal.TryParse(amountTxt.Text, _transaction.amount)
                If paymentRdo.Checked = True Then
                    _transaction.clc_transaction_type = "Payment"
                    _transaction.flag_payment = 1
                    _transaction.clc_payment = _transaction.amount
                ElseIf retainerRdo.Checked = True Then
                    _transaction.clc_transaction_type = "Retainer"
                    ' For a retainer, the typed amount is replaced by the sum of the item amounts.
                    ' For example, items of 100 and 25 save an amount of 125.
                    _transaction.amount = _transaction.TransactionItems.Sum(Function(ti) ti.amount)
                    _transaction.clc_retainer = _transaction.amount

                ElseIf creditRdo.Checked = True Then
                    _transaction.clc_transaction_type = "Credit"
                    _transaction.clc_credit = _transaction.amount
                ElseIf refundRdo.Checked = True Then
                    _transaction.clc_transaction_type = "Refund"
                    ' For a refund, the clc_refund value keeps the positive figure while the saved
                    ' amount is negated. For example, an entry of 50 gives clc_refund 50 and an
                    ' amount of -50.
                    _transaction.clc_refund = _transaction.amount
                    'then adjust balance amount with refund amount 
                    _transaction.amount = _transaction.amount * -1

                End If
                Decimal.TryParse(hiddenamountremain.Value, _transaction.clc_amount_remaining)
                ' created_by_id is built from Session("gs_user_id"). The Guid constructor throws
                ' if that value is missing or not a valid Guid.
                _transaction.created_by_id = New Guid(Session("gs_user_id").ToString)
                _transaction.cl_client_id = 1
                ' The invoices edited on the page are handed to the save as the affected invoices
                ' before gf_save runs.
                _transaction.AfecttedInvoices = _transaction.InvoiceCollection
                _transaction.flag_exported_to_accounting = If(chkexported.Checked, 1, 0)
                _transaction.gf_save()
                ' After saving, the project's invoiced and paid totals in the session are
                ' refreshed, so other pages read the new figures.
                If _transaction.project_id.HasValue Then
                    Session("ProjectTotalInvoice") = Project.gf_ProjectTotalInvoiced(_transaction.project_id.Value, Session("gs_ol_client"), True)
                    Session("ProjectTotalPaid") = Project.gf_ProjectTotalPaid(_transaction.project_id.Value, Session("gs_ol_client"))
                End If
            End If
            ClientScript.RegisterStartupScript(Me.Page.GetType, "close", "<script>closeMe();</script>")

        Else
            ClientScript.RegisterStartupScript(Me.Page.GetType, "alertme", "<script>alert('session expired please reload the transaction form')</script>")

        End If
    End Sub

    ''' <summary>
    ''' Builds a new transaction and puts it in Session("transObj"). The refund path is client-only
    ''' and starts from the negated Refund query value (Refund=200 gives -200). The other path is
    ''' project-based and needs _projectId to have a value, because it loads that project's
    ''' invoices.
    ''' </summary>
    Public Sub CreateNewTransaction()
        Try
            Dim trans As Transaction
            If _transactiontype = TransactionType.Refund Then
                trans = New Transaction(_clientid, 1)
                Decimal.TryParse(Page.Request.QueryString("Refund"), trans.amount)
                trans.amount = trans.amount * -1
                ' A refund cannot be switched to another type, so the other type buttons are
                ' disabled. The non-refund path disables the Refund button in the same way.
                paymentRdo.Enabled = False
                creditRdo.Enabled = False
                retainerRdo.Enabled = False
                Session("transObj") = trans
                notesTxt.Text = "Refund"
                hdnTransactionAmount.Value = trans.amount
            Else
                trans = New Transaction(_projectId, _clientid, 1)
                paymentRdo.Checked = True
                trans.InvoiceCollection = Invoice.gf_GetInvoicesByProjectID(_projectId.Value, 1)

                trans.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining, flag_fully_paid, project_id"
                refundRdo.Enabled = False
            End If

            ' _transaction must be assigned before lf_SetTransactionBalance, because that method
            ' reads the instance field and not the local variable.
            _transaction = trans
            lf_SetTransactionBalance()

            lf_SetTransactionMiscellaneousData(trans, True)

            trans.create_date = DateTime.Now
            trans.Modify_date = DateTime.Now

            ' Session("ClientDate") supplies a date with no time part when it is present;
            ' otherwise the server's current date and time are used.
            If Not Session("ClientDate") Is Nothing Then
                trans.transaction_date = Session("ClientDate").Date
            Else
                trans.transaction_date = DateTime.Now
            End If

            ' A fresh trans_id is assigned here. Items created in btnallocatfund_Click copy this
            ' id into their trans_id.
            trans.trans_id = Guid.NewGuid()

            ' The project and client ids are copied from the session-backed properties on both
            ' paths, so a refund transaction also gets the current project id.
            trans.project_id = _projectId

            trans.contact_id = _clientid

            ' These three session collections are cleared so that invoice edits left from a
            ' previously opened transaction do not carry into the new one.
            Session("_invoicescollection") = Nothing
            Session("_tranInvoices") = Nothing
            Session("_invCollection") = Nothing

            transDate.Text = trans.transaction_date.Value.ToString("d")
            ' clc_account_balance is filled only when lf_SetTransactionBalance found a contact.
            ' The same balance also becomes the hidden refund amount.
            amountbalanceTxt.Text = trans.clc_account_balance.Value

            hdnRefundAmount.Value = trans.clc_account_balance.Value

            If trans.clc_retainer_balance Is Nothing Then
                trans.clc_retainer_balance = 0
            End If
            retainerbalanceTxt.Text = trans.clc_retainer_balance.Value
            amountTxt.Text = trans.amount.Value.ToString()
            amounttoapplyTxt.Text = trans.clc_amount_remaining.Value.ToString()

            _retainerBalance.Value = IIf(trans.clc_retainer_balance Is Nothing, 0, trans.clc_retainer_balance)
            ' A new transaction starts with nothing remaining to show, whatever
            ' clc_amount_remaining holds.
            amountremaingTxt.Text = 0
            billingclinetTXt.Text = trans.clc_contact_name
            transnoTxt.Text = trans.trans_no.ToString
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads the client's projects into HelperTable and computes each project's balance as invoiced
    ''' minus paid; for example, 1000 billed and 350 paid gives 650. Rows whose project id is not a
    ''' Guid keep their existing balance. Any exception is swallowed, so a failure before the
    ''' session store leaves Session("transObj") unchanged.
    ''' </summary>
    Private Sub lf_SetTransactionMiscellaneousData(_trnsobj As Transaction, isnew As Boolean)

        Try
            _trnsobj.HelperTable = Project.gf_GetClientProjects(_clientid.Value, 1, "")
            For Each row As Object In _trnsobj.HelperTable.Rows
                Dim strProjectId As String = row("Project_id").ToString
                Dim id As Guid = New Guid
                If Guid.TryParse(strProjectId, id) Then

                    Dim projectTotalBilled As Decimal = Project.gf_ProjectTotalInvoiced(New Guid(row("Project_id").ToString), Session("gs_ol_client"), True)
                    Dim projectTotalPaid As Decimal = Project.gf_ProjectTotalPaid(New Guid(row("Project_id").ToString), Session("gs_ol_client"))
                    row("clc_t_project_balance") = projectTotalBilled - projectTotalPaid
                End If
            Next
            Session("transObj") = _trnsobj

            Dim dtaccountcodetbl As Data.DataTable

            If Session("AccountcodeTbl") Is Nothing Then
                dtaccountcodetbl = Invoice.gf_GetTable("SELECT name, code, account_code_id FROM account_code WHERE ol_client_id = 1 order by name")
                Session("AccountcodeTbl") = dtaccountcodetbl
            Else
                dtaccountcodetbl = Session("AccountcodeTbl")
            End If
            creditaccountlst.DataSource = dtaccountcodetbl
            creditaccountlst.DataTextField = "name"
            creditaccountlst.DataValueField = "code"
            creditaccountlst.DataBind()

        Catch ex As Exception

        End Try

    End Sub

    Public Sub fillTransactionDetail()
        Try
            Dim transobj As Object = Session("transObj")

        Catch ex As Exception

        End Try
    End Sub

#Region "Shared Functions"

    ''' <summary>
    ''' Undoes one transaction item in memory. An id that is not in the collection does nothing. An
    ''' item tied to an invoice is reversed against that invoice and its project row, then the
    ''' method exits. Items without an invoice, or whose invoice cannot be found, are reversed
    ''' through updateTransactionProjectTbl according to their type.
    ''' </summary>
    Public Shared Sub deleteTransactionItem(ByRef _transaction As Transaction, _tranItemID As Guid, ByRef _tranItemCollection As List(Of TransactionItem), ByRef _invCollection As List(Of Invoice), ByRef _tbl As DataTable)
        Dim titem = (From t In _tranItemCollection Where t.transaction_item_id = _tranItemID).DefaultIfEmpty.First
        If titem IsNot Nothing Then
            If titem.invoice_id IsNot Nothing Then
                Dim inv As Invoice = (From invCol In _invCollection Where invCol.invoice_id = titem.invoice_id).DefaultIfEmpty.First
                ' For a saved transaction, an invoice missing from the in-memory collection is
                ' loaded from the database and added to the collection, so its later edits are
                ' kept together with the others.
                If inv Is Nothing AndAlso _transaction.State = BoState.Old Then
                    Dim dtinvoice As DataTable = TypeHelper.gf_GetDataTable("select * from invoice where invoice_id='" & titem.invoice_id.Value.ToString & "'")
                    For Each row In dtinvoice.Rows
                        inv = New Invoice
                        TypeHelper.gf_FillObjectProperties(inv, row)
                        _invCollection.Add(inv)
                    Next
                End If
                If inv IsNot Nothing AndAlso titem IsNot Nothing Then
                    ' The payment is taken back off the invoice. For example, paid 300 and
                    ' remaining 200 with an item of 120 become paid 180 and remaining 320, and the
                    ' remaining figure is rounded to 2 places.
                    Dim amtRemaning As Decimal = inv.invoice_remaining
                    Dim amtPaid As Decimal = inv.invoice_paid

                    amtPaid = amtPaid - titem.amount
                    amtRemaning = amtRemaning + titem.amount

                    inv.flag_fully_paid = Nothing
                    inv.invoice_remaining = amtRemaning
                    inv.invoice_paid = amtPaid
                    If inv.invoice_remaining Is Nothing Then
                        inv.invoice_remaining = 0
                    End If
                    inv.invoice_remaining = Math.Round(inv.invoice_remaining.Value, 2)

                    ' The item amount is added back to the account balance. In VB nullable
                    ' arithmetic, a Nothing balance stays Nothing.
                    _transaction.clc_account_balance = _transaction.clc_account_balance + titem.amount

                    ' The project row is matched by project id or by project number. Its balance,
                    ' plus its retainer balance when the transaction is a retainer, grows by the
                    ' item amount; DBNull cells are left alone.
                    Dim tblrow As DataRow = (From pr In _tbl Where pr.Field(Of Guid)("project_id") = inv.project_id OrElse pr.Field(Of String)("project_number") = inv.clc_project_number).DefaultIfEmpty.First
                    If tblrow IsNot Nothing Then
                        Dim _projectfieldlist As New List(Of String) From {"clc_t_project_balance"}
                        If _transaction.flag_retainer = 1 Then
                            _projectfieldlist.Add("clc_project_retainer_balance")
                        End If
                        For Each item As String In _projectfieldlist
                            Dim _val As Object = tblrow.Item(item)
                            If _val IsNot Nothing AndAlso _val IsNot DBNull.Value Then
                                tblrow(item) = _val + titem.amount
                            End If
                        Next
                    End If
                    ' A new transaction has never been saved, so the item is simply dropped from
                    ' the list. A saved one is marked Deleted instead, so the save step can see
                    ' the removal.
                    inv.State = BoState.Dirty
                    If _transaction.State = BoState.[New] Then
                        _tranItemCollection.Remove(titem)
                    Else
                        titem.State = BoState.Deleted
                    End If
                    Exit Sub
                Else
                    Alert.Show("Could not find the invoice this Transaction item was applied against.")
                End If
            End If

            ' The type text is checked before the flags, and in the fixed order payment, refund,
            ' retainer, credit. An item matching none of these only gets removed or marked Deleted
            ' below.
            If titem.trans_type.ToUpper = "payment".ToUpper OrElse titem.flag_payment = 1 Then
                updateTransactionProjectTbl(_transaction, _tbl, "project_id", titem.project_id, titem.amount, TransactionType.Payment)
            ElseIf titem.trans_type.ToUpper = "Refund".ToUpper OrElse titem.flag_refund = 1 Then
                updateTransactionProjectTbl(_transaction, _tbl, "project_id", titem.project_id, titem.amount, TransactionType.Refund)
            ElseIf titem.trans_type.ToUpper = "Retainer".ToUpper OrElse titem.flag_retainer = 1 Then
                updateTransactionProjectTbl(_transaction, _tbl, "project_id", titem.project_id, titem.amount, TransactionType.Retainer)
            ElseIf titem.trans_type.ToUpper = "Credit".ToUpper OrElse titem.flag_credit = 1 Then
                updateTransactionProjectTbl(_transaction, _tbl, "project_id", titem.project_id, titem.amount, TransactionType.Credit)
            End If

            If _transaction.State = BoState.[New] Then
                _tranItemCollection.Remove(titem)
            Else
                titem.State = BoState.Deleted
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reverses an amount against an invoice found by id in the collection, and returns False when
    ''' the invoice is absent. The amount is added to the invoice's remaining and to the account
    ''' balance, and taken off the invoice's paid. For example, paid 500 and amount 100 give paid
    ''' 400; because 500+100 is above 0, the fully-paid flag is cleared.
    ''' </summary>
    Public Shared Function updateTableInSession(ByRef _transaction As Transaction, ByRef _table As DataTable, _filercolumnName As String, _filterValue As Guid, _amount As Decimal, _invCollection As List(Of Invoice)) As Boolean
        Dim Invoice As Invoice = (From pr In _invCollection Where pr.invoice_id = _filterValue).DefaultIfEmpty.First
        If Invoice Is Nothing Then
            Return False
        End If
        Invoice.invoice_remaining = Invoice.invoice_remaining + _amount
        _transaction.clc_account_balance = _transaction.clc_account_balance + _amount
        Dim invoicePaid As Double? = Invoice.invoice_paid
        Invoice.invoice_paid = If(invoicePaid Is Nothing, 0, invoicePaid) - _amount
        ' When invoice_paid was Nothing, this sum is Nothing and the comparison is not True, so
        ' the fully-paid flag is left unchanged.
        If invoicePaid + _amount > 0 Then
            Invoice.flag_fully_paid = Nothing
        End If
        Return True

    End Function
    ''' <summary>
    ''' Applies an item amount to the project row whose Guid column, compared as text, equals the
    ''' filter. Payment and refund change the project balance and the account balance. A retainer
    ''' follows one of three branches. Credit and other types change only the account balance,
    ''' because no column is chosen for them.
    ''' </summary>
    Public Shared Function updateTransactionProjectTbl(ByRef _transaction As Transaction, ByRef _table As DataTable, _filercolumnName As String, _filterValue As Guid, _amount As Decimal, _transType As TransactionType) As Boolean
        Dim item As DataRow = (From pr In _table Where pr.Field(Of Guid)(_filercolumnName).ToString = _filterValue.ToString).DefaultIfEmpty.First
        If item Is Nothing Then
            Return False
        End If

        ''Update amount related To Transaction Type
        Dim _columntoChange As String = String.Empty
        Select Case _transType
            Case TransactionType.Payment
                _columntoChange = "clc_t_project_balance"
            Case TransactionType.Refund
                _columntoChange = "clc_t_project_balance"
                ' A refund is applied negated. For example, a refund item of 75 lowers both the
                ' project balance and the account balance by 75.
                _amount = _amount * -1
            Case TransactionType.Retainer
                '' if Paymnet is transfered from retainer then increase amount of t-projectbalance i.e( Client Deposit )and decrease amount of retainer
                ''if Paymnet is transfered To retainer then decrease amount of t-projectbalance i.e( Client Deposit )and increase amount of retainer
                ''if Paymnet is transfered To retainer for payment then decrease t-project balance 
                If _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_to_retainer = 1 Then
                    _columntoChange = "clc_project_retainer_balance"
                    If Not String.IsNullOrEmpty(_columntoChange) Then
                        Dim _val As Object = item.Item(_columntoChange)
                        If _val IsNot Nothing AndAlso _val IsNot DBNull.Value Then
                            item.Item(_columntoChange) = _val - _amount
                        End If
                    End If
                    Return True
                ElseIf _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_from_retainer = 1 Then
                    _columntoChange = "clc_project_retainer_balance"
                    Dim _val As Object = item.Item(_columntoChange)
                    If _val IsNot DBNull.Value OrElse _val Is Nothing Then
                        item.Item(_columntoChange) = _val + _amount
                    Else
                        item.Item(_columntoChange) = _amount
                    End If
                    _columntoChange = "clc_t_project_balance"
                    _val = item.Item(_columntoChange)
                    If _val IsNot Nothing AndAlso _val IsNot DBNull.Value Then
                        item.Item(_columntoChange) = _val + _amount
                    End If
                    Return True
                Else
                    ' No column name has been set yet in this branch, so only the account balance
                    ' changes.
                    If Not String.IsNullOrEmpty(_columntoChange) Then
                        Dim _val As Object = item.Item(_columntoChange)
                        If _val IsNot Nothing AndAlso _val IsNot DBNull.Value Then
                            item.Item(_columntoChange) = _val + _amount
                        End If
                    End If

                    _transaction.clc_account_balance = _transaction.clc_account_balance + _amount
                    Return True
                End If
        End Select

        If Not String.IsNullOrEmpty(_columntoChange) Then
            Dim _val As Object = item.Item(_columntoChange)
            If _val IsNot Nothing AndAlso _val IsNot DBNull.Value Then
                item.Item(_columntoChange) = _val + _amount
            End If
        End If

        _transaction.clc_account_balance = _transaction.clc_account_balance + _amount
        Return True
    End Function
    ''' <summary>
    ''' Maps a type name, ignoring case, to its two-letter display code, and returns an empty string
    ''' for unknown names. A Nothing argument throws at ToUpper.
    ''' </summary>
    Public Shared Function gf_GetTransactionTypeDisplay(_transtype As String) As String
        Select Case _transtype.ToUpper
            Case "Payment".ToUpper
                Return "PT"
            Case "Credit".ToUpper
                Return "CR"
            Case "Refund".ToUpper
                Return "RF"
            Case "Retainer".ToUpper
                Return "RT"
            Case "Overpayment".ToUpper
                Return "OP"
            Case Else
                Return ""
        End Select
    End Function
#End Region
#Region "Functions"
    ''' <summary>
    ''' Returns False when the session transaction is gone, in which case the window is closed, or
    ''' when items already exist. A transaction's type may only change while it has no items.
    ''' </summary>
    Private Function transactionDetailExists() As Boolean

        If _transaction Is Nothing Then
            Alert.Show("session expired. click ok to continue..")
            ClientScript.RegisterStartupScript(Me.Page.GetType, "alertme", "<script> window.close();</script>")
            Return False

        End If
        If _transaction.TransactionItems.Count > 0 Then
            Alert.Show("Transaction items already exist for this transaction.\nYou can not switch the type of this transaction \nwithout first deleting all transaction items.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies the hidden panel fields onto the transaction. Errors are ignored and execution
    ''' carries on with the following statement, so a missing control does not stop the remaining
    ''' fields from being read. Empty fields leave the existing values in place.
    ''' </summary>
    Public Shared Sub setMainTransactionData(ByRef _transaction As Transaction, ByRef panelcontrol As Panel)

        On Error Resume Next
        Dim ctrl As Object = panelcontrol.FindControl("_transDate")
        If Not String.IsNullOrEmpty(ctrl.Value) Then
            ' The posted date is in the user's culture format, so it is converted to the system
            ' format before it is parsed.
            ctrl.Value = AOCulture.gf_ConvertToSystemDate(ctrl.Value)
            Date.TryParse(ctrl.Value, _transaction.transaction_date)
        End If

        ctrl = panelcontrol.FindControl("_transNotes")
        If Not String.IsNullOrEmpty(ctrl.Value) Then _transaction.notes = ctrl.Value

        ctrl = panelcontrol.FindControl("_transAmount")
        If Not String.IsNullOrEmpty(ctrl.Value) Then Decimal.TryParse(ctrl.Value, _transaction.amount)

        ctrl = panelcontrol.FindControl("_transAmountRemaing")
        If Not String.IsNullOrEmpty(ctrl.Value) Then Decimal.TryParse(ctrl.Value, _transaction.clc_amount_remaining)


        ctrl = panelcontrol.FindControl("_transAmountApply")
        If Not String.IsNullOrEmpty(ctrl.Value) Then Decimal.TryParse(ctrl.Value, _transaction.amounttoapply)

        ''setting all flag values
        _transaction.flag_payment = 0
        _transaction.flag_retainer = 0
        _transaction.flag_credit = 0
        _transaction.flag_refund = 0


        '' setting Type of Transaction 
        ctrl = panelcontrol.FindControl("_transType")
        ' The four type flags were just reset, so only the flag for the chosen button ends up at
        ' 1. A blank type leaves all four at 0.
        If Not String.IsNullOrEmpty(ctrl.Value) Then
            Select Case ctrl.Value
                Case "paymentRdo"
                    _transaction.clc_transaction_type = "Payment"
                    _transaction.flag_payment = 1

                Case "retainerRdo"
                    _transaction.clc_transaction_type = "Retainer"
                    _transaction.flag_retainer = 1
                    '' Payment Transfered to Retainer From Project  
                    ctrl = panelcontrol.FindControl("_paymentToRetainer")
                    ' A value of "1" marks money moved to the retainer. A value of "0" marks money
                    ' taken from it, with a sub-case: the same project with a negative amount to
                    ' apply gives 2, a different project with a positive amount gives 3, and
                    ' anything else gives 1. A null amounttoapply makes both tests fail, so the
                    ' result is 1.
                    If Not String.IsNullOrEmpty(ctrl.Value) Then
                        If ctrl.Value = "0" Then
                            _transaction.flag_payment_to_retainer = 0
                            'If transaction is Transfered Among To projects Set Project to Different From Default Set of Retainer
                            ctrl = panelcontrol.FindControl("hdnTransItemProjectID")
                            If ctrl.Value = _transaction.project_id.ToString AndAlso _transaction.amounttoapply < 0 Then
                                _transaction.flag_payment_from_retainer = 2
                            ElseIf ctrl.Value <> _transaction.project_id.ToString AndAlso _transaction.amounttoapply > 0 Then
                                _transaction.flag_payment_from_retainer = 3
                            Else
                                _transaction.flag_payment_from_retainer = 1
                            End If

                        ElseIf ctrl.Value = "1" Then
                            _transaction.flag_payment_to_retainer = 1
                            _transaction.flag_payment_from_retainer = 0
                        End If
                    End If


                ' A credit also takes the account code and name from the panel, which hold the
                ' choice made from the account code list.
                Case "creditRdo"

                    _transaction.clc_transaction_type = "Credit"
                    _transaction.flag_credit = 1
                    '' Credit
                    ctrl = panelcontrol.FindControl("_transCreditCode")
                    If Not String.IsNullOrEmpty(ctrl.Value) Then _transaction.account_code = ctrl.Value
                    ctrl = panelcontrol.FindControl("_transCreditName")
                    If Not String.IsNullOrEmpty(ctrl.Value) Then _transaction.account_name = ctrl.Value
                Case "refundRdo"
                    _transaction.clc_transaction_type = "Refund"
                    _transaction.flag_refund = 1

            End Select

        End If

    End Sub


    ''' <summary>
    ''' Shows a project's balance and retainer balance as currency text formatted for the current
    ''' culture. A DBNull cell, or no matching row, leaves the hidden field unchanged.
    ''' </summary>
    Public Shared Sub gf_setProjectAmount(project_id As Guid, _tbl As DataTable, ByRef _projbalancefld As HiddenField, ByRef _projectretainerfld As HiddenField)
        Dim item As DataRow = (From pr In _tbl Where pr.Field(Of Guid)("project_id") = project_id).DefaultIfEmpty.First
        Dim _val As Object
        If item IsNot Nothing Then
            _val = item.Item("clc_t_project_balance")
            If _val IsNot DBNull.Value AndAlso _val IsNot Nothing Then
                _projbalancefld.Value = CDec(_val).ToString("c")
            End If
            _val = item.Item("clc_project_retainer_balance")
            If _val IsNot DBNull.Value AndAlso _val IsNot Nothing Then
                _projectretainerfld.Value = CDec(_val).ToString("c")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs after the click handlers have set their values, and reapplies the culture formats that
    ''' Page_Load stripped on postback.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        '' culture setting
        AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, amountbalanceTxt, retainerbalanceTxt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, transDate)
    End Sub

    ''' <summary>
    ''' Sets the account balance to the contact's finalized invoice total, with each invoice rounded
    ''' to 2 places, minus the contact's total paid. For example, 1200 billed and 450 paid gives
    ''' 750. Errors are swallowed and leave the balance unchanged.
    ''' </summary>
    Private Sub lf_SetTransactionBalance()

        Try
            If Me._transaction IsNot Nothing Then
                If _transaction.contact_id.HasValue Then

                    Dim ContactTotalPaid As Decimal = Contact.gf_ContactTotalPaid(_transaction.contact_id.Value, 1)
                    Dim ContactTotalBilled As Double = Val(gf_ExecuteQueryScalar("SELECT  SUM(ROUND(isnull( I.invoice_amount,0),2))   FROM " & vbTab & "invoice I  WHERE  I.contact_id ='" & _transaction.contact_id.Value.ToString & "' AND I.flag_finalized =1", Session("cnGlobal")))
                    _transaction.clc_account_balance = ContactTotalBilled - ContactTotalPaid
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Turns any unallocated part of the entered amount into an Overpayment item for the selected
    ''' project, then saves and closes through donBtn_Click. For example, 500 entered with 420
    ''' allocated adds an item of 80. A difference of 0 or less does nothing.
    ''' </summary>
    Protected Sub btnallocatfund_Click(sender As Object, e As EventArgs) Handles btnallocatfund.Click
        Dim _amountToApply As Decimal
        Try
            _transaction = Session("transObj")
            ' Deleted items and items with no amount are left out of the sum. An empty list sums
            ' to 0.
            Dim allocatedAmount As Double? = (From t In _transaction.TransactionItems Where t.State <> BoState.Deleted AndAlso t.amount IsNot Nothing Select t.amount).Sum
            _amountToApply = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(amountTxt.Text)
            Dim reamingamount As Decimal = _transaction.amounttoapply
            'make a transaction item for difference
            Dim titem As New TransactionItem

            If _amountToApply - allocatedAmount > 0 Then

                titem = New TransactionItem

                titem.ol_client_id = 1
                titem.project_id = Guid.Parse(ddlproject.SelectedItem.Value)
                titem.trans_id = _transaction.trans_id
                titem.trans_type = "Overpayment"
                titem.tran_item_date = _transaction.transaction_date
                titem.amount = _amountToApply - allocatedAmount
                titem._tProjectName = ddlprojectname.SelectedItem.Text
                titem._tProjectnumber = ddlproject.SelectedItem.Text
                titem.created_by_id = New Guid(Session("gs_user_id").ToString)
                titem.modify_date = Date.Now
                titem.ol_client_id = 1
                titem.notes = notesTxt.Text
                titem.create_date = Date.Now
                titem.trans_type = "Overpayment"
                titem.flag_payment = 1
                _transaction.TransactionItems.Add(titem)

                ' donBtn_Click works on the _transaction field, which was reloaded from the
                ' session at the start of this handler, so the new item is included in the save.
                donBtn_Click(Nothing, Nothing)
            End If

        Catch ex As Exception
            Throw
        End Try


    End Sub
#End Region


    ''' <summary>
    ''' Opens the transaction list for this project in the window that opened this page, closes this
    ''' window, and preloads the search results with transactions whose items belong to the project.
    ''' Any exception is swallowed, so the click then does nothing.
    ''' </summary>
    Protected Sub lnklist_Click(sender As Object, e As EventArgs) Handles lnklist.Click
        Try
            Dim url As String = "../ListForms/TransactionList.aspx?Page=Billing&requestFromSearch=true&PTList=true&requestFromInvocie=true&pid=" + _transaction.project_id.Value.ToString()
            Dim query As String = String.Empty


            If Request.QueryString("Contact_id") IsNot Nothing Then
                url += "&Contact_id=" + HttpUtility.UrlEncode(Request.QueryString("Contact_id"))
            End If

            query = TransactionListf.gs_SQL & " transaction_table " & TransactionListf.gs_JoinClaus
            query += " where transaction_items.project_id= '" + _transaction.project_id.ToString() + "' ORDER BY transaction_table.trans_no "
            SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", TypeHelper.gf_GetDataTable(query))

            Dim script = "javascript:window.opener.parent.parent.location='" + url + "'; window.close();"

            ' In HOST mode, the target window depends on where the page was opened from: the
            ' opener's parent for CONTACT, or the opener itself for LIST. Otherwise, the opener's
            ' grandparent is used.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If hdnRequestFrom.Value = "CONTACT" Then
                    script = "javascript:window.opener.parent.location='" + url + "'; window.close();"
                ElseIf hdnRequestFrom.Value = "LIST" Then
                    script = "javascript:window.opener.location='" + url + "'; window.close();"
                End If
            End If
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "reload", script, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

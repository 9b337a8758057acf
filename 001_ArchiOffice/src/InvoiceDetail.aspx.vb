Imports System.Data.SqlClient
Partial Public Class InvoiceDetail
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs on every request, but only the first, non-postback request loads the invoice, fills the
    ''' fields, works out the two balances and sets the client-side onclick handlers. On a postback
    ''' the controls get their values back from view state, which the click handlers below rely on.
    ''' The culture call at the end runs on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strSQL As String
        Dim invoiceSum As String
        Dim dtRetainerInvoices As DataTable

        ' The page treats a session whose stored "ID" differs from the current SessionID as
        ' expired. It writes the timeout markup and stops, so none of the code below, which reads
        ' the session connection and security, runs.
        If Session("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()

            'Go to the sign-in page if session times out
            Response.Write(gs_SessionExpireMessageRoot)

            ' Response.End stops the request at this point, so no field is filled and no query
            ' runs for an expired session.
            Response.End()

        End If
        ' These hidden fields are registered on every request, including postbacks, so client
        ' script can always read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If (Not IsPostBack) Then

            ' The project security array is fetched once and then cached in the session, so later
            ' requests reuse it until the session ends.
            If Session("ProjectSec") Is Nothing Then
                Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
            End If

            ' RQF is kept in a hidden field because lnklist_Click runs on a postback, after the
            ' query string has been read, and uses this value to choose which opener window to
            ' redirect.
            If Page.Request.QueryString("RQF") IsNot Nothing Then hdnRequestFrom.Value = Page.Request.QueryString("RQF")

            ' A "0" in the Invoice slot of the project security array gives "0"; any other value
            ' gives "1". The page exposes this flag through the hidden field.
            If Session("ProjectSec")(Security.SecModules.Invoice) = "0" Then
                hdnDelInvoice.Value = "0"
            Else
                hdnDelInvoice.Value = "1"
            End If

            Dim invoiceData As New Invoice
            Dim dt As New DataTable

            ' The ID is stored in view state so that lnkSave_Click can target the same invoice on
            ' a postback. New Guid on the next line throws if InvoiceID is missing or malformed,
            ' whereas fp_GetInvoiceID falls back to Guid.Empty instead.
            ViewState("Invoice_id") = Page.Request.QueryString("InvoiceID")
            invoiceData = Invoice.gf_GetInvoiceDetail(New Guid(Page.Request.QueryString("InvoiceID")))

            'get project information
            strSQL = "SELECT DISTINCT P.project_number, project_name, contact_name " &
            "FROM project P INNER JOIN invoice I ON P.project_id = I.project_id " &
            "INNER JOIN contact C ON P.contact_id = C.contact_id "
            ' The filter uses the invoice's own project_id. The join through invoice can repeat a
            ' project once per invoice, and DISTINCT collapses those copies; only row 0 is read
            ' below.
            strSQL = strSQL & "WHERE P.project_id = '" & invoiceData.project_id.ToString & "'"
            dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

            txtMsg.Text = invoiceData.invoice_system_message
            txtTitle.Text = invoiceData.invoice_title
            invoicenoLbl.Text = invoiceData.invoice_number
            invoicenoTxt.Text = invoiceData.invoice_number
            inviceDatetxt.Text = invoiceData.invoice_date

            'fill project & client name and project no
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                projectnoTxt.Text = dt.Rows(0).Item("project_number").ToString
                projectname.Text = dt.Rows(0).Item("project_name").ToString
                cleintTxt.Text = dt.Rows(0).Item("contact_name").ToString
            End If
            invoicemethodTxt.Text = invoiceData.invoice_method

            invoiceTerm.Text = invoiceData.TermDays

            remitdateTxt.Text = invoiceData.remit_date

            capfeeTxt.Text = invoiceData.cap_amount
            ' Concatenating with "" turns a Nothing amount into an empty string rather than
            ' failing.
            nocapfeeTxt.Text = invoiceData.no_cap_amount & ""
            ' A missing expense or markup amount is shown as 0. A missing total adjustment, by
            ' contrast, leaves its box blank.
            If invoiceData.expense_amount IsNot Nothing Then
                reimbursableTxt.Text = invoiceData.expense_amount
            Else
                reimbursableTxt.Text = 0
            End If
            If invoiceData.expense_markup_amount IsNot Nothing Then
                reimbursablesmarkupTxt.Text = invoiceData.expense_markup_amount
            Else
                reimbursablesmarkupTxt.Text = 0
            End If
            If invoiceData.clc_total_adjustment IsNot Nothing Then
                totaladjustmentTXt.Text = invoiceData.clc_total_adjustment
            End If
            intrestTxt.Text = invoiceData.interest
            taxamount2Txt.Text = invoiceData.tax_amount2
            taxamount1Txt.Text = invoiceData.tax_amount1
            invoiceamountTxt.Text = invoiceData.invoice_amount
            If invoiceData.invoice_paid IsNot Nothing AndAlso IsNumeric(invoiceData.invoice_paid) Then
                ' Paid amounts are shown negated, so that adding them reduces a balance. For
                ' example, invoice_paid 250 is displayed as -250.
                paidamountTxt.Text = invoiceData.invoice_paid * -1
            End If
            balancedueTxt.Text = invoiceData.invoice_remaining

            invoiceamountTxt1.Text = invoiceData.invoice_amount

            previousbalanceTxt.Text = invoiceData.previous_balance
            If invoiceData.payment_received IsNot Nothing AndAlso IsNumeric(invoiceData.payment_received) Then
                paymentreceivedTxt.Text = invoiceData.payment_received * -1
            End If
            If invoiceData.retainer_payment_from IsNot Nothing AndAlso IsNumeric(invoiceData.retainer_payment_from) Then
                paymentfromretainerTxt1.Text = invoiceData.retainer_payment_from
            End If
            If invoiceData.credit_payment IsNot Nothing AndAlso IsNumeric(invoiceData.credit_payment) Then
                creditpaymentTxt.Text = invoiceData.credit_payment * -1
            End If
            If invoiceData.refund_amount IsNot Nothing AndAlso IsNumeric(invoiceData.refund_amount) Then
                refundamountTxt.Text = invoiceData.refund_amount * -1
            End If

            ' The account balance is only worked out when at least one of these six boxes holds a
            ' number, and it reads the raw values set just above, before PreRender formats them as
            ' currency. Trace: invoice 1000, previous 500, payment received shown -300,
            ' retainer-from 100, credit shown -50, refund shown 20. The code gives 1000 + 500 +
            ' (-300) - 100 - (-50) + 20 = 1170.
            If IsNumeric(Me.invoiceamountTxt.Text) Or IsNumeric(Me.previousbalanceTxt.Text) Or IsNumeric(Me.paymentreceivedTxt.Text) Or IsNumeric(Me.paymentfromretainerTxt1.Text) Or IsNumeric(Me.creditpaymentTxt.Text) Or IsNumeric(Me.refundamountTxt.Text) Then
                invoiceSum = 0
                If IsNumeric(Me.invoiceamountTxt.Text) Then
                    ' invoiceSum is a String. With Option Strict off, String + Double is evaluated
                    ' as numeric addition, and the result is stored back as text.
                    invoiceSum = Me.invoiceamountTxt.Text
                End If
                If IsNumeric(Me.previousbalanceTxt.Text) Then
                    invoiceSum = invoiceSum + Val(Me.previousbalanceTxt.Text)
                End If
                If IsNumeric(Me.paymentreceivedTxt.Text) Then
                    invoiceSum = invoiceSum + Val(Me.paymentreceivedTxt.Text)
                End If
                If IsNumeric(Me.paymentfromretainerTxt1.Text) Then
                    invoiceSum = invoiceSum - Val(Me.paymentfromretainerTxt1.Text)
                End If
                If IsNumeric(Me.creditpaymentTxt.Text) Then
                    invoiceSum = invoiceSum - Val(Me.creditpaymentTxt.Text)
                End If
                If IsNumeric(Me.refundamountTxt.Text) Then
                    invoiceSum = invoiceSum + Val(Me.refundamountTxt.Text)
                End If
                Me.accountbalanceTxt.Text = invoiceSum
            End If

            '' <summary>Retainer details</summary>
            '' <remarks>First get retainer invoices for project</remarks>
            'Load Retainer If There are any
            dtRetainerInvoices = New DataTable

            ' The retainer totals cover every invoice of the project, not just this one, so the
            ' retainer balance is project-wide.
            strSQL = "SELECT retainer_payment_to, retainer_payment_from, retainer_refund " &
                     "FROM invoice WHERE project_id = '" & invoiceData.project_id.ToString & "'"

            dtRetainerInvoices = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)
            'Are there any?
            If (Not dtRetainerInvoices Is Nothing) AndAlso (dtRetainerInvoices.Rows.Count > 0) Then
                'Yes, then there is a retainer set up on this project
                'Fill in the fields
                paymenttoretainerTxt.Text = dtRetainerInvoices.Compute("SUM(retainer_payment_to)", "retainer_payment_to IS NOT NULL").ToString
                ' DataTable.Compute returns DBNull when no row passes the IS NOT NULL filter. The
                ' sum is negated for display, like the other payments.
                Dim oRetainerFrom As Object = dtRetainerInvoices.Compute("SUM(retainer_payment_from)", "retainer_payment_from IS NOT NULL")
                ' The IsDBNull check is needed because multiplying DBNull by -1 would throw. In
                ' that case the box is simply left empty.
                If Not IsDBNull(oRetainerFrom) Then paymentfromretainerTxt.Text = oRetainerFrom * -1
                retainerrefundTxt.Text = dtRetainerInvoices.Compute("SUM(retainer_refund)", "retainer_refund IS NOT NULL").ToString

            End If

            ' Retainer balance = paid to retainer + paid from retainer (already negative) +
            ' refund. For example, 1000 to, 400 from (shown -400) and 100 refund give 1000 - 400 +
            ' 100 = 700.
            If IsNumeric(Me.paymenttoretainerTxt.Text) Or IsNumeric(Me.paymentfromretainerTxt.Text) Or IsNumeric(Me.retainerrefundTxt.Text) Then
                invoiceSum = 0
                If IsNumeric(Me.paymenttoretainerTxt.Text) Then
                    invoiceSum = Me.paymenttoretainerTxt.Text
                End If
                If IsNumeric(Me.paymentfromretainerTxt.Text) Then
                    invoiceSum = invoiceSum + Val(Me.paymentfromretainerTxt.Text)
                End If
                If IsNumeric(Me.retainerrefundTxt.Text) Then
                    invoiceSum = invoiceSum + Val(Me.retainerrefundTxt.Text)
                End If
                Me.retainerbalanceTXt.Text = invoiceSum
            End If

            filenameTxt.Text = invoiceData.invoice_filename

            ' Concatenating with "" lets a Nothing flag compare as an empty string, so only a
            ' value of exactly "1" ticks the box.
            If invoiceData.flag_finalized & "" = "1" Then finalizedChk.Checked = True
            If invoiceData.flag_accounting_export & "" = "1" Then exportedChk.Checked = True

            ' A fully paid invoice shows 0 outstanding days. Any other invoice counts days since
            ' its invoice date through fp_CalculateOutstandingDays.
            If IsNumeric(invoiceData.flag_fully_paid) AndAlso (invoiceData.flag_fully_paid = 1) Then
                fullypaidChk.Checked = True
                outstandingforTxt.Text = 0

            Else
                outstandingforTxt.Text = fp_CalculateOutstandingDays(fp_GetInvoiceID())

            End If

            'Check for pid
            'Check for pname
            'if they are there shoo it to the session if they are not look up the values

            If Session("pnum") = Nothing Then
                Session("pid") = Session("pidondemand")
                Session("pnum") = Session("pnumber")
                strSQL = "SELECT project_name FROM project WHERE project_id='" & Session("pid") & "'"
                Session("pname") = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), SqlConnection)).ToString
            End If

            ' The project link is only wired when a pid is known. It redirects the opener's top
            ' frame to the project's billing tab and then closes this popup.
            If Not Session("pid") Is Nothing Then
                Dim ProjectNoClickLink As String
                ProjectNoClickLink = "../Project/ProjectDetailView.aspx?pid=" & Session("pid").ToString & "&pnum=" & Session("pnum").ToString & "&pname=" & Session("pname").ToString & "&Page=Project&_setTab=ProjectBilling&FromInvoice=true"
                projectnoLnk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & ProjectNoClickLink & "'; window.close();")
            End If


            Dim ClientNoClickLink As String
            ' The client link looks up contact_id by the name held in Session("clientname"), not
            ' by the invoice's client shown above. Single quotes are doubled so the name fits
            ' inside the SQL string literal, and & "" turns a Nothing name or result into text.
            ClientNoClickLink = "../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gf_ExecuteQueryScalar("select distinct contact_id from contact where contact_name='" & (Session("clientname") & "").Replace("'", "''") & "';", CType(Session("cnGlobal"), System.Data.SqlClient.SqlConnection)) & ""
            clinetLnl.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & ClientNoClickLink & "';window.close();")


            ' The cap, no-cap and reimbursable links share one pattern. A zero amount gives an
            ' alert. Otherwise view_all is checked first and then view_hours_all, and either
            ' missing right shows that right's prompt. Only with both rights does the click open
            ' TEList, with flag C, N or R for this invoice.
            If invoiceData.cap_amount > 0 Then
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") Then
                    capfeeChk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Time/Expenses (others)','true');")
                Else
                    If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                        capfeeChk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Hours (others)','true');")
                    Else
                        Dim cap_amount As String
                        cap_amount = "../TimeExpense/TEList.aspx?Page=Time&requestFromInvoice=true&flag=C&invid=" & Request.QueryString("InvoiceID") & ""
                        capfeeChk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & cap_amount & "';window.close();")
                    End If
                End If
            Else
                capfeeChk.Attributes.Add("onclick", "alert('Cap Time/Expenses do not exist for this Invoice.');")
            End If

            If invoiceData.no_cap_amount > 0 Then
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") Then
                    nocapfeeLnk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Time/Expenses (others)','true');")
                Else
                    If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                        nocapfeeLnk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Hours (others)','true');")
                    Else
                        Dim no_cap_amount As String
                        no_cap_amount = "../TimeExpense/TEList.aspx?Page=Time&requestFromInvoice=true&flag=N&invid=" & Request.QueryString("InvoiceID") & ""
                        nocapfeeLnk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & no_cap_amount & "';window.close();")
                    End If
                End If
            Else
                nocapfeeLnk.Attributes.Add("onclick", "alert('No Cap Time/Expenses do not exist for this Invoice.');")
            End If
            If invoiceData.expense_amount > 0 Then
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") Then
                    reimbursableLnk.Attributes.Add("onclick", " return fp_IntializePrompt('TESec','View Time/Expenses (others)','true');")
                Else
                    If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                        reimbursableLnk.Attributes.Add("onclick", " return fp_IntializePrompt('TESec','View Hours (others)','true');")
                    Else
                        Dim expense_amount As String
                        expense_amount = "../TimeExpense/TEList.aspx?Page=Time&requestFromInvoice=true&flag=R&invid=" & Request.QueryString("InvoiceID") & ""
                        reimbursableLnk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & expense_amount & "';window.close();")
                    End If
                End If
            Else
                reimbursableLnk.Attributes.Add("onclick", "alert('Expense Slips do not exist for this Invoice.');")
            End If

        End If

        With Me
            ' Unlike the field filling above, this runs on postbacks too, so the date and currency
            ' info is present on every rendered page.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(CType(Me, System.Web.UI.Page))
        End With

    End Sub

    ''' <summary>
    ''' DATEDIFF(day, ...) counts midnight boundaries crossed between invoice_date and the server's
    ''' current time. An invoice dated 23:00 yesterday gives 1 at 01:00 today. Any exception is
    ''' swallowed, so the function then returns the Integer default of 0.
    ''' </summary>
    Private Function fp_CalculateOutstandingDays(ByVal pInvId As String) As Integer

        Dim iResult As Integer
        Try
            iResult = gf_ExecuteQueryScalar("SELECT  DATEDIFF(day, invoice_date, SYSDATETIME()) AS NumberOfDays " &
                                            "FROM invoice WHERE invoice_id = '" & pInvId & "'",
                                            CType(Session("cnGlobal"), SqlConnection))
        Catch
        End Try

        Return iResult
    End Function

    ' returns the InvoiceID of the query string as a well-formed guid for use in queries
    Private Function fp_GetInvoiceID() As String
        Dim gInvoiceID As Guid
        If Guid.TryParse(Page.Request.QueryString("InvoiceID"), gInvoiceID) Then
            Return gInvoiceID.ToString
        End If
        Return Guid.Empty.ToString
    End Function

    ''' <summary>
    ''' The preview reads the invoice number from the text box, whose value survives the postback
    ''' through view state. If the preview sets AbortTemplateLoad, the flag is cleared and no window
    ''' opens; otherwise a script block opens the report center popup.
    ''' </summary>
    Protected Sub invoicesBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles invoicesBtn.Click

        Dim customJS As String
        Invoice.gf_PreviewInvoice(invoicenoTxt.Text, False, "", False, False)
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
        Else
            customJS = "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", customJS)
        End If
    End Sub

    ''' <summary>
    ''' The project lookup must succeed before anything changes. Later invoices are adjusted first,
    ''' while this invoice's line items can still be read, and only then is the invoice deleted.
    ''' Because fnUpdateInvoiceLineItems rethrows, a failure there stops the handler before the
    ''' delete.
    ''' </summary>
    Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkDel.Click
        Dim strProjectID As String = ""
        Dim strInvoiceID As String = fp_GetInvoiceID()

        strProjectID = gf_ExecuteQueryScalar("SELECT project_id FROM invoice I WHERE invoice_id = '" & strInvoiceID & "'", CType(Session("cnGlobal"), SqlConnection))

        If strProjectID <> String.Empty Then
            fnUpdateInvoiceLineItems(strInvoiceID, strProjectID)
            If InvoiceDAL.gf_DeleteInvoice(strInvoiceID, strProjectID) = True Then
                ' sCaller decides how the opener is refreshed. INVLIST calls the opener's
                ' gf_ReloadMe with the deleted ID, CONTACT reloads the opener's current address,
                ' and any other caller sends the opener to ProjectInvoices.
                If Request.QueryString("sCaller") <> Nothing AndAlso Request.QueryString("sCaller") = "INVLIST" Then
                    ClientScript.RegisterStartupScript(Me.GetType, "ClosePage", "window.close(); parent.window.opener.gf_ReloadMe('" & Page.Request.QueryString("InvoiceID").ToString & "');", True)
                ElseIf Request.QueryString("sCaller") <> Nothing AndAlso Request.QueryString("sCaller") = "CONTACT" Then
                    ClientScript.RegisterStartupScript(Me.GetType, "ClosePage", "window.close(); parent.window.opener.document.location=parent.window.opener.document.location;", True)
                Else
                    ClientScript.RegisterStartupScript(Me.GetType, "ClosePage", "window.close(); parent.window.opener.document.location='../Billing/ProjectInvoices.aspx';", True)
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' PreRender runs after the load and click handlers, so every value they set is formatted as a
    ''' date or currency before rendering. The balance sums in Page_Load read the boxes before this
    ''' formatting.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        'Apply Date and Currency Formatting
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, Me.inviceDatetxt, Me.remitdateTxt)

        AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, Me.capfeeTxt, Me.nocapfeeTxt,
                        Me.reimbursableTxt, Me.reimbursablesmarkupTxt, Me.totaladjustmentTXt,
                        Me.intrestTxt, Me.taxamount1Txt, Me.taxamount2Txt, Me.invoiceamountTxt1,
                        Me.paidamountTxt, Me.balancedueTxt, Me.invoiceamountTxt, Me.previousbalanceTxt,
                        Me.paymentreceivedTxt, Me.paymentfromretainerTxt1, Me.creditpaymentTxt,
                        Me.refundamountTxt, Me.accountbalanceTxt, Me.paymenttoretainerTxt,
                        Me.paymentfromretainerTxt, Me.retainerrefundTxt, Me.retainerbalanceTXt)

    End Sub

    ''' <summary>
    ''' The target list page reads the found transactions from the stored result set, so the query
    ''' must run and be stored before the redirect script. The pid comes from the session.
    ''' </summary>
    Private Sub transactionBtn_Click(sender As Object, e As EventArgs) Handles transactionBtn.Click

        Dim strSQL As String
        Dim dt As DataTable
        Dim strWhere As String

        Dim transactionSql As String = "../ListForms/TransactionList.aspx?Page=Billing&requestFromSearch=true&requestFromInvoiceDetail=true&&PTList=true&Page=Billing&pid=" & Session("pid")
        ' The contact, return-page and invoice IDs are passed on only when all three are present.
        ' Each is escaped with JavaScriptStringEncode because the URL ends up inside a quoted
        ' JavaScript string.
        If Request.QueryString("Contact_id") IsNot Nothing AndAlso Request.QueryString("ReturnPage") IsNot Nothing AndAlso Request.QueryString("InvoiceID") IsNot Nothing Then
            transactionSql &= "&Contact_Id=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("Contact_id")) & "&ReturnPage=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("ReturnPage")) & "&InvoiceID=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("InvoiceID"))

        End If
        strSQL = TransactionListf.gs_SQL + " transaction_table " + TransactionListf.gs_JoinClaus + " WHERE "
        strWhere = "transaction_items.invoice_id = '" & fp_GetInvoiceID() & "'"
        strSQL &= strWhere
        dt = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        ' An empty result shows the "notransaction" prompt and leaves the window open. Otherwise
        ' the rows are stored under "transaction_table" for the list page, the opener's top frame
        ' is redirected and the popup closes.
        If dt IsNot Nothing AndAlso dt.Rows.Count = 0 Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "fp_IntializePrompt('notransaction');", True)
        Else
            SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", dt)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.opener.parent.parent.location='" & transactionSql & "'; window.close();", True)
        End If

    End Sub

    Private Sub slipsBtn_Click(sender As Object, e As EventArgs) Handles slipsBtn.Click

        'security permissions
        Dim sPerString As String = String.Empty
        ' The rights are checked in the same order as the Page_Load links: view_all first, then
        ' view_hours_all. The first missing right names the prompt text and ends the handler
        ' before any query runs.
        If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") Then
            sPerString = "View Time/Expenses (others)"
        Else
            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                sPerString = "View Hours (others)"
            End If
        End If
        If Not String.IsNullOrEmpty(sPerString) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "fp_IntializePrompt('TESec','" & sPerString & "');", True)
            Exit Sub
        End If


        Dim expense_amount As String
        expense_amount = "../TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true"
        Dim dt As New DataTable
        Dim strSQL As String

        'get all TE for this Invoice
        strSQL = TEList.gs_SQL + " time_expense " + TEList.gs_JoinSQL + " WHERE invoice_id = '" & fp_GetInvoiceID() & "'"
        dt = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        ' Here a Nothing table and an empty table are both treated as "no slips", so the prompt
        ' shows and nothing is stored.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "fp_IntializePrompt('noslips');", True)
            Exit Sub

        End If
        ' The rows are stored under "Time_Expense". TEList is opened with requestFromSearch so it
        ' can show these stored rows.
        SearchedResultSet.FillSearchedResultSet(Me, "Time_Expense", dt)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.opener.parent.parent.location='" & expense_amount & "'; window.close();", True)

    End Sub
    Private Sub projectnoLnk_Click(sender As Object, e As EventArgs) Handles projectnoLnk.Click

    End Sub

    Private Sub doneBtn_Click(sender As Object, e As EventArgs) Handles doneBtn.Click

        Dim strSql As String
        ' In VB, CInt(True) is -1 and CInt(False) is 0, so multiplying by -1 stores 1 for a ticked
        ' box and 0 for a cleared one. Both flags are written on every save, whatever their
        ' earlier values.
        strSql = "UPDATE invoice SET flag_fully_paid = " & CInt(fullypaidChk.Checked) * -1

        strSql = strSql & ", flag_accounting_export = " & CInt(exportedChk.Checked) * -1

        strSql = strSql & "WHERE invoice_id = '" & fp_GetInvoiceID() & "'"

        gf_ExecuteQuery(CType(Context.Session("cnGlobal"), SqlClient.SqlConnection), strSql)

        ' The page's client-side closeMe function is called once the flags are saved.
        ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>closeMe();</script>")

    End Sub

    Private Sub lnklist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnklist.Click
        Dim strSQL As String
        Dim dt As New DataTable
        Dim appStartupScript As String
        Dim listSql As String = "../ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true"


        ' A non-empty ReturnPage is passed on, escaped for use inside the JavaScript string of the
        ' redirect script.
        If Request.QueryString("ReturnPage") IsNot Nothing And Request.QueryString("ReturnPage") <> String.Empty Then

            If listSql.IndexOf("ReturnPage") = -1 Then
                listSql = listSql & "&ReturnPage=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("ReturnPage"))
            End If
        End If
        Dim CurrentPID As String = ""
        ' The list is scoped to the project that owns this invoice. If that lookup gives nothing,
        ' it falls back to the pid held in the session. & "" turns a Nothing result into an empty
        ' string, so the comparison below works.
        CurrentPID = gf_ExecuteQueryScalar("SELECT Project_Id  FROM Invoice where Invoice_id='" & fp_GetInvoiceID() & "'", CType(Context.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
        If CurrentPID <> "" Then
            strSQL = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.project_id = '" & CurrentPID & "'"
        Else
            strSQL = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.project_id = '" & Session("pid") & "'"
        End If

        If Request.QueryString("Contact_Id") IsNot Nothing Then
            If listSql.IndexOf("Contact_Id") = -1 Then
                listSql = listSql & "&Contact_Id=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("Contact_Id"))
            End If
        End If
        dt = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        ' The stored "invoice" result set feeds the list page. By default the opener's top frame
        ' is redirected. In HOST mode, an RQF of CONTACT redirects the opener's parent and an RQF
        ' of LIST redirects the opener itself.
        If dt IsNot Nothing Then
            appStartupScript = "javascript:window.opener.parent.parent.location='" & listSql & "'; window.close();"

            SearchedResultSet.FillSearchedResultSet(Me, "invoice", dt)

            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                If hdnRequestFrom.Value = "CONTACT" Then
                    appStartupScript = "javascript:window.opener.parent.location='" & listSql & "'; window.close();"
                ElseIf hdnRequestFrom.Value = "LIST" Then
                    appStartupScript = "javascript:window.opener.location='" & listSql & "'; window.close();"
                End If
            End If
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", appStartupScript, True)
        End If

    End Sub
    ''' <summary>
    ''' Known ReturnPage values pick a search URL whose requestFrom and cancel or SelTab parameters
    ''' lead back to that screen. Unknown values keep the plain billing search.
    ''' </summary>
    Private Sub A2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles A2.Click
        Dim searchSql As String = "../Search/BillingSearch.aspx?Page=Billing&requestFromSearch=true"
        If Request.QueryString("ReturnPage") IsNot Nothing And Request.QueryString("ReturnPage") <> String.Empty Then
            If Request.QueryString("ReturnPage") = "Project_Invoices" Then
                searchSql = "../Search/BillingSearch.aspx?Page=Billing&requestFrom=../Project/ProjectDetailView.aspx" &
                "&cancel=billingTab^^Invoices&headerPage=Project"
            ElseIf Request.QueryString("ReturnPage") = "Project_Options" Then
                searchSql = "../Search/BillingSearch.aspx?Page=Billing&requestFrom=../Project/ProjectDetailView.aspx" &
                    "&cancel=billingTab^^Options&headerPage=Project"
            ElseIf Request.QueryString("ReturnPage") = "Contact_Invoices" Then
                searchSql = "../Search/BillingSearch.aspx?Page=Billing&requestFrom=../Contact/ContactEdit.aspx" &
                    "&cancel=Contact_Invoice.aspx&headerPage=Contact"
            ElseIf Request.QueryString("ReturnPage") = "Billing_Outstanding" Then
                searchSql = "../Search/BillingSearch.aspx?Page=Billing&requestFrom=../Billing/Billing.aspx" &
                    "&SelTab=Outstanding&headerPage=Billing"
            ElseIf Request.QueryString("ReturnPage") = "Billing_History" Then
                searchSql = "../Search/BillingSearch.aspx?Page=Billing&requestFrom=../Billing/Billing.aspx" &
                    "&SelTab=History&headerPage=Billing"
            ElseIf Request.QueryString("ReturnPage") = "Billing_Drafts" Then
                searchSql = "../Search/BillingSearch.aspx?Page=Billing&requestFrom=../Billing/Billing.aspx" &
                    "&SelTab=Drafts&headerPage=Billing"
            End If
            ' None of the URLs built above contain "ReturnPage", so a non-empty ReturnPage is
            ' always appended. For example, Billing_History gives
            ' requestFrom=../Billing/Billing.aspx&SelTab=History&headerPage=Billing&ReturnPage=Billing_History.
            If searchSql.IndexOf("ReturnPage") = -1 Then
                searchSql = searchSql & "&ReturnPage=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("ReturnPage"))
            End If
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.opener.parent.parent.location='" & searchSql & "'; window.close();", True)
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        Dim strSQL As String
        Dim cmd As New SqlClient.SqlCommand

        Try

            ' The N'' prefix keeps the message and title as Unicode literals. The target ID comes
            ' from view state, which was set on the first load, because this runs on a postback.
            strSQL = "UPDATE invoice SET invoice_system_message = N'" & gf_CleanString(txtMsg.Text) & "', " &
                    "invoice_title = N'" & gf_CleanString(txtTitle.Text) & "'" &
                    " WHERE invoice_id = '" & ViewState("Invoice_id") & "'"
            cmd.Connection = CType(Session("cnGlobal"), SqlClient.SqlConnection)
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' A function to update the cumulative amounts in subsequent invoices of a
    ' non-zero dollar invoice when the amount is changed or deleted from an invoice
    ' the following parameters are needed;
    ' InvoiceID of the invoice which is modified/deleted 
    ' ProjectId
    ' Amount due for deleted cost code as negative
    Private Sub fnUpdateInvoiceLineItems(ByVal strInvoiceID As String, ByVal strProjectID As String)
        Dim strSqlCmd As String = ""
        Dim strUpdateInvoiceCmd As String = ""
        Dim intcount As Integer
        Dim dtCurrentInvoice As New DataTable
        Dim dtListOfInvoices As New DataTable
        Dim dsUpdateInvoice As DataSet
        Dim aoInvoiceLineItemAdapter As SqlClient.SqlDataAdapter
        Dim rwCurrentInvoice As DataRow
        Dim rwInvoiceLineItem As DataRow
        Dim i As Integer
        Try
            'Get the Costcodes of Invoice Being Updated
            dtCurrentInvoice = fnGetInvoiceLineItemDetails(strInvoiceID)
            ' Get All invoices for the project After the invoice which is modified
            strSqlCmd = "select invoice_id,create_date,invoice_date,alt_invoice_number from invoice " &
            "where project_id = '" & strProjectID & "' order by invoice_date,create_date ASC "
            dtListOfInvoices = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlClient.SqlConnection), strSqlCmd)
            intcount = dtListOfInvoices.Rows.Count
            Dim intCurrentInvoiceNumber As Integer
            ' If the ID is not found, the VB For loop leaves the counter at Rows.Count, so the
            ' next loop has no iterations. If it is found at index 1 of 4 rows, invoices 2 and 3
            ' are updated.
            For intCurrentInvoiceNumber = 0 To dtListOfInvoices.Rows.Count - 1
                If Convert.ToString(dtListOfInvoices.Rows(intCurrentInvoiceNumber).Item("invoice_id")) = strInvoiceID Then Exit For
            Next
            For i = intCurrentInvoiceNumber + 1 To dtListOfInvoices.Rows.Count - 1
                dsUpdateInvoice = New DataSet
                ' The ByRef argument returns the SELECT text. That text then becomes the adapter's
                ' select command, so the command builder can derive an UPDATE from the same column
                ' list.
                fnGetInvoiceLineItemDetails(Convert.ToString(dtListOfInvoices.Rows(i).Item("invoice_id")), strUpdateInvoiceCmd)
                aoInvoiceLineItemAdapter = New SqlClient.SqlDataAdapter(strUpdateInvoiceCmd, CType(Session("cnGlobal"), SqlClient.SqlConnection))
                aoInvoiceLineItemAdapter.Fill(dsUpdateInvoice)
                ' The command builder needs the key column invoice_lineitem_id in the SELECT.
                ' OverwriteChanges makes the generated UPDATE match rows on that key alone rather
                ' than on every original value.
                Dim aoCmdBuilder As New SqlClient.SqlCommandBuilder(aoInvoiceLineItemAdapter)
                aoCmdBuilder.ConflictOption = ConflictOption.OverwriteChanges
                For Each rwCurrentInvoice In dtCurrentInvoice.Rows
                    For Each rwInvoiceLineItem In dsUpdateInvoice.Tables(0).Rows
                        If Not IsDBNull(rwCurrentInvoice("project_phase_id")) AndAlso rwCurrentInvoice("project_phase_id").Equals(rwInvoiceLineItem("project_phase_id")) Then
                            rwInvoiceLineItem.BeginEdit()
                            ' Trace for a later line with cumulative invoiced 6000, budget 10000
                            ' and deleted amount 1000. Invoiced becomes 5000 and invoiced percent
                            ' 0.5. Bill percent is (5000 + 1000) / 10000 = 0.6, and remaining is
                            ' 10000 - (1000 + 5000) = 4000. The later lines use the value just
                            ' assigned.
                            rwInvoiceLineItem("clc_invoiced_fees_fixed") = rwInvoiceLineItem("clc_invoiced_fees_fixed") - rwCurrentInvoice("amount")
                            ' Both percentages are only recomputed when the budget is positive,
                            ' which avoids division by zero. With a zero budget the old
                            ' percentages stay.
                            If Decimal.Parse(rwInvoiceLineItem("clc_budget_fees_fixed")) > 0 Then
                                rwInvoiceLineItem("clc_invoiced_percent") = rwInvoiceLineItem("clc_invoiced_fees_fixed") / rwInvoiceLineItem("clc_budget_fees_fixed")
                                rwInvoiceLineItem("invoice_bill_percent") = (rwInvoiceLineItem("clc_invoiced_fees_fixed") + rwCurrentInvoice("amount")) / rwInvoiceLineItem("clc_budget_fees_fixed")
                            End If
                            rwInvoiceLineItem("clc_invoiced_fees_remaining") = rwInvoiceLineItem("clc_budget_fees_fixed") - (rwCurrentInvoice("amount") + rwInvoiceLineItem("clc_invoiced_fees_fixed"))
                            rwInvoiceLineItem.EndEdit()
                            ' Only the first line of the later invoice with a matching phase is
                            ' adjusted for each line of the deleted invoice.
                            Exit For
                        End If
                    Next
                Next
                ' Each later invoice's changed rows are written back in a separate Update call,
                ' before the next invoice is loaded.
                aoInvoiceLineItemAdapter.Update(dsUpdateInvoice)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' a function to fetch the invoice_lineItem details of an invoice
    Private Function fnGetInvoiceLineItemDetails(ByVal strInvoiceID As String, Optional ByRef sSql As String = "") As DataTable
        Dim dtCurrentInvoice As DataTable
        Dim strSqlcmd As String = ""
        Try
            ' In VB, comparing a String with Nothing is also true for an empty string. Such an ID,
            ' or any swallowed exception, makes the function return Nothing rather than a table.
            If strInvoiceID = Nothing Then
                Exit Function
            Else
                strSqlcmd = "select invoice_lineitem_id,project_phase_id,amount,clc_budget_fees_fixed,clc_actual_percent,clc_budget_percent,clc_invoiced_percent,clc_invoiced_fees_fixed,invoice_bill_percent,invoice_bill_fees,clc_invoiced_fees_remaining from invoice_lineitems where invoice_id = '" & strInvoiceID & "'"
                sSql = strSqlcmd
                dtCurrentInvoice = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), strSqlcmd)
            End If

        Catch ex As Exception
        End Try
        Return dtCurrentInvoice
    End Function

End Class

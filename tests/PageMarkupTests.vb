''' <summary>
''' Jobs of 001's pages whose row handlers, scripts, frames and choices rest on what their markup
''' holds: the project General, Performance and Slips tabs, the contact Log, Documents and
''' Transactions tabs, the budgets tab, the users' pages, the billing lists' List buttons, the
''' payment window's frames, the system value lists and the result lists' Find links. Run as Admin
''' on rows each test puts in the database as test data.
''' </summary>
Public Class PageMarkupTests

    ''' <summary>
    ''' This user id is put on slips, members and created_by_id, and sent in the slips filter query.
    ''' The asserts compare page text with this exact lowercase string, which matches how
    ''' Guid.ToString writes the id.
    ''' </summary>
    Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    ''' <summary>A client and an active project of it; returns the project id.</summary>
    Private Shared Function NewProject(number As String) As Guid
        Dim projectId = Guid.NewGuid()
        ' The project is billable and has its own client contact, "Client " & number.
        Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id, flag_billable, project_type_display) " &
             "VALUES (@p0, @p1, @p2, @p3, 'Active', 1, 1, 'Billable')", projectId, number, "Project " & number, NewContact("Client " & number))
        Return projectId
    End Function

    ''' <summary>Adds a user through the users frame (its contact comes with it); returns its user_id.</summary>
    Private Shared Function NewUser(name As String, logon As String) As Guid
        Dim user As New WebUser()
        user.LogIn()
        ' The users frame is loaded only after its parent preferences page, in the order a browser
        ' would load them.
        user.Get("/Preference/Preference.aspx")
        user.Get("/Preference/UsersDetails.aspx")
        ' The new user's name, "XX", logon and password are packed into one field, separated by
        ' "^". For example, name Comm1 and logon cm1 give "Comm1^XX^cm1^pw".
        user.Post(Fields("hdnUserDetails", name & "^XX^" & logon & "^pw"), button:="btnDone")
        ' The user is found again by logon, which the caller makes unique.
        Return CType(Exec("SELECT user_id FROM user_table WHERE user_logon = @p0", logon), Guid)
    End Function

    ''' <summary>Opens a users frame with the named user's row selected, as a click on the row does.</summary>
    Private Shared Function OnUserRow(page As String, name As String) As WebUser
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Preference/Preference.aspx")
        user.Get(page)
        ' The tempered pattern lets no "</tr>" come before the name. The match therefore stays
        ' inside the single row that holds it.
        Dim row = Regex.Match(user.Html, "<tr((?!</tr>).)*" & Regex.Escape(name) & ".*?</tr>", RegexOptions.Singleline).Value
        ' Quotes in the row's onclick are HTML-encoded as &#39;, so the postback target is read
        ' between those entities. Posting it selects the row.
        user.Post(Fields("__EVENTTARGET", Find(row, "__doPostBack\(&#39;([^&]*)&#39;")))
        Return user
    End Function

    ''' <summary>The name prefix (grid$ctlNN) of the grid row holding the control.</summary>
    Private Shared Function RowOf(html As String, grid As String, control As String) As String
        ' The grid names controls as grid$ctlNN$control. This returns the prefix of the first row
        ' holding the control, such as GrdProjectPhase$ctl02.
        Return Find(html, "name=""(" & grid & "\$ctl\d+)\$" & control & """")
    End Function

    ''' <summary>The postback target of the grid's link with the given text.</summary>
    Private Shared Function LinkOf(html As String, grid As String, text As String) As String
        ' Only a link whose text is exactly the given text, and whose postback argument is empty,
        ' matches.
        Return Find(html, "__doPostBack\(&#39;(" & grid & "\$[^&]*)&#39;,&#39;&#39;\)"">" & text & "<")
    End Function

    <Fact>
    Public Sub GeneralTabWithAContactShowsEveryMilestoneAndSavesMiscOnce()
        Dim number = Unique("MG")
        Dim id = NewProject(number)
        ' A project contact in the Engineer role must appear on the General tab.
        Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, contact_role, is_active, is_default, sort_order, ol_client_id) VALUES (@p0, @p1, @p2, 'Engineer', 1, 0, 1, 1)",
             Guid.NewGuid(), id, NewContact("Engineer " & number))
        For Each name In {"Permit", "Handover"}
            Exec("INSERT INTO event (project_id, name, clc_eventstatus, event_type_id, event_date, ol_client_id) VALUES (@p0, @p1, 'Pending', '00000001-0000-0000-0000-000000000000', '2026-05-01', 1)", id, name & " " & number)
        Next
        ' One misc row already exists, so the save below must update it.
        Exec("INSERT INTO project_misc (project_misc_id, project_id, description_short) VALUES (@p0, @p1, 'Existing text')", Guid.NewGuid(), id)
        Dim user = OpenProject(id)

        user.Get("/Project/ProjectGeneral.aspx")
        Assert.Contains("Engineer " & number, user.Html)
        Assert.Contains("Permit " & number, user.Html)
        Assert.Contains("Handover " & number, user.Html)
        Assert.Contains("value=""Existing text""", user.Html)

        ' The image button is posted together with the changed short description.
        user.Post(Fields("txtDiscShort", "Changed text"), imageButton:="imgbtnSaveData")
        ' The count stays at 1, which shows the save updated the existing row instead of adding a
        ' second one.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM project_misc WHERE project_id=@p0", id)))
        Assert.Equal("Changed text", Exec("SELECT description_short FROM project_misc WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub GeneralTabSavesACustomFieldThroughItsGrid()
        Dim id = NewProject(Unique("MC"))
        Dim field = Guid.NewGuid()
        ' A custom field is defined in the preferences, and the project gets a value of "A1" for
        ' it.
        Exec("INSERT INTO pref_project_custom_field (pref_project_custom_field_id, field_name, ol_client_id) VALUES (@p0, @p1, 1)", field, Unique("Zone"))
        Exec("INSERT INTO project_custom_field (project_id, pref_project_custom_field_id, field_value, ol_client_id) VALUES (@p0, @p1, 'A1', 1)", id, field)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")

        Dim row = RowOf(user.Html, "GridCustomfield", "txtfieldvalue")
        ' The Update link of the row is posted together with that row's text box, carrying the new
        ' value.
        user.Post(Fields("__EVENTTARGET", LinkOf(user.Html, "GridCustomfield", "Update"), row & "$txtfieldvalue", "B2"))

        Assert.Equal("B2", Exec("SELECT field_value FROM project_custom_field WHERE project_id=@p0", id))
        ' The page shows the saved value again after the update.
        Assert.Contains("value=""B2""", user.Html)
    End Sub

    <Fact>
    Public Sub PerformanceTabShowsCashAgainAfterAccrued()
        Dim id = NewProject(Unique("MP"))
        ' The invoice is 1000 with no tax. The slip costs 50 × 4 hours = 200.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_amount, tax_amount1, tax_amount2) VALUES (@p0, @p1, 1000, 0, 0)", Guid.NewGuid(), id)
        Exec("INSERT INTO time_expense (time_expense_id, project_id, cost_rate, hours, completion_image, slip_type_id) VALUES (@p0, @p1, 50, 4, 'Complete', 1)", Guid.NewGuid(), id)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectPerformance.aspx")
        ' The lambda reads user.Html on each call, so it sees the page after each post. The
        ' pattern needs the value attribute before the name attribute.
        Dim profit = Function() Find(user.Html, "value=""([^""]*)"" name=""txtTotalAccuredProfit""")

        user.Post(Fields("viewType", "radioAccured"))
        ' The accrued profit matches 1000 − 200 = 800.
        Assert.Equal("$800.00", profit())
        user.Post(Fields("viewType", "radioCash"))
        ' With nothing paid on the invoice, the cash figure matches 0 − 200 = −200. The page shows
        ' it in parentheses.
        Assert.Equal("($200.00)", profit())
    End Sub

    <Fact>
    Public Sub PerformanceTabListsAJobCodeWithOnlyAnExpenseSlip()
        Dim id = NewProject(Unique("MJ"))
        Dim jobCode = Guid.NewGuid()
        Exec("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, flag_cap, ol_client_id, sort_order) VALUES (@p0, @p1, 'Printing', 0, 1, 1)", jobCode, id)
        ' This slip has type 2, 0 hours and a total of 50, so the job code has an expense and no
        ' time.
        Exec("INSERT INTO time_expense (time_expense_id, project_id, job_code_id, hours, total, slip_type_id, completion_image, ol_client_id) VALUES (@p0, @p1, @p2, 0, 50, 2, 'Complete', 1)", Guid.NewGuid(), id, jobCode)
        Dim user = OpenProject(id)

        user.Get("/Project/ProjectPerformance.aspx")

        ' Only the additional-services table is searched, so a match elsewhere on the page does
        ' not count.
        Assert.Contains("Printing", Regex.Match(user.Html, "id=""gridAdditionalServices"".*?</table>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub SlipsTabListsEverySlipOfAnEmployeeWithTheirTotals()
        Dim id = NewProject(Unique("MS"))
        For i = 1 To 3
            ' Slip i has i hours and a total of i × 100, dated on day i of March.
            Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, hours, total, slip_type_id, completion_image, description, slip_date, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, 1, 'Complete', @p5, @p6, 1)",
                 Guid.NewGuid(), id, New Guid(AdminId), i, i * 100, "Slip " & i, New Date(2026, 3, i))
        Next
        Dim user = OpenProject(id)

        ' uid and stype=T filter the list to this user's time slips.
        user.Get("/Project/ProjectSlipsFilters.aspx?uid=" & AdminId & "&stype=T")

        For i = 1 To 3
            Assert.Contains("Slip " & i, user.Html)
        Next
        ' The hours label is the sum 1 + 2 + 3 = 6.
        Assert.Equal("6", Find(user.Html, "id=""lblTEHrs"">([^<]*)<"))
        ' The text is matched exactly as the page writes it, including "Slips(s)".
        Assert.Equal("Total Time Slips(s): 3", Find(user.Html, "id=""lblTESlips"">([^<]*)<"))
    End Sub

    <Fact>
    Public Sub SlipsTabChoosesAnEmployeeForTheSlipList()
        Dim id = NewProject(Unique("ME"))
        ' Membership puts the user into the employee grid, where the link below is found.
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 1, 1)", Guid.NewGuid(), id, New Guid(AdminId))
        Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, hours, total, slip_type_id, completion_image, ol_client_id) VALUES (@p0, @p1, @p2, 2, 200, 1, 'Complete', 1)", Guid.NewGuid(), id, New Guid(AdminId))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectSlips.aspx")

        ' Clicking the employee's name link selects that user for the slip list.
        user.Post(Fields("__EVENTTARGET", Find(user.Html, "__doPostBack\(&#39;(gridEmployee\$ctl\d+\$userName)&#39;")))

        ' The hidden user id is read from its own input tag and must carry the selected user's id.
        Assert.Contains("value=""" & AdminId & """", Find(user.Html, "(<input[^>]*id=""hdnuserid""[^>]*>)"))
        ' The answer calls the script that reloads the lower grid with the chosen user's slips.
        Assert.Contains("RefreshbottomGrid()", user.Html)
    End Sub

    <Fact>
    Public Sub ContactLogListsTheContactsDrawingSubmittalAndRfi()
        Dim number = Unique("ML")
        Dim contact = NewContact("Log " & number)
        ' Status "Issued" is looked up in value list 14. All three items share it.
        Dim status = Exec("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 14 AND description = 'Issued'"), drawing = Guid.NewGuid(), submittal = Guid.NewGuid(), rfi = Guid.NewGuid()
        Exec("INSERT INTO drawing (drawing_id, drawing_nr, title, status_id, date_issued, created_by_id, ol_client_id) VALUES (@p0, @p1, 'Ground floor', @p2, '2026-03-01', @p3, 1)", drawing, "D-" & number, status, New Guid(AdminId))
        ' Each of the drawing, the submittal and the RFI is tied to the contact through its own
        ' join table.
        Exec("INSERT INTO drawing_contact (drawing_contact_id, contact_id, drawing_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), contact, drawing)
        Exec("INSERT INTO submittal (submittal_id, submittal_nr, status_id, status_date, created_by_id, ol_client_id) VALUES (@p0, @p1, @p2, '2026-03-01', @p3, 1)", submittal, "S-" & number, status, New Guid(AdminId))
        Exec("INSERT INTO submittal_contact (submittal_contact_id, contact_id, submittal_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), contact, submittal)
        ' The submittal and the RFI each get an event row dated with it.
        Exec("INSERT INTO event (name, submittal_id, event_date, ol_client_id) VALUES ('Submittal', @p0, '2026-03-01', 1)", submittal)
        Exec("INSERT INTO rfi (rfi_id, rfi_number, status_id, clc_due_date, created_by_id, description, ol_client_id) VALUES (@p0, @p1, @p2, '2026-03-10', @p3, 'Door width?', 1)", rfi, "R-" & number, status, New Guid(AdminId))
        Exec("INSERT INTO rfi_contact (rfi_contact_id, contact_id, rfi_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), contact, rfi)
        Exec("INSERT INTO event (name, rfi_id, event_date, ol_client_id) VALUES ('RFI', @p0, '2026-03-01', 1)", rfi)
        Dim user = OpenContact(contact)

        user.Get("/Contact/Contact_Log.aspx")

        Assert.Contains("D-" & number, user.Html)
        Assert.Contains("S-" & number, user.Html)
        Assert.Contains("R-" & number, user.Html)
    End Sub

    <Fact>
    Public Sub ContactDocumentsTabListsTheContactsDocument()
        Dim number = Unique("MD")
        Dim contact = NewContact("Docs " & number), document = Guid.NewGuid()
        Exec("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_date, created_by_id, ol_client_id, document_status) VALUES (@p0, @p1, '/tmp/plan.pdf', 'Document', '2026-03-01', @p2, 1, 'Active')",
             document, "Plan " & number, New Guid(AdminId))
        ' The document reaches the contact only through document_contact.
        Exec("INSERT INTO document_contact (document_contact_id, contact_id, document_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), contact, document)
        Dim user = OpenContact(contact)

        user.Get("/Contact/contact_documents.aspx")

        Assert.Contains("Plan " & number, user.Html)
    End Sub

    <Fact>
    Public Sub ContactTransactionsTabListsThePaymentAndItsTotal()
        Dim number = Unique("MT")
        Dim project = NewProject(number), contact = NewContact("Payer " & number), trans = Guid.NewGuid()
        ' One transaction is flagged as a payment of 500. Its single item carries the notes the
        ' tab must show.
        Exec("INSERT INTO transaction_table (trans_id, trans_no, contact_id, project_id, transaction_date, amount, flag_payment, ol_client_id) VALUES (@p0, 77, @p1, @p2, '2026-03-02', 500, 1, 1)", trans, contact, project)
        Exec("INSERT INTO transaction_items (transaction_item_id, trans_id, trans_type, amount, project_id, contact_id, ol_client_id, notes) VALUES (@p0, @p1, 'Payment', 500, @p2, @p3, 1, @p4)",
             Guid.NewGuid(), trans, project, contact, "Cheque " & number)
        Dim user = OpenContact(contact)

        user.Get("/Contact/Contact_Transaction.aspx")

        Assert.Contains("Cheque " & number, user.Html)
        ' The payment total is shown formatted as currency in txtPayment.
        Assert.Contains("value=""$500.00"" name=""txtPayment""", user.Html)
    End Sub

    <Fact>
    Public Sub BudgetsTabSavesPhasesKeepingWhatWasNotChanged()
        Dim id = NewProject(Unique("MB")), phase = Guid.NewGuid()
        ' The billing row gives the project an invoice method for the budgets tab.
        Exec("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method) VALUES (@p0, @p1, 1, 'Hourly Rate')", Guid.NewGuid(), id)
        ' The phase starts with 40 budget hours and a fixed fee of 5000.
        Exec("INSERT INTO project_phase (project_phase_id, project_id, ol_client_id, phase_name, flag_hourly_fee, flag_active, budget_hours, budget_fees_fixed, sort_order, node_has_children) VALUES (@p0, @p1, 1, 'Design', 0, 1, 40, 5000, 1, 0)", phase, id)
        Dim user = OpenProject(id)
        ' The billing page is loaded before its budgets tab, as the browser does.
        user.Get("/Billing/ProjectBilling.aspx")
        user.Get("/Billing/ProjectBugdets.aspx")

        Dim row = RowOf(user.Html, "GrdProjectPhase", "hiddenbugdethours")
        ' Only the hours and the two checkboxes are posted, and the fee field is not sent. A
        ' checkbox posted as "on" counts as checked.
        user.Post(Fields("__EVENTTARGET", "lnksavephase", row & "$hiddenbugdethours", "60", row & "$chkflag_active", "on", row & "$chkflaghourlycap", "on"))

        Assert.Equal(60.0, CDbl(Exec("SELECT budget_hours FROM project_phase WHERE project_phase_id=@p0", phase)))
        ' The fee that was not sent keeps its 5000.
        Assert.Equal(5000.0, CDbl(Exec("SELECT budget_fees_fixed FROM project_phase WHERE project_phase_id=@p0", phase)))
        ' The checked hourly-cap box is stored as 1.
        Assert.Equal(1, CInt(Exec("SELECT flag_hourly_cap FROM project_phase WHERE project_phase_id=@p0", phase)))
    End Sub

    <Fact>
    Public Sub UsersDetailsSavesTheCommunicationOfAUser()
        Dim name = Unique("Comm")
        ' The user's contact is made along with the user. Its id leads to the user's addresses.
        Dim contact = CType(Exec("SELECT contact_id FROM user_table WHERE user_id=@p0", NewUser(name, Unique("cm"))), Guid)
        ' The communication is put on the contact's Work tab.
        Dim address = Exec("SELECT address_id FROM address WHERE contact_id=@p0 AND tab_name='Work'", contact), communication = Guid.NewGuid()
        Exec("INSERT INTO communications (communication_id, communication_type_id, contact_id, address_id, description, extension, ol_client_id, system_type_id) VALUES (@p0, '00000002-0000-0000-0000-000000000000', @p1, @p2, '555-1234', '12', 1, 1)",
             communication, contact, address)
        Dim user = OnUserRow("/Preference/UsersDetails.aspx", name)
        Assert.Contains("value=""555-1234""", user.Html)

        ' The description box is found by its current value, so the post edits exactly the row
        ' seeded above.
        user.Post(Fields(Find(user.Html, "value=""555-1234"" name=""(gridContactCommunication\$ctl\d+\$txtDescription)"""), "555-9999", "__EVENTTARGET", "cmdSave"))

        Assert.Equal("555-9999", Exec("SELECT description FROM communications WHERE communication_id=@p0", communication))
        Assert.Contains("Details saved successfully.", user.Html)
    End Sub

    <Fact>
    Public Sub HrLogonPanelKeepsTheTypedPasswordOffThePage()
        Dim name = Unique("Pwd"), logon = Unique("pw")
        NewUser(name, logon)
        Dim user = OnUserRow("/Preference/UsersHR.aspx", name)
        ' The security group is taken as the first option of the panel's list.
        Dim groups = Regex.Match(user.Html, "<select name=""ddSecurityGroupPnl"".*?</select>", RegexOptions.Singleline).Value

        user.Post(Fields("txtLogonPnl", logon, "txtPasswordPnl", "Secret-77", "ddSecurityGroupPnl", Find(groups, "value=""([^""]*)""")), button:="btnOKPnl")

        ' The password is stored as typed.
        Assert.Equal("Secret-77", Exec("SELECT user_password FROM user_table WHERE user_logon=@p0", logon))
        ' The page that comes back must not echo the password anywhere.
        Assert.DoesNotContain("Secret-77", user.Html)
    End Sub

    <Fact>
    Public Sub StatesListKeepsItsValuesApartFromTheSubmittalTypes()
        Dim value = Unique("State")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Preference/Preference.aspx")
        user.Get("/Preference/DefaultSystem.aspx")
        Dim states = Find(user.Html, "value=""([^""]*)"">States<")
        ' Selecting the list is a postback on DropDownList1 itself, which loads that list into the
        ' grid.
        user.Post(Fields("DropDownList1", states, "__EVENTTARGET", "DropDownList1"))
        Try
            user.Post(Fields("DropDownList1", states), imageButton:="btnAddRecord")
            ' The new empty row is the text input whose id is followed directly by onchange. Its
            ' name prefix is kept for the fields of the save.
            Dim row = Find(user.Html, "<input type=""text"" name=""(gridDefault\$ctl\d+\$)txtDescription"" id=""[^""]*"" onchange")
            ' hdnRowChanged is set as the page's script sets it when a row is edited.
            user.Post(Fields("DropDownList1", states, row & "txtDescription", value, row & "hdnRowChanged", "RowChanged", "__EVENTTARGET", "lnkSave"))

            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM value_lists_values WHERE description=@p0", value)))
            ' The value must not land in list 12, which the test treats as the submittal types.
            Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM value_lists_values WHERE description=@p0 AND vl_id=12", value)))
        Finally
            ' Removes the added value and any blank rows left in the States list, whether or not
            ' the asserts passed.
            Exec("DELETE FROM value_lists_values WHERE vl_id=@p0 AND (description=@p1 OR description='' OR description IS NULL)", CInt(states), value)
        End Try
    End Sub

    <Fact>
    Public Sub ListButtonsOpenTheResultListsAndTheInvoiceSaysItHasNoPayments()
        Dim id = NewProject(Unique("MI")), invoice = Guid.NewGuid()
        ' The invoice is fully paid (100 paid, 0 remaining) and has no transaction rows.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_number, invoice_amount, invoice_remaining, invoice_paid, flag_draft, invoice_date, remit_date, cap_amount, interest, tax_amount1, tax_amount2, previous_balance, retainer_payment_from, ol_client_id) " &
             "VALUES (@p0, @p1, @p2, 100, 0, 100, 0, '2026-03-01', '2026-04-01', 0, 0, 0, 0, 0, 0, 1)", invoice, id, Unique("I"))
        Dim user = OpenProject(id)
        user.Get("/Billing/ProjectBilling.aspx")
        ' Each entry is page|control|list: the page to load, the List control to click, and the
        ' result list it should open. The invoice detail's control is lowercase lnklist.
        For Each page In {"Billing/Billing_Drafts.aspx|lnkList|InvoiceList", "Billing/Billing_Outstanding.aspx|lnkList|InvoiceList", "Billing/ProjectInvoices.aspx|lnkList|InvoiceList",
                          "Billing/ProjectTransaction.aspx|lnkcmd_mylist|TransactionList", "Billing/InvoiceDetail.aspx?InvoiceID=" & invoice.ToString() & "|lnklist|InvoiceList"}
            Dim part = page.Split("|"c)
            user.Get("/" & part(0))
            user.Post(Fields("__EVENTTARGET", part(1)))
            ' The post answers with a script that sets location to the list page under ListForms.
            ' Spaces around "=" are optional in the pattern.
            Assert.Matches("location ?= ?'\.\./ListForms/" & part(2) & "\.aspx\?", user.Html)
        Next

        user.Get("/Billing/InvoiceDetail.aspx?InvoiceID=" & invoice.ToString())
        ' No fields are posted, only the button. With no transactions on the invoice, the page
        ' prompts "notransaction".
        user.Post(Fields(), button:="transactionBtn")
        Assert.Contains("fp_IntializePrompt('notransaction');", user.Html)
    End Sub

    <Fact>
    Public Sub PaymentIsAllocatedToAnInvoiceThroughThePaymentWindowsFrame()
        Dim id = NewProject(Unique("MA")), invoice = Guid.NewGuid()
        ' The invoice is finalized, with 300 owed and nothing paid.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_number, invoice_amount, invoice_remaining, invoice_paid, flag_draft, flag_finalized, invoice_date, create_date, ol_client_id) " &
             "VALUES (@p0, @p1, @p2, 300, 300, 0, 0, 1, '2026-03-01', '2026-03-01', 1)", invoice, id, Unique("I"))
        Dim user = OpenProject(id)
        Dim window = user.Get("/Billing/TransactionDetail.aspx?ProjectID=" & id.ToString() & "&TransID=New")
        ' The window's URL and markup are kept, because the frame request below replaces both on
        ' the user.
        Dim windowUrl = user.Url

        user.Get("/Billing/" & Find(window, "<iframe[^>]*src=""(TransactionDetailInvoiceList\.aspx)"""))
        ' The frame applies 300 to row 0 of the project invoice grid as a payment, leaving 0 to
        ' apply.
        user.Post(Fields("_transAmount", "300", "_transAmountApply", "300", "_transAmountRemaing", "0", "_transType", "paymentRdo",
                         "_transDate", "03/05/2026", "gridname", "projectinvoiceGrd", "rowid", "0"), button:="btnapplyamount")
        user.Url = windowUrl
        ' Restoring the window's URL and markup makes the done button post to the window's form,
        ' not the frame's.
        user.Html = window
        user.Post(Fields("amountTxt", "300", "transType", "paymentRdo", "transDate", "03/05/2026"), button:="donBtn")

        Assert.Equal(300.0, CDbl(Exec("SELECT invoice_paid FROM invoice WHERE invoice_id=@p0", invoice)))
        Assert.Equal(0.0, CDbl(Exec("SELECT invoice_remaining FROM invoice WHERE invoice_id=@p0", invoice)))
        ' The allocation is recorded as a Payment item on the invoice.
        Assert.Equal("Payment", Exec("SELECT trans_type FROM transaction_items WHERE invoice_id=@p0", invoice))
    End Sub

    <Fact>
    Public Sub ResultListsFindLinksOpenTheirSearchPages()
        Dim user As New WebUser()
        user.LogIn()
        For Each list In {"NotesList|notesListFindLink|notesListReFindLink|NotesSearch", "DrawingList|drawingListFindLink|drawingListReFindLink|DrawingSearch",
                          "SubmittalsList|submittalsListFindLink|submittalsListReFindLink|SubmittalsSearch"}
            Dim part = list.Split("|"c)
            ' The query string page=Project opens each list in the project context.
            Dim page = user.Get("/ListForms/" & part(0) & ".aspx?page=Project")
            For Each link In {part(1), part(2)}
                ' The href is HTML-decoded so "&amp;" in its query string becomes "&" before the
                ' address is loaded.
                Dim href = System.Net.WebUtility.HtmlDecode(Find(page, "id=""" & link & """ href=""\.\./([^""]*)"""))
                ' Both the Find and the re-find link of a list must lead to that list's own search
                ' page.
                Assert.StartsWith("Search/" & part(3) & ".aspx", href)
                user.Get("/" & href)
                Assert.Contains("<form", user.Html)
                ' A page that renders with an application exception still has a form, so both
                ' checks are needed.
                Assert.DoesNotContain("Application Exception", user.Html)
            Next
        Next
    End Sub

End Class

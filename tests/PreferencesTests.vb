Imports System.Net

''' <summary>
''' 001's preference frames (Preference/*.aspx), reached from the preferences container
''' Preference/Preference.aspx: system value lists and formats, billing defaults and expense
''' account codes, security workgroups, and users with their HR data and privileges.
''' </summary>
Public Class PreferencesTests

    Private Shared ReadOnly PhoneFormats As String = "21"
    Private Shared ReadOnly SystemCategory As String = "00000001-0000-0000-0000-000000000000"

    <Fact>
    Public Sub AddsAValueToASystemList()
        ' The "(15) " prefix and the random suffix make the description distinct on every run, so
        ' the Contains check and the count of 1 can only match the row this test saved.
        Dim value = "(15) " & Unique()
        Dim user = Admin()
        user.Get("/Preference/DefaultSystem.aspx")
        ' The frame is loaded first so this post goes back to it. Posting the add image button
        ' with the list still chosen puts a blank row into the grid of that list.
        user.Post(New Dictionary(Of String, String) From {{"DropDownList1", PhoneFormats}}, imageButton:="btnAddRecord")
        ' The new row's description box is the only one with no value attribute. Dropping the
        ' control id from its name leaves the row's naming prefix, such as "…$ctl05$", which is
        ' then put in front of each field of that row.
        Dim row = EmptyTextBox(user.Html, "txtDescription").Replace("txtDescription", "")
        Try
            ' hdnRowChanged marks the new row as edited, so the save picks it up. lnkSave as the
            ' event target is what triggers the save. The list must be posted again, or the grid
            ' would not be for list 21.
            user.Post(New Dictionary(Of String, String) From {{"DropDownList1", PhoneFormats}, {row & "txtDescription", value}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains(value, user.Html)
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM value_lists_values WHERE vl_id = 21 AND description = @p0", value)))
        Finally
            ' Besides the test's own value, this also removes blank rows of list 21, so a row
            ' added by the add step but left without a description does not stay behind.
            Exec("DELETE FROM value_lists_values WHERE vl_id = 21 AND (description = @p0 OR description = '' OR description IS NULL)", value)
        End Try
    End Sub

    <Fact>
    Public Sub DateFormatIsAppliedOnTheUsersHRPage()
        Dim name = "HR " & Unique()
        ' NewUser returns user_id as a string. It is passed straight as @p0 to match
        ' user_hr.user_id.
        Dim id = NewUser(name, "hr" & Unique(), "pw")
        ' Day 4 and month 3 differ, so the two formats give strings that can be told apart:
        ' dd/MM/yyyy shows "04/03/2025" and MM/dd/yyyy shows "03/04/2025".
        Exec("UPDATE user_hr SET start_date = '2025-03-04' WHERE user_id = @p0", id)
        Try
            Dim user = Admin()
            ' SaveDateFormat already asserts the stored format. StartDateOf then reloads the HR
            ' frame, so the date is formatted again under the new setting.
            SaveDateFormat(user, "dd/MM/yyyy")
            Assert.Equal("04/03/2025", StartDateOf(user, name))

            SaveDateFormat(user, "MM/dd/yyyy")
            Assert.Equal("03/04/2025", StartDateOf(user, name))
        Finally
            ' Puts date_format back to MM/dd/yyyy on every preferences_locale row, since this
            ' statement has no WHERE clause.
            Exec("UPDATE preferences_locale SET date_format = 'MM/dd/yyyy'")
        End Try
    End Sub

    <Fact>
    Public Sub SavesBillingDefaults()
        ' The current invoice number is kept so the finally block can write it back.
        Dim before = Exec("SELECT invoice_number FROM invoice_defaults WHERE ol_client_id = 1")
        ' Random.Next(1, 8999) returns 1 to 8998, so the number is always four digits, from 1001
        ' to 9998.
        Dim number = CStr(1000 + New Random().Next(1, 8999))
        Dim user = Admin()
        user.Get("/Preference/BillingDefaults.aspx")
        ' Takes the value of the first option whose shown text is exactly "30". That value is
        ' posted as the payment terms and later compared, as text, to payment_terms_days.
        Dim terms = Regex.Match(user.Html, "value=""([^""]*)"">30<").Groups(1).Value
        Try
            ' optShowProjectBalance is posted with its own name as its value, as a radio button
            ' whose group and value share one name. ddExpenseMarkup and ddBillingPeriod are posted
            ' so the save has every field of the form.
            user.Post(New Dictionary(Of String, String) From {{"txtInvNo", number}, {"ddPaymentTerms", terms}, {"ddExpenseMarkup", "1"}, {"ddBillingPeriod", "Monthly"}, {"optShowProjectBalance", "optShowProjectBalance"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains("value=""" & number & """", user.Html)
            Assert.Equal(number, Exec("SELECT invoice_number FROM invoice_defaults WHERE ol_client_id = 1"))
            Assert.Equal(terms, Exec("SELECT payment_terms_days FROM invoice_defaults WHERE ol_client_id = 1").ToString)
        Finally
            ' Restores the invoice number. The other columns the form writes are set to NULL, not
            ' to values read before the test.
            Exec("UPDATE invoice_defaults SET invoice_number = @p0, payment_terms_days = NULL, expense_markup_use_percent = NULL, billing_period_timespan = NULL, expense_markup = NULL, timer_round_to_minutes = NULL, billing_eff_target_prcnt = NULL, pref_invoice_output = NULL WHERE ol_client_id = 1", before)
        End Try
    End Sub

    <Fact>
    Public Sub AddsAndEditsAnExpenseAccountCode()
        Dim name = "Mileage " & Unique()
        Dim user = Admin()
        user.Get("/Preference/BillingAccounting.aspx")
        ' An empty post of the add button adds one blank account row to the grid.
        user.Post(New Dictionary(Of String, String), imageButton:="btnAddRecord")
        Dim row = EmptyTextBox(user.Html, "txtname").Replace("txtname", "")
        Try
            ' The price of 0.65 and quantity of 10 fill the new row. chkEmpReimb posted as "on" is
            ' how a ticked box arrives.
            user.Post(New Dictionary(Of String, String) From {{row & "txtname", name}, {row & "txtPrice", "0.65"}, {row & "txtQuantity", "10"}, {row & "chkEmpReimb", "on"}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains(name, user.Html)
            ' The assert expects "10|1|expense": quantity 10, emp_reimbursable 1 from the ticked
            ' box, and account_type 'expense' set by the page. In SQL Server, '+' with any NULL
            ' part yields NULL, so a missing column fails the assert.
            Assert.Equal("10|1|expense", Exec("SELECT CAST(default_quantity AS varchar(10)) + '|' + CAST(emp_reimbursable AS varchar(10)) + '|' + account_type FROM account_code WHERE name = @p0", name))
        Finally
            ' Also removes expense codes with an empty name, such as a blank row stored by the add
            ' step.
            Exec("DELETE FROM account_code WHERE account_type = 'expense' AND (name = @p0 OR name = '')", name)
        End Try
    End Sub

    <Fact>
    Public Sub EachExpenseAccountKeepsItsOwnPrice()
        Dim names = {"Fare " & Unique(), "Toll " & Unique()}
        For Each name In names
            ' Both codes are inserted directly with default_amount 0.65, so the test starts from a
            ' known price on each row.
            Exec("INSERT INTO account_code (account_code_id, name, account_type, ol_client_id, default_amount, default_quantity, cost_rate) VALUES (@p0, @p1, 'expense', 1, 0.65, 1, 0)", Guid.NewGuid(), name)
        Next
        Dim user = Admin()
        user.Get("/Preference/BillingAccounting.aspx")
        Try
            ' both rows changed: the first one's price raised, the second one's cleared
            Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkSave"}}
            ' The first account's price goes from 0.65 to 2.50 and the second's box is posted
            ' empty. Each row's prefix is looked up by its name in gridExpense.
            For Each account In {(names(0), "2.50"), (names(1), "")}
                Dim row = RowPrefix(user.Html, "gridExpense", account.Item1)
                fields(row & "txtname") = account.Item1
                fields(row & "txtPrice") = account.Item2
                fields(row & "txtQuantity") = "1"
                fields(row & "hdnRowChanged") = "RowChanged"
            Next
            ' Both rows go in one save, so the asserts show whether each row's price is taken from
            ' its own row.
            user.Post(fields)

            Assert.Equal(2.5, CDbl(Exec("SELECT default_amount FROM account_code WHERE name = @p0", names(0))))
            ' The cleared box leaves the stored 0.65 as it was. It neither writes blank nor picks
            ' up 2.50 from the other row.
            Assert.Equal(0.65, CDbl(Exec("SELECT default_amount FROM account_code WHERE name = @p0", names(1))))
        Finally
            Exec("DELETE FROM account_code WHERE name IN (@p0, @p1)", names(0), names(1))
        End Try
    End Sub

    <Fact>
    Public Sub AddsAWorkgroupAndAllowsAPrivilege()
        Dim name = "Group " & Unique()
        Dim user = Admin()
        user.Get("/Preference/WorkGroupSecurity.aspx")
        ' The checkboxes that are ticked now are posted with the add. See Ticked for why leaving
        ' them out would strip rights.
        user.Post(Ticked(user.Html), imageButton:="btnAddRecord")
        ' The new group's blank row is the only txtname box without a value, and its prefix is
        ' reused for the save.
        Dim row = EmptyTextBox(user.Html, "txtname").Replace("txtname", "")
        user.Post(New Dictionary(Of String, String) From {{row & "txtname", name}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})
        ' A postback from ddType switches the privilege grid to the category posted as
        ' SystemCategory, where the Accounting row is listed.
        user.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {"__EVENTTARGET", "ddType"}})
        ' The label is matched as ">Accounting<" so only a cell whose whole text is Accounting
        ' counts, not a longer name that contains it. Only that box is posted ticked.
        user.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {RowPrefix(user.Html, "gridPrivilege", ">Accounting<") & "chkAllowed", "on"}, {"__EVENTTARGET", "lnkSave"}})

        ' The page heading names the group whose privileges are shown, so this checks that the
        ' save left the new group selected.
        Assert.Contains("Privileges: " & name, user.Html)
        ' Joins group, link and privilege by the group's name and asserts that Accounting is
        ' stored as allowed for it.
        Assert.Equal("Accounting", Exec("SELECT p.name FROM security_group g JOIN security_group_privilege gp ON gp.security_group_id = g.security_group_id JOIN security_privilege p ON p.security_privilege_id = gp.security_privilege_id WHERE g.name = @p0 AND gp.is_allowed = 1", name))
    End Sub

    <Fact>
    Public Sub AWorkgroupRightChangedOnThePageASaveReturnedIsStored()
        Dim name = "Group " & Unique()
        Dim user = Admin()
        ' AddWorkgroup returns security_group_id as a string. It is parsed back to a Guid for the
        ' final queries.
        Dim group = AddWorkgroup(user, name)
        ' NoteList gives the Note List report id (Item1) and its category id as a string (Item2).
        ' The category is posted as ddType.
        Dim report = NoteList()
        ' Each tuple is: frame, ddType value, grid name, row label. The reports frame is shown on
        ' the Note List's category and the security frame on SystemCategory.
        Dim pages = {("/Preference/WorkGroupReports.aspx", report.Item2, "gridReport", "Note List"), ("/Preference/WorkGroupSecurity.aspx", SystemCategory, "gridPrivilege", ">Accounting<")}
        For Each pg In pages
            user.Get(pg.Item1)
            ' The first postback link in the group's row is its Select link, which makes it the
            ' group the frame edits.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, name)(0)}})
            user.Post(New Dictionary(Of String, String) From {{"ddType", pg.Item2}, {"__EVENTTARGET", "ddType"}})
            ' ticked and saved, then cleared and saved again on the page that save returned
            user.Post(New Dictionary(Of String, String) From {{"ddType", pg.Item2}, {RowPrefix(user.Html, pg.Item3, pg.Item4) & "chkAllowed", "on"}, {"__EVENTTARGET", "lnkSave"}})
            ' No chkAllowed field is posted, so the box counts as unticked. The asserts below show
            ' this second save, made from the page the first save returned, is the one stored.
            user.Post(New Dictionary(Of String, String) From {{"ddType", pg.Item2}, {"__EVENTTARGET", "lnkSave"}})
            Assert.Contains("Information saved successfully.", user.Html)
        Next
        ' The report right is read back for the same group id and must be 0 after the clearing
        ' save.
        Assert.Equal(0, CInt(Exec("SELECT is_allowed FROM security_group_report WHERE security_group_id = @p0 AND report_id = @p1", Guid.Parse(group), report.Item1)))
        Assert.Equal(0, CInt(Exec("SELECT gp.is_allowed FROM security_group_privilege gp JOIN security_privilege p ON p.security_privilege_id = gp.security_privilege_id WHERE gp.security_group_id = @p0 AND p.name = 'Accounting'", Guid.Parse(group))))
    End Sub

    <Fact>
    Public Sub NewUserLogsInAndIsRefusedWhatThePrivilegeDenies()
        Dim name = "User " & Unique()
        Dim logon = "u" & Unique()
        ' Same as Admin(): logs in with WebUser's default LogIn and opens the preferences
        ' container.
        Dim admin = Preferences(New WebUser())
        admin.Get("/Preference/UsersDetails.aspx")
        ' hdnUserDetails packs the new user's fields, joined by "^": the name, a two-letter code
        ' (UT here; NewUser uses XX), the logon and the password. The password "pw 15" holds a
        ' space and is stored as given.
        admin.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", name & "^UT^" & logon & "^pw 15"}}, button:="btnDone")
        Assert.Contains(name, admin.Html)
        Assert.Equal("pw 15", Exec("SELECT user_password FROM user_table WHERE user_logon = @p0", logon))

        ' HR frame: the user is licensed
        admin.Get("/Preference/UsersHR.aspx")
        ' Selects the new user's row, so its prefix can be read from the grid that comes back.
        admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(admin.Html, name)(0)}})
        Dim row = RowPrefix(admin.Html, "gridUser", name)
        ' hdnRowChanged marks the row and hdngridUserUpdated marks the grid as edited. cmdSave is
        ' the image button that saves them.
        admin.Post(New Dictionary(Of String, String) From {{row & "chkLicensed", "on"}, {row & "hdnRowChanged", "RowChanged"}, {"hdngridUserUpdated", "True"}}, imageButton:="cmdSave")
        ' CAST to varchar makes a stored bit of 1 come back as the string "1".
        Assert.Equal("1", Exec("SELECT CAST(is_licensed AS varchar(5)) FROM user_table WHERE user_logon = @p0", logon))

        ' Security frame: the System privilege "Preferences" taken away
        admin.Get("/Preference/UsersSecurity.aspx")
        admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(admin.Html, name)(0)}})
        admin.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {"__EVENTTARGET", "ddType"}})
        ' Only the Accounting box is posted. The assert below reads Preferences as 0, because
        ' every box left out of the post is saved as not allowed.
        admin.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {RowPrefix(admin.Html, "gridPrivilege", ">Accounting<") & "chkAllowed", "on"}, {"__EVENTTARGET", "lnkSave"}})
        Assert.Equal("0", Exec("SELECT CAST(usp.is_allowed AS varchar(5)) FROM user_security_privilege usp JOIN security_privilege p ON p.security_privilege_id = usp.security_privilege_id JOIN user_table u ON u.user_id = usp.user_id WHERE u.user_logon = @p0 AND p.name = 'Preferences'", logon))

        Dim newUser As New WebUser()
        ' A separate WebUser logs in with the new user's logon and password. A successful logon
        ' lands on the dashboard.
        newUser.LogIn(logon, "pw 15")
        Assert.Equal("/Main/Dashboard.aspx", newUser.Url.AbsolutePath)
        ' Passes logIn False because newUser is already signed in as the new user. Only the
        ' container is opened before the details frame.
        Preferences(newUser, False).Get("/Preference/UsersDetails.aspx")
        Assert.Contains(name, newUser.Html)
        ' the users list holds the user's own row only
        Assert.Single((From m As Match In Regex.Matches(newUser.Html, "gridUser\$ctl\d+\$hdnRowChanged") Select m.Value).Distinct())
        ' The new user, with Preferences denied, is not offered the button that adds users.
        Assert.DoesNotContain("id=""btnNew""", newUser.Html)
    End Sub

    ''' <summary>The online-user dialog, whose Save needs HOST mode's account database, is offered in HOST mode only: not on the users frames here.</summary>
    <Fact>
    Public Sub TheUsersFramesOfferNoOnlineUserDialogOutsideHostMode()
        Dim user = Admin()
        ' Each of the six users frames is fetched in turn on the same Admin session.
        For Each page In {"UsersDetails", "UsersHR", "UsersSecurity", "UsersReports", "UsersOtherOptions", "UsersTimeExpense"}
            ' Get returns the page's HTML and also leaves it in user.Html, which the next line
            ' reads.
            Assert.Contains("id=""gridUser""", user.Get("/Preference/" & page & ".aspx"))
            Assert.DoesNotContain("btnEmailSave", user.Html)
        Next
    End Sub

    <Fact>
    Public Sub AUserLogonInUseIsRefusedWithTheCodesMessage()
        Dim name = "Dup " & Unique()
        Dim logon = "d" & Unique()
        ' An existing user already holds the logon that the next post tries to reuse under another
        ' name.
        NewUser(name, logon, "pw")
        Dim user = Admin()
        user.Get("/Preference/UsersDetails.aspx")

        ' Uses a different name and code but the same logon, so only the logon clash can cause the
        ' refusal.
        user.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", "Other " & Unique() & "^OT^" & logon & "^pw"}}, button:="btnDone")

        ' Backslash escapes and HTML entities are both undone, so the message matches whether the
        ' page writes it inside a script string or as markup.
        Assert.Contains("The user login " & logon & " is already in use with another user account.", WebUtility.HtmlDecode(Regex.Unescape(user.Html)))
        ' Still exactly one user_table row for the logon, so the refused user was not stored.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM user_table WHERE user_logon = @p0", logon)))
    End Sub

    <Fact>
    Public Sub AddsJobCodeTemplatesAndTicksThemOntoThePhase()
        ' One suffix is shared by the phase and both codes, so cleanup can find all of them by
        ' description.
        Dim name = Unique()
        Dim user = Admin()
        Try
            AddPhase(user, "Phase " & name)
            For Each code In {"A", "B"}
                user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkAddMainJobcode"}})
                ' Each code is saved with bill rate 85, which the count below requires.
                user.Post(New Dictionary(Of String, String) From {{"txtJobCodeDetails", code & " " & name}, {"txtBillRate", "85"}, {"__EVENTTARGET", "lnkbtnSaveJobcodes"}})
            Next
            ' B, saved last, is the selected code: A is ticked first, then B beside it
            Dim ticked As New Dictionary(Of String, String)
            For Each code In {"A", "B"}
                ' Finds the checkbox name (treeviewJobCodes_cs_ plus a number) just before the
                ' link whose text is the code's description. The suffix holds only hex digits, so
                ' it is not regex-escaped.
                Dim box = Regex.Match(user.Html, "name=""(treeviewJobCodes_cs_\d+)"" type=""checkbox"" /><a[^>]*>" & code & " " & name & "<").Groups(1).Value
                ' ticked keeps A when B is added, so the second post carries both boxes as a
                ' browser would. Posting B alone would send A unticked.
                ticked(box) = "on"
                user.Post(ticked)

                Assert.Contains(">Phase " & name & "<", user.Html)
                Assert.Contains("name=""" & box & """ type=""checkbox"" checked=""checked""", user.Html)
                ' Counts the link between this phase and this code at bill rate 85. Exactly one
                ' means it was linked once, not again on the second post.
                Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM pref_phases_job_codes x JOIN pref_phases p ON p.pref_phase_id = x.pref_phase_id JOIN pref_job_codes j ON j.pref_job_code_id = x.pref_job_code_id WHERE p.description = @p0 AND j.description = @p1 AND j.bill_rate = 85", "Phase " & name, code & " " & name)))
            Next
        Finally
            ' Link rows first, then phases, then codes. The link rows name both a phase and a code
            ' by id.
            Exec("DELETE FROM pref_phases_job_codes WHERE pref_phase_id IN (SELECT pref_phase_id FROM pref_phases WHERE description = @p0)", "Phase " & name)
            Exec("DELETE FROM pref_phases WHERE description = @p0", "Phase " & name)
            Exec("DELETE FROM pref_job_codes WHERE description IN (@p0, @p1)", "A " & name, "B " & name)
        End Try
    End Sub

    <Fact>
    Public Sub APhaseClickedAfterADeleteIsTheOneSelected()
        ' Three phases are added in order A, B, C. Each stays selected after its save, so the tree
        ' holds all three.
        Dim phases = {"A " & Unique(), "B " & Unique(), "C " & Unique()}
        Dim user = Admin()
        Try
            For Each phase In phases
                AddPhase(user, phase)
            Next
            ClickNode(user, "treeviewPhases", phases(0))
            ' Deletes A, the node selected just before. An empty post of the delete image button
            ' acts on the current selection.
            user.Post(New Dictionary(Of String, String), imageButton:="imgbtnDeletePhases")
            ClickNode(user, "treeviewPhases", phases(1))

            ' After A is gone, clicking B must fill the details box with B's own description, not
            ' that of whichever node the selection falls to.
            Assert.Contains("value=""" & phases(1) & """ name=""txtPhaseDetails""", user.Html)
            user.Post(New Dictionary(Of String, String), imageButton:="imgbtnDeletePhases")
            ' A second delete removed B, so the only one of the three left is C, which the query
            ' must return.
            Assert.Equal(phases(2), Exec("SELECT description FROM pref_phases WHERE description IN (@p0, @p1, @p2)", phases(0), phases(1), phases(2)))
        Finally
            Exec("DELETE FROM pref_phases WHERE description IN (@p0, @p1, @p2)", phases(0), phases(1), phases(2))
        End Try
    End Sub

    <Fact>
    Public Sub DeletingASubphaseDeletesItsOwnSubphases()
        Dim names = {"A " & Unique(), "B " & Unique()}
        Dim user = Admin()
        Dim child As Guid
        Try
            AddPhase(user, names(0))
            ' Adds a child under A, the phase AddPhase left selected, and saves it as B.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkAddChildPhase"}})
            user.Post(New Dictionary(Of String, String) From {{"txtPhaseDetails", names(1)}, {"__EVENTTARGET", "lnkbtnSavePhases"}})
            ' A second add-child with B selected, so B can hold a subphase of its own when it is
            ' deleted.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkAddChildPhase"}})
            ' B's id is read before the delete, because the assert and the cleanup look for rows
            ' whose parent_id is B.
            child = CType(Exec("SELECT pref_phase_id FROM pref_phases WHERE description = @p0", names(1)), Guid)
            ClickNode(user, "treeviewPhases", names(1))
            user.Post(New Dictionary(Of String, String), imageButton:="imgbtnDeletePhases")

            ' No row may still have B as its parent after B is deleted.
            Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM pref_phases WHERE parent_id = @p0", child)))
        Finally
            ' Also removes anything left under B by its id.
            Exec("DELETE FROM pref_phases WHERE description IN (@p0, @p1) OR parent_id = @p2", names(0), names(1), child)
        End Try
    End Sub

    <Fact>
    Public Sub AddsAChecklistTaskTemplateToAPhase()
        Dim name = Unique()
        Dim user = Admin()
        Try
            AddPhase(user, "Phase " & name)
            user.Get("/Preference/ProjectTasks.aspx?ID=1")
            ' Reads the tvPhase node argument from the HTML-encoded __doPostBack link whose text
            ' is the phase. This is the same pattern ClickNode uses.
            Dim phase = Regex.Match(user.Html, "__doPostBack\(&#39;tvPhase&#39;,&#39;([^&]*)&#39;\)""[^>]*>Phase " & name & "<").Groups(1).Value
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "tvPhase"}, {"__EVENTARGUMENT", phase}})
            ' The option shown as "ADD TASK TYPE" opens the new-type entry. Its value is posted
            ' with the description and btnOK.
            Dim addType = Regex.Match(user.Html, "value=""([^""]*)"">ADD TASK TYPE<").Groups(1).Value
            user.Post(New Dictionary(Of String, String) From {{"ddTaskType", addType}, {"txtTaskTypeDesc", "Type " & name}}, button:="btnOK")
            ' The new type's option value is read back by its text and kept selected through the
            ' next two posts.
            Dim type = Regex.Match(user.Html, "value=""([^""]*)"">Type " & name & "<").Groups(1).Value
            user.Post(New Dictionary(Of String, String) From {{"ddTaskType", type}, {"__EVENTTARGET", "cmdAddRoot"}})
            ' cmdAddRoot starts a root task under the type. The save then stores its text and 5
            ' budget hours.
            user.Post(New Dictionary(Of String, String) From {{"ddTaskType", type}, {"txtTask", "Task " & name}, {"txtHours", "5"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains(">Task " & name & "<", user.Html)
            ' Checks the whole chain: task with 5 hours, under the new type, under the new phase.
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM pref_task t JOIN pref_task_type tt ON tt.pref_task_type_id = t.pref_task_type_id JOIN pref_phases p ON p.pref_phase_id = tt.pref_phase_id WHERE t.description = @p0 AND t.budget_hours = 5 AND tt.description = @p1 AND p.description = @p2", "Task " & name, "Type " & name, "Phase " & name)))
        Finally
            ' Tasks, then types, then the phase, each found through the descriptions built from
            ' the shared suffix.
            Exec("DELETE FROM pref_task WHERE pref_task_type_id IN (SELECT pref_task_type_id FROM pref_task_type WHERE description = @p0)", "Type " & name)
            Exec("DELETE FROM pref_task_type WHERE description = @p0", "Type " & name)
            Exec("DELETE FROM pref_phases WHERE description = @p0", "Phase " & name)
        End Try
    End Sub

    <Fact>
    Public Sub AddsAProjectTeamWithAMemberOnlyOnce()
        Dim team = "Team " & Unique()
        Dim member = "Member " & Unique()
        ' memberId is a user_id string and is posted in HiddenMember as the row's member.
        Dim memberId = NewUser(member, "m" & Unique(), "pw")
        Dim user = Admin()
        Try
            user.Get("/Preference/ProjectTeams.aspx")
            ' btnAddRecordTeam adds a blank team row, which is then found as the only empty
            ' txtname box.
            user.Post(New Dictionary(Of String, String), imageButton:="btnAddRecordTeam")
            Dim row = EmptyTextBox(user.Html, "txtname").Replace("txtname", "")
            user.Post(New Dictionary(Of String, String) From {{row & "txtname", team}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})
            ' Selecting the saved team's row opens its member grid for the adds below.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, team)(0)}})
            ' The same user is added twice, first at 120 and then at 90. The second add must be
            ' refused.
            For Each billRate In {"120", "90"}
                user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkbtnAdd"}})
                row = EmptyTextBox(user.Html, "txtMember").Replace("txtMember", "")
                ' txtMember holds the shown name and HiddenMember the user id. chkActive and
                ' hdnRowChanged complete the row as a browser would post it.
                user.Post(New Dictionary(Of String, String) From {{row & "txtMember", member}, {row & "HiddenMember", memberId}, {row & "txtBillRate", billRate}, {row & "chkActive", "on"}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})
            Next

            ' the second time the code refuses the same user
            Assert.Contains("User is already added", user.Html)
            ' One link at rate 120 shows the first add was stored and the 90 one never was.
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM pref_project_team t JOIN pref_project_team_member m ON m.pref_project_team_id = t.pref_project_team_id WHERE t.description = @p0 AND m.user_id = @p1 AND m.billing_rate = 120 AND m.flag_active = 1", team, Guid.Parse(memberId))))
        Finally
            ' Members first, then the team, by the team's unique description.
            Exec("DELETE FROM pref_project_team_member WHERE pref_project_team_id IN (SELECT pref_project_team_id FROM pref_project_team WHERE description = @p0)", team)
            Exec("DELETE FROM pref_project_team WHERE description = @p0", team)
        End Try
    End Sub

    <Fact>
    Public Sub AddsADocumentTemplateFolder()
        Dim name = "Folder " & Unique()
        Dim user = Admin()
        user.Get("/Preference/DocumentsTemplate.aspx")
        ' hdnNewFolder carries the folder name, and cmdAddRoot makes it a top-level template
        ' folder.
        user.Post(New Dictionary(Of String, String) From {{"hdnNewFolder", name}}, imageButton:="cmdAddRoot")
        ' Backslashes are turned into forward slashes, which Directory accepts, so the path stored
        ' for the folder can be checked on disk.
        Dim folder = CStr(Exec("SELECT file_unc_path FROM pref_document_template WHERE file_title = @p0", name)).Replace("\", "/")
        Try
            Assert.Contains(">" & name & "<", user.Html)
            ' The add must also have made the folder on disk.
            Assert.True(Directory.Exists(folder))
        Finally
            Exec("DELETE FROM pref_document_template WHERE file_title = @p0", name)
            ' Directory.Delete without the recursive flag needs the folder to be empty. This test
            ' put nothing in it.
            Directory.Delete(folder)
        End Try
    End Sub

    <Fact>
    Public Sub ANewFolderUnderASelectedFolderIsSavedUnderIt()
        Dim name = "Folder " & Unique()
        Dim user = Admin()
        user.Get("/Preference/DocumentsTemplate.aspx")
        user.Post(New Dictionary(Of String, String) From {{"hdnNewFolder", name}}, imageButton:="cmdAddRoot")
        Dim folder = CStr(Exec("SELECT file_unc_path FROM pref_document_template WHERE file_title = @p0", name))
        Try
            ' the page's script posts the new folder's name with the folder selected
            ClickNode(user, "tvTemplate", name)
            ' fp_AddNewRootFolder as the event target, with the new name as its argument, is the
            ' postback the page's script makes. It is sent after the top folder is selected.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "fp_AddNewRootFolder"}, {"__EVENTARGUMENT", "Sub " & name}})

            ' The self-join asserts that the sub folder's parent_id and root_level_id both point
            ' to the top folder.
            Assert.Equal(name, Exec("SELECT p.file_title FROM pref_document_template t JOIN pref_document_template p ON p.pref_document_template_id = t.parent_id WHERE t.file_title = @p0 AND t.root_level_id = p.pref_document_template_id", "Sub " & name))
        Finally
            Exec("DELETE FROM pref_document_template WHERE file_title IN (@p0, @p1)", name, "Sub " & name)
            Directory.Delete(folder.Replace("\", "/"))
        End Try
    End Sub

    <Fact>
    Public Sub EachUploadedTemplateIsOneRow()
        Dim name = "Folder " & Unique()
        Dim user = Admin()
        user.Get("/Preference/DocumentsTemplate.aspx")
        user.Post(New Dictionary(Of String, String) From {{"hdnNewFolder", name}}, imageButton:="cmdAddRoot")
        Dim folder = CStr(Exec("SELECT file_unc_path FROM pref_document_template WHERE file_title = @p0", name))
        Try
            For Each file In {"letter.txt", "memo.txt"}
                ' The folder is clicked before every upload, so each file is posted with that
                ' folder selected.
                ClickNode(user, "tvTemplate", name)
                ' The file's bytes are posted under the dlgFileUpload field, together with
                ' btnUploadDoc.
                user.PostFile(Fields("btnUploadDoc", "btnUploadDoc"), "dlgFileUpload", file, Text.Encoding.ASCII.GetBytes("text of " & file))

                Assert.Contains(">" & file & "<", user.Html)
                ' Exactly one row per file path, which is the folder path, a backslash and the
                ' file name. A second upload must not add a duplicate of the first.
                Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM pref_document_template WHERE file_unc_path = @p0", folder & "\" & file)))
            Next
        Finally
            ' The LIKE on the folder's path prefix removes the folder row and every file row under
            ' it.
            Exec("DELETE FROM pref_document_template WHERE file_unc_path LIKE @p0", folder & "%")
            ' Recursive, because the uploads wrote files into the folder.
            Directory.Delete(folder.Replace("\", "/"), True)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAllStoresEachSubFolderUnderItsParent()
        Dim names = {"Top " & Unique(), "Sub " & Unique(), "Inner " & Unique()}
        ' Builds the templates root from the stored document path. Backslashes become slashes and
        ' a trailing one is trimmed, so a path ending in "\" does not give a double slash before
        ' "/Storage/Templates/".
        Dim top = CStr(Exec("SELECT TOP 1 doc_link_path_win FROM preferences")).Replace("\", "/").TrimEnd("/"c) & "/Storage/Templates/" & names(0)
        ' One CreateDirectory call makes all three nested folders, Top, Sub and Inner, on disk
        ' only. No rows exist for them yet.
        Directory.CreateDirectory(top & "/" & names(1) & "/" & names(2))
        Try
            Dim user = Admin()
            user.Get("/Preference/DocumentsTemplate.aspx")
            ' lnkSaveAllTemplates has the page store rows for the folders it finds on disk.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkSaveAllTemplates"}})

            ' i = 1 checks Sub's parent is Top, and i = 2 checks Inner's parent is Sub.
            For i = 1 To 2
                Assert.Equal(names(i - 1), Exec("SELECT p.file_name FROM pref_document_template t JOIN pref_document_template p ON p.pref_document_template_id = t.parent_id WHERE t.file_name = @p0", names(i)))
            Next
        Finally
            Exec("DELETE FROM pref_document_template WHERE file_name IN (@p0, @p1, @p2)", names(0), names(1), names(2))
            ' Recursive, so the nested Sub and Inner folders go too.
            Directory.Delete(top, True)
        End Try
    End Sub

    <Fact>
    Public Sub AnInvoiceTemplateShowsAndSavesItsOwnTitleAndDescription()
        Dim name = "Invoice " & Unique()
        Dim folder = CStr(Exec("SELECT TOP 1 doc_link_path_win FROM preferences")).Replace("\", "/").TrimEnd("/"c) & "/Storage/Templates/" & name
        Dim id = Guid.NewGuid()
        Directory.CreateDirectory(folder)
        ' The invoice template row is inserted directly with is_invoice 1 and its own description,
        ' pointing at the folder just made.
        Exec("INSERT INTO pref_document_template (pref_document_template_id, file_title, file_description, file_unc_path, is_invoice, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1, 1)", id, name, "About " & name, folder)
        Try
            Dim user = Admin()
            user.Get("/Preference/DocumentsTemplate.aspx")
            ClickNode(user, "tvTemplate", name)
            ' Selecting an invoice template shows the invoice panel and hides the top controls.
            ' This is read from each div's inline style.
            Assert.Contains("display:block", Regex.Match(user.Html, "<div[^>]*id=""pnlInvoices""[^>]*>").Value)
            Assert.Contains("display:none", Regex.Match(user.Html, "<div[^>]*id=""pnlTopControls""[^>]*>").Value)

            ' the browser posts the invoice boxes as shown, the title changed
            user.Post(Fields("txtTitle3", name & " renamed", "txtInvDescription", "About " & name), imageButton:="cmdSaveAs")

            ' The new title is stored on the same template id.
            Assert.Equal(name & " renamed", Exec("SELECT file_title FROM pref_document_template WHERE pref_document_template_id = @p0", id))
            ' The description posted unchanged is kept, not cleared or taken from another box.
            Assert.Equal("About " & name, Exec("SELECT file_description FROM pref_document_template WHERE pref_document_template_id = @p0", id))
        Finally
            Exec("DELETE FROM pref_document_template WHERE pref_document_template_id = @p0", id)
            Directory.Delete(folder)
        End Try
    End Sub

    ''' <summary>An invoice template (its folder made on disk) with one report file linked to it; gives its name, folder, id and link id.</summary>
    Private Shared Function InvoiceTemplateWithAFile() As (name As String, folder As String, id As Guid, join As Guid)
        ' The suffix keeps the template name and its folder unique, so parallel or repeated runs
        ' do not collide.
        Dim name = "Invoice " & Unique()
        Dim folder = CStr(Exec("SELECT TOP 1 doc_link_path_win FROM preferences")).Replace("\", "/").TrimEnd("/"c) & "/Storage/Templates/" & name
        Dim id = Guid.NewGuid(), join = Guid.NewGuid()
        Directory.CreateDirectory(folder)
        ' The report_file_join row is inserted before the report_file and template rows that carry
        ' its id.
        Exec("INSERT INTO report_file_join (report_file_join_id) VALUES (@p0)", join)
        ' One report file, invoice.rpt, is tied to the join. The tests check that rows with this
        ' join id go or arrive.
        Exec("INSERT INTO report_file (report_file_id, name, is_caller, report_file_join_id) VALUES (@p0, 'invoice.rpt', 1, @p1)", Guid.NewGuid(), join)
        ' The folder is stored with backslashes. The uploads and the LIKE cleanups compare against
        ' paths in that form.
        Exec("INSERT INTO pref_document_template (pref_document_template_id, file_title, file_unc_path, is_invoice, invoice_report_file_join_id, ol_client_id) VALUES (@p0, @p1, @p2, 1, @p3, 1)", id, name, folder.Replace("/", "\"), join)
        Return (name, folder, id, join)
    End Function

    <Fact>
    Public Sub DeletingAnInvoiceTemplateDeletesItsLinkedFiles()
        Dim t = InvoiceTemplateWithAFile()
        Dim name = t.name, folder = t.folder, id = t.id, join = t.join
        Try
            Dim user = Admin()
            user.Get("/Preference/DocumentsTemplate.aspx")
            ClickNode(user, "tvTemplate", name)
            ' the delete box's button that removes the template and keeps the folder on disk
            user.Post(New Dictionary(Of String, String), button:="btnLink")

            ' The template row is gone.
            Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM pref_document_template WHERE pref_document_template_id = @p0", id)))
            ' The linked report_file rows with the template's join id are gone too.
            Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM report_file WHERE report_file_join_id = @p0", join)))
        Finally
            ' Each delete runs whether or not the page already removed the row, so the test leaves
            ' nothing behind either way.
            Exec("DELETE FROM pref_document_template WHERE pref_document_template_id = @p0", id)
            Exec("DELETE FROM report_file WHERE report_file_join_id = @p0", join)
            Exec("DELETE FROM report_file_join WHERE report_file_join_id = @p0", join)
            ' Non-recursive, because nothing was written into this folder.
            Directory.Delete(folder)
        End Try
    End Sub

    <Fact>
    Public Sub AFileAddedToAnInvoiceTemplateIsLinkedToIt()
        Dim t = InvoiceTemplateWithAFile()
        Dim name = t.name, folder = t.folder, id = t.id, join = t.join
        Try
            Dim user = Admin()
            user.Get("/Preference/DocumentsTemplate.aspx")
            ClickNode(user, "tvTemplate", name)
            ' the invoice panel's add button with a file chosen
            user.PostFile(Fields("imgAddInvoice.x", "1", "imgAddInvoice.y", "1"), "dlgFileUpload", "detail.rpt", Text.Encoding.ASCII.GetBytes("report"))

            ' Matches on the name's ending, so the row counts even if the stored name carries more
            ' before "detail.rpt".
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM report_file WHERE report_file_join_id = @p0 AND name LIKE @p1", join, "%detail.rpt")))
        Finally
            ' Removes every template row whose path contains the name, including any the upload
            ' added under the folder.
            Exec("DELETE FROM pref_document_template WHERE file_unc_path LIKE @p0", "%" & name & "%")
            Exec("DELETE FROM report_file WHERE report_file_join_id = @p0", join)
            Exec("DELETE FROM report_file_join WHERE report_file_join_id = @p0", join)
            ' Recursive, because the upload wrote a file into the folder.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub AWorkgroupsReportRightReachesItsUsers()
        Dim name = Unique()
        Dim userId = Guid.Parse(NewUser("Rights " & name, "r" & name, "pw"))
        Dim user = Admin()
        Dim group = AddWorkgroup(user, "Group " & name)
        ' The user joins the new group on the users' report rights frame. Rights set on the group
        ' afterwards are then expected to reach them.
        PutInWorkgroup(user, "Rights " & name, group)

        ' the group's right, given and then taken back, reaches the user
        For Each allowed In {1, 0}
            SetWorkgroupReport(user, "Group " & name, allowed = 1)

            ' The user's own user_security_report row follows each change to the group.
            Assert.Equal(allowed, CInt(Exec("SELECT is_allowed FROM user_security_report WHERE user_id = @p0 AND report_id = @p1", userId, NoteList().Item1)))
        Next
    End Sub

    <Fact>
    Public Sub AWorkgroupsReportRightsPassToItsUserWhoseOwnCanDiffer()
        Dim name = Unique()
        Dim userId = NewUser("Rights " & name, "r" & name, "pw")
        Dim user = Admin()
        ' a new workgroup allowed the report
        Dim group = AddWorkgroup(user, "Group " & name)
        ' The group is allowed the Note List before the user joins it.
        SetWorkgroupReport(user, "Group " & name, True)

        ' the user put in that workgroup gets the report, then loses it alone
        PutInWorkgroup(user, "Rights " & name, group)
        ' On the frame PutInWorkgroup returned, the user's Note List row is already ticked,
        ' inherited from the group.
        Assert.Contains("checked=""checked""", RowHtml(user.Html, "Note List"))
        ' Saving with no chkAllowed posted clears the right for this user alone.
        user.Post(New Dictionary(Of String, String) From {{"ddType", NoteList().Item2}, {"__EVENTTARGET", "lnkSave"}})

        ' The page reports the user's settings as custom, based on the group.
        Assert.Contains("Custom security settings based on Security Workgroup: Group " & name, user.Html)
        ' The user row reads "0|1": not allowed, and marked custom.
        Assert.Equal("0|1", Exec("SELECT CAST(is_allowed AS varchar(5)) + '|' + CAST(is_custom AS varchar(5)) FROM user_security_report WHERE user_id = @p0 AND report_id = @p1", Guid.Parse(userId), NoteList().Item1))
        ' The group still allows the report, so only the user's own right changed.
        Assert.Equal(1, CInt(Exec("SELECT is_allowed FROM security_group_report WHERE security_group_id = @p0 AND report_id = @p1", Guid.Parse(group), NoteList().Item1)))
    End Sub

    <Fact>
    Public Sub SavesAUsersOtherOptions()
        Dim name = "Options " & Unique()
        Dim id = NewUser(name, "o" & Unique(), "pw")
        ' the save also sets the signed-in user's time zone: GMT leaves Admin's times as they are
        Dim zone = "TimeZone_" & AdminId()
        ' The value is Nothing if the key is absent. RestoreSetting then deletes what the save
        ' created.
        Dim before = Exec("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", zone)
        Dim user = OnUserRow("/Preference/UsersOtherOptions.aspx", name)
        Try
            user.Post(New Dictionary(Of String, String) From {{"ddCalendarView", "Monthly"}, {"txtTodoLookAhead", "14"}, {"chkUseSkype", "on"}, {"ddMapWebsite", Guid.Empty.ToString()}, {"ddlTimeZones", "Africa/Abidjan"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains("selected=""selected"" value=""Monthly""", user.Html)
            ' One user_table row must hold all three saved options: calendar view, look-ahead of
            ' 14 days and the Skype flag.
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM user_table WHERE user_id = @p0 AND calendar_view = 'Monthly' AND todo_look_ahead = 14 AND skype_default_option = 1", Guid.Parse(id))))
        Finally
            RestoreSetting(zone, before)
        End Try
    End Sub

    <Fact>
    Public Sub SavesUserDefaultsThatANewUserTakes()
        ' These AOSTable keys are written by the defaults save. Two of them are built from Admin's
        ' id.
        Dim keys = {"UsersForUpdatePatchNotification", AdminId() & "_EventNotificationMinutes", AdminId() & "_EventNotificationOff"}
        ' Previous values are kept in the same order as keys, with Nothing where a key was absent.
        Dim settings = keys.Select(Function(k) Exec("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", k)).ToList()
        ' Nothing if there is no defaults row. Otherwise it is the three values joined by "|",
        ' split apart again in the finally block.
        Dim rates = Exec("SELECT CAST(charge_rate AS varchar(20)) + '|' + CAST(cost_rate AS varchar(20)) + '|' + CAST(use_skype AS varchar(5)) FROM preferences_user_defaults WHERE ol_client_id = 1")
        Dim user = Admin()
        Try
            user.Get("/Preference/UsersDefaults.aspx")
            user.Post(New Dictionary(Of String, String) From {{"txtChargeRate", "95"}, {"txtCostRate", "40"}, {"txtEventNotify", "15"}, {"__EVENTTARGET", "lnkSave"}})
            ' The charge rate comes back formatted as currency, "$95.00".
            Assert.Contains("value=""$95.00""", user.Html)

            Dim id = NewUser("Defaults " & Unique(), "df" & Unique(), "pw")
            ' A user created after the save takes bill_rate 95 and cost_rate 40 into user_hr from
            ' the defaults.
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM user_hr WHERE user_id = @p0 AND bill_rate = 95 AND cost_rate = 40", Guid.Parse(id))))
        Finally
            If rates Is Nothing Then
                ' No defaults row existed before the test, so the one the save made is removed.
                Exec("DELETE FROM preferences_user_defaults WHERE ol_client_id = 1")
            Else
                ' For example "85.00|30.00|1" splits into 85.00 and 30.00, converted with CDbl,
                ' and 1, converted with CInt, which are written back.
                Dim old = CStr(rates).Split("|"c)
                Exec("UPDATE preferences_user_defaults SET charge_rate = @p0, cost_rate = @p1, use_skype = @p2 WHERE ol_client_id = 1", CDbl(old(0)), CDbl(old(1)), CInt(old(2)))
            End If
            For i = 0 To keys.Length - 1
                RestoreSetting(keys(i), settings(i))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub SavesAUsersTimeAndExpenseOptions()
        Dim name = "TE " & Unique()
        Dim id = NewUser(name, "te" & Unique(), "pw")
        Dim user = OnUserRow("/Preference/UsersTimeExpense.aspx", name)

        ' The charge rate is posted as currency text, "$110.00", and is stored as 110.
        ' ProjectFormat rdNumber is the radio choice asserted below as 2.
        user.Post(New Dictionary(Of String, String) From {{"ddDate", "Previous Record"}, {"ddProject", "Previous Record"}, {"ddEmployee", "Current User"}, {"ddType", "Expense"}, {"txtMonHours", "7"}, {"txtChargeRate", "$110.00"}, {"ProjectFormat", "rdNumber"}, {"__EVENTTARGET", "lnkSave"}})

        Assert.Contains("selected=""selected"" value=""Expense""", user.Html)
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM user_hr WHERE user_id = @p0 AND time_expense_slip_date_option = 'Previous Record' AND time_expense_slip_proj_option = 'Previous Record' AND time_expense_slip_type_option = 'Expense' AND req_hours2 = 7 AND bill_rate = 110", Guid.Parse(id))))
        ' Posting rdNumber must leave time_project_vl_format at 2 on the user's row.
        Assert.Equal(2, CInt(Exec("SELECT time_project_vl_format FROM user_table WHERE user_id = @p0", Guid.Parse(id))))
    End Sub

    <Fact>
    Public Sub SavesAUsersHomeScreen()
        Dim name = "Home " & Unique()
        Dim id = NewUser(name, "h" & Unique(), "pw")
        Dim user = OnUserRow("/Preference/UsersDashboards.aspx", name)
        ' The option text starts with "*", escaped in the pattern. The stored home_name checked
        ' below has no asterisk.
        Dim invoicing = Regex.Match(user.Html, "value=""([^""]*)"">\*Invoicing<").Groups(1).Value
        user.Post(New Dictionary(Of String, String) From {{"ddHomeDefault", invoicing}, {"__EVENTTARGET", "cmdSaveHomeDefault"}})

        ' The message confirms the save, and the query checks the home screen is stored on the
        ' user.
        Assert.Contains("Information saved successfully.", user.Html)
        Assert.Equal("Invoicing", Exec("SELECT h.home_name FROM user_table u JOIN home h ON h.home_id = u.home_screen_id WHERE u.user_id = @p0", Guid.Parse(id)))
    End Sub

    <Fact>
    Public Sub EachUsersDashboardsAreTheirOwn()
        Dim ann = "Ann " & Unique()
        Dim annId = NewUser(ann, "ann" & Unique(), "pw")
        Dim bob = "Bob " & Unique()
        Dim bobId = NewUser(bob, "bob" & Unique(), "pw")
        Dim category = "Chart " & Unique()
        Dim user = OnUserRow("/Preference/UsersDashboards.aspx", bob)
        Try
            ' the category is added and switched on for Bob, then for Ann
            Dim footer = Regex.Match(user.Html, "name=""(gridChartCategory\$ctl\d+\$)txtFooterChartCategory""").Groups(1).Value
            user.Post(New Dictionary(Of String, String) From {{footer & "txtFooterChartCategory", category}, {"__EVENTTARGET", footer & "ctl00"}})
            SwitchChartCategory(user, category, True)
            ' Selects Ann's row on the same page, so the second switch applies to her.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, ann)(0)}})
            SwitchChartCategory(user, category, True)

            ' the page opens again on Ann's own home screens; her category goes off, Bob's stays on
            user.Get("/Preference/UsersDashboards.aspx")
            Assert.Contains("value=""" & Exec("SELECT home_id FROM home WHERE user_id = @p0 AND home_name = 'Invoicing'", Guid.Parse(annId)).ToString() & """", user.Html)
            ' Switches the category off on the page now showing Ann.
            SwitchChartCategory(user, category, False)
            Dim owners = "SELECT COUNT(*) FROM chart_categories c JOIN user_chart_categories u ON u.chart_category_id = c.chart_category_id WHERE c.name = @p0 AND u.user_id = @p1"
            Assert.Equal(0, CInt(Exec(owners, category, Guid.Parse(annId))))
            ' Bob's link is still there, so switching it off for Ann touched only her row.
            Assert.Equal(1, CInt(Exec(owners, category, Guid.Parse(bobId))))
        Finally
            ' Links first, then the category, by its unique name.
            Exec("DELETE FROM user_chart_categories WHERE chart_category_id IN (SELECT chart_category_id FROM chart_categories WHERE name = @p0)", category)
            Exec("DELETE FROM chart_categories WHERE name = @p0", category)
        End Try
    End Sub

    <Fact>
    Public Sub AssignsAContactToAUserAndComesBackToThePreferences()
        Dim name = "Assign " & Unique()
        Dim id = NewUser(name, "a" & Unique(), "pw")
        ' each user comes with a contact of the same name: this one is given to the first user
        Dim contact = "Contact " & Unique()
        ' The return value is unused. Only the same-named contact that comes with this user is
        ' needed.
        NewUser(contact, "c" & Unique(), "pw")
        Dim user = OnUserRow("/Preference/UsersDetails.aspx", name)

        ' lnkAssignContact opens the contact finder, which is searched by name and then assigned
        ' from the matching grid row's cmdAssign image button.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkAssignContact"}})
        user.Post(New Dictionary(Of String, String) From {{"txtFinder", contact}}, imageButton:="cmdFind")
        user.Post(New Dictionary(Of String, String), imageButton:=RowPrefix(user.Html, "gridContacts", contact) & "cmdAssign")

        ' After the assign, the browser is back on the preferences container.
        Assert.Equal("/Preference/Preference.aspx", user.Url.AbsolutePath)
        ' The user's contact_id now points to the chosen contact.
        Assert.Equal(contact, Exec("SELECT c.contact_name FROM user_table u JOIN contact c ON c.contact_id = u.contact_id WHERE u.user_id = @p0", Guid.Parse(id)))
    End Sub

    <Fact>
    Public Sub ANewUsersContactTakesTheNamesLastPartAsLastName()
        ' The name has three parts, and only the last, "Berg", becomes the contact's last name.
        Dim id = NewUser("Anna " & Unique() & " Berg", "n" & Unique(), "pw")
        Assert.Equal("Berg", Exec("SELECT c.last_name FROM user_table u JOIN contact c ON c.contact_id = u.contact_id WHERE u.user_id = @p0", Guid.Parse(id)))
    End Sub

    <Fact>
    Public Sub AUserWhoseBirthdayIsTodayIsShownTheNewAge()
        Dim name = "Birthday " & Unique()
        ' The birth date is exactly 30 years before today, so the age must read 30, not 29.
        Exec("UPDATE user_hr SET birth_date = @p0 WHERE user_id = @p1", Date.Today.AddYears(-30), Guid.Parse(NewUser(name, "b" & Unique(), "pw")))

        Dim user = OnUserRow("/Preference/UsersHR.aspx", name)

        ' The inner match finds the txtAge input tag and the outer one reads its value attribute.
        Assert.Equal("30", Regex.Match(Regex.Match(user.Html, "<input[^>]*name=""txtAge""[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value)
    End Sub

    <Fact>
    Public Sub AnAddressTabChosenAfterADeletedTabShowsItsOwnAddress()
        Dim name = "Tabs " & Unique()
        ' The new user's contact id, under which the address tabs are changed.
        Dim contact = Exec("SELECT contact_id FROM user_table WHERE user_id = @p0", Guid.Parse(NewUser(name, "t" & Unique(), "pw")))
        ' the contact page deleted the Home tab (2), then added a Studio tab (3)
        Exec("DELETE FROM address WHERE contact_id = @p0 AND tab_number = 2", contact)
        Exec("INSERT INTO address (address_id, contact_id, tab_number, tab_name, address1, ol_client_id) VALUES (@p0, @p1, 3, 'Studio', 'Studio Street 3', 1)", Guid.NewGuid(), contact)
        Dim user = OnUserRow("/Preference/UsersDetails.aspx", name)

        ' Chooses tab 3 through a ddType postback.
        user.Post(New Dictionary(Of String, String) From {{"ddType", "3"}, {"__EVENTTARGET", "ddType"}})

        ' The address box must show tab 3's own street.
        Assert.Equal("Studio Street 3", Regex.Match(Regex.Match(user.Html, "<input[^>]*name=""txt_address1""[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value)
    End Sub

    ' ---- helpers ----

    Private Shared Function Unique() As String
        ' The first 10 of the 32 hex digits of a new Guid. With only hex digits, the value is safe
        ' inside regex patterns without escaping.
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>Logs Admin in and opens the preferences container, which the frames rely on.</summary>
    Private Shared Function Admin() As WebUser
        ' Every test session starts here, since the frames rely on the container page having been
        ' opened.
        Return Preferences(New WebUser())
    End Function

    Private Shared Function Preferences(user As WebUser, Optional logIn As Boolean = True) As WebUser
        ' logIn False serves a session already signed in as someone else.
        If logIn Then user.LogIn()
        user.Get("/Preference/Preference.aspx")
        Return user
    End Function

    ''' <summary>Adds a user through the users frame; returns its user_id.</summary>
    Private Shared Function NewUser(name As String, logon As String, password As String) As String
        Dim user = Admin()
        user.Get("/Preference/UsersDetails.aspx")
        ' Fields are joined by "^": the name, a two-letter code, the logon and the password.
        user.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", name & "^XX^" & logon & "^" & password}}, button:="btnDone")
        ' The row is read back by logon. Logons built with Unique do not repeat, so the row is
        ' this user's.
        Return Exec("SELECT user_id FROM user_table WHERE user_logon = @p0", logon).ToString
    End Function

    Private Shared Function AdminId() As String
        ' Reads the id of the user whose logon is exactly 'Admin'.
        Return Exec("SELECT user_id FROM user_table WHERE user_logon = 'Admin'").ToString
    End Function

    ''' <summary>Opens a users frame as Admin with the named user's row selected.</summary>
    Private Shared Function OnUserRow(page As String, name As String) As WebUser
        Dim user = Admin()
        user.Get(page)
        ' Posts the row's first link, its Select, so the frame shows that user.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, name)(0)}})
        Return user
    End Function

    ''' <summary>Adds a billable phase template through the phases frame, where it stays selected.</summary>
    Private Shared Sub AddPhase(user As WebUser, name As String)
        ' ID=1 is part of the frame's address. linkAddMainphase and then lnkbtnSavePhases add and
        ' save a top-level phase.
        user.Get("/Preference/ProjectPhasesJobCodes.aspx?ID=1")
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkAddMainphase"}})
        user.Post(New Dictionary(Of String, String) From {{"txtPhaseDetails", name}, {"__EVENTTARGET", "lnkbtnSavePhases"}})
    End Sub

    ''' <summary>Clicks the node of a tree that shows the label, as the tree's link posts it back.</summary>
    Private Shared Sub ClickNode(user As WebUser, tree As String, label As String)
        ' Matches the HTML-encoded link __doPostBack('tree','arg') whose text is exactly the
        ' label, and takes arg. With no match, an empty argument is posted.
        Dim node = Regex.Match(user.Html, "__doPostBack\(&#39;" & tree & "&#39;,&#39;([^&]*)&#39;\)""[^>]*>" & Regex.Escape(label) & "<").Groups(1).Value
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", tree}, {"__EVENTARGUMENT", node}})
    End Sub

    ''' <summary>Saves a chart category's row of the dashboards frame with its box ticked or not.</summary>
    Private Shared Sub SwitchChartCategory(user As WebUser, category As String, active As Boolean)
        Dim row = RowPrefix(user.Html, "gridChartCategory", category)
        ' The row's last postback link is the target. The text box is posted with the category's
        ' own name, so only the checkbox changes.
        Dim fields As New Dictionary(Of String, String) From {{row & "txtChartCategory", category}, {"__EVENTTARGET", RowTargets(user.Html, category).Last()}}
        ' The box is added only when active. Leaving it out is how a browser posts an unticked
        ' box.
        If active Then fields(row & "chkActive") = "on"
        user.Post(fields)
    End Sub

    ''' <summary>A report the program ships, and its category.</summary>
    Private Shared Function NoteList() As (Guid, String)
        ' The report is found by its name, and its id is then used to read its category.
        Dim report = CType(Exec("SELECT report_id FROM report WHERE name = 'Note List'"), Guid)
        Return (report, Exec("SELECT report_category_id FROM report WHERE report_id = @p0", report).ToString)
    End Function

    ''' <summary>
    ''' The ticked boxes of the page, as a browser posts them: a workgroup frame's add saves the shown
    ''' group's rights first, and a box left out would take the right from the group and its users (Admin).
    ''' </summary>
    Private Shared Function Ticked(html As String) As Dictionary(Of String, String)
        ' The pattern needs type="checkbox" to come before checked="checked" in the tag. Each
        ' ticked box's name maps to "on", as a browser posts it.
        Return Regex.Matches(html, "<input[^>]*type=""checkbox""[^>]*checked=""checked""[^>]*>").Cast(Of Match).ToDictionary(Function(m) Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value, Function(m) "on")
    End Function

    ''' <summary>Adds a named workgroup through the report rights frame; returns its id.</summary>
    Private Shared Function AddWorkgroup(user As WebUser, name As String) As String
        user.Get("/Preference/WorkGroupReports.aspx")
        ' Ticked keeps the shown group's rights while the add saves them. See Ticked.
        user.Post(Ticked(user.Html), imageButton:="btnAddRecord")
        Dim row = EmptyTextBox(user.Html, "txtname").Replace("txtname", "")
        user.Post(New Dictionary(Of String, String) From {{row & "txtname", name}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})
        ' The group is read back by its name, which the callers make unique.
        Return Exec("SELECT security_group_id FROM security_group WHERE name = @p0", name).ToString
    End Function

    ''' <summary>Allows the workgroup the Note List or not, on the workgroups' report rights frame.</summary>
    Private Shared Sub SetWorkgroupReport(user As WebUser, group As String, allowed As Boolean)
        user.Get("/Preference/WorkGroupReports.aspx")
        ' Selects the named group's row before the category switch, so the save applies to that
        ' group.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, group)(0)}})
        user.Post(New Dictionary(Of String, String) From {{"ddType", NoteList().Item2}, {"__EVENTTARGET", "ddType"}})
        Dim fields As New Dictionary(Of String, String) From {{"ddType", NoteList().Item2}, {"__EVENTTARGET", "lnkSave"}}
        ' When not allowed, the box is left out of the post, which clears the right.
        If allowed Then fields(RowPrefix(user.Html, "gridReport", "Note List") & "chkAllowed") = "on"
        user.Post(fields)
    End Sub

    ''' <summary>Puts the user in the workgroup on the users' report rights frame, which then lists the Note List's category.</summary>
    Private Shared Sub PutInWorkgroup(user As WebUser, name As String, group As String)
        user.Get("/Preference/UsersReports.aspx")
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, name)(0)}})
        Dim row = RowPrefix(user.Html, "gridUser", name)
        ' One save posts the user's new group in ddGroup, with the row marked changed and the Note
        ' List's category chosen, so the frame that returns lists that report.
        user.Post(New Dictionary(Of String, String) From {{row & "ddGroup", group}, {row & "hdnRowChanged", "RowChanged"}, {"hdngridUserUpdated", "True"}, {"ddType", NoteList().Item2}, {"__EVENTTARGET", "lnkSave"}})
    End Sub

    ''' <summary>Puts a setting of AOSTable back as it was (Nothing: it was not there).</summary>
    Private Shared Sub RestoreSetting(key As String, value As Object)
        ' Nothing means the key did not exist before, so any row the test created is deleted.
        If value Is Nothing Then
            Exec("DELETE FROM AOSTable WHERE ParamName = @p0", key)
        Else
            ' An existing key gets its old value back.
            Exec("UPDATE AOSTable SET ParamValue = @p0 WHERE ParamName = @p1", value, key)
        End If
    End Sub

    Private Shared Sub SaveDateFormat(user As WebUser, format As String)
        user.Get("/Preference/SystemFormats.aspx")
        Dim fields As New Dictionary(Of String, String) From {{"ddDateFormat", format}, {"__EVENTTARGET", "lnkSave"}}
        ' The other three lists are re-posted with their current selections, so the save changes
        ' only the date format.
        For Each list In {"ddPhoneNumberFormat", "ddCurrencyFormat", "ddTimeFormat"}
            ' Singleline lets .*? cross line breaks, and the lazy match stops at this list's own
            ' </select>.
            Dim sel = Regex.Match(user.Html, "<select name=""" & list & """.*?</select>", RegexOptions.Singleline).Value
            ' HtmlDecode turns entities in the option value back into the characters the browser
            ' would send.
            fields(list) = WebUtility.HtmlDecode(Regex.Match(sel, "selected=""selected"" value=""([^""]*)""").Groups(1).Value)
        Next
        user.Post(fields)
        Assert.Equal(format, Exec("SELECT date_format FROM preferences_locale WHERE ol_client_id = 1"))
    End Sub

    Private Shared Function StartDateOf(user As WebUser, name As String) As String
        user.Get("/Preference/UsersHR.aspx")
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, name)(0)}})
        ' The inner match finds the txtSDate input and the outer one reads its value, which is
        ' decoded so "/" and other characters compare as text.
        Return WebUtility.HtmlDecode(Regex.Match(Regex.Match(user.Html, "<input[^>]*name=""txtSDate""[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The name of the first text box of the given ID with no value (a row just added).</summary>
    Private Shared Function EmptyTextBox(html As String, id As String) As String
        For Each m As Match In Regex.Matches(html, "<input[^>]*>")
            ' The name must end in "$" plus the id, so only boxes inside a naming container, such
            ' as grid rows, match.
            Dim n = Regex.Match(m.Value, "name=""([^""]*\$" & id & ")""").Groups(1).Value
            ' The first such box with no value attribute is the row just added.
            If n <> "" AndAlso Not m.Value.Contains("value=") Then Return n
        Next
        Throw New Exception("no empty " & id)
    End Function

    Private Shared Function RowHtml(html As String, label As String) As String
        ' Singleline lets a row span lines. The first row whose markup contains the label is
        ' returned.
        For Each m As Match In Regex.Matches(html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            If m.Value.Contains(label) Then Return m.Value
        Next
        Throw New Exception("no row " & label)
    End Function

    ''' <summary>The naming prefix of a grid row (e.g. "gridUser$ctl02$") that shows the label.</summary>
    Private Shared Function RowPrefix(html As String, grid As String, label As String) As String
        ' Returns an empty string if that row holds no control of the named grid.
        Return Regex.Match(RowHtml(html, label), Regex.Escape(grid) & "\$ctl\d+\$").Value
    End Function

    ''' <summary>The postback targets of a row's links (Select first, then Delete).</summary>
    Private Shared Function RowTargets(html As String, label As String) As List(Of String)
        ' Takes the first argument of each __doPostBack link in the row, in the order they appear.
        Return (From m As Match In Regex.Matches(RowHtml(html, label), "__doPostBack\(&#39;([^&]*)&#39;") Select m.Groups(1).Value).ToList()
    End Function

End Class

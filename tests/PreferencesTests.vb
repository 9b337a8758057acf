Imports System.Net
Imports System.Text.RegularExpressions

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
        Dim value = "(15) " & Unique()
        Dim user = Admin()
        user.Get("/Preference/DefaultSystem.aspx")
        user.Post(New Dictionary(Of String, String) From {{"DropDownList1", PhoneFormats}}, imageButton:="btnAddRecord")
        Dim row = EmptyTextBox(user.Html, "txtDescription").Replace("txtDescription", "")
        Try
            user.Post(New Dictionary(Of String, String) From {{"DropDownList1", PhoneFormats}, {row & "txtDescription", value}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains(value, user.Html)
            Assert.Equal(1, CInt(Query("SELECT COUNT(*) FROM value_lists_values WHERE vl_id = 21 AND description = @v", "@v", value)))
        Finally
            Query("DELETE FROM value_lists_values WHERE vl_id = 21 AND (description = @v OR description = '' OR description IS NULL)", "@v", value)
        End Try
    End Sub

    <Fact>
    Public Sub DateFormatIsAppliedOnTheUsersHRPage()
        Dim name = "HR " & Unique()
        Dim id = NewUser(name, "hr" & Unique(), "pw")
        Query("UPDATE user_hr SET start_date = '2025-03-04' WHERE user_id = @id", "@id", id)
        Try
            Dim user = Admin()
            SaveDateFormat(user, "dd/MM/yyyy")
            Assert.Equal("04/03/2025", StartDateOf(user, name))

            SaveDateFormat(user, "MM/dd/yyyy")
            Assert.Equal("03/04/2025", StartDateOf(user, name))
        Finally
            Query("UPDATE preferences_locale SET date_format = 'MM/dd/yyyy'")
        End Try
    End Sub

    <Fact>
    Public Sub SavesBillingDefaults()
        Dim before = Query("SELECT invoice_number FROM invoice_defaults WHERE ol_client_id = 1")
        Dim number = CStr(1000 + New Random().Next(1, 8999))
        Dim user = Admin()
        user.Get("/Preference/BillingDefaults.aspx")
        Dim terms = Regex.Match(user.Html, "value=""([^""]*)"">30<").Groups(1).Value
        Try
            user.Post(New Dictionary(Of String, String) From {{"txtInvNo", number}, {"ddPaymentTerms", terms}, {"ddExpenseMarkup", "1"}, {"ddBillingPeriod", "Monthly"}, {"optShowProjectBalance", "optShowProjectBalance"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains("value=""" & number & """", user.Html)
            Assert.Equal(number, Query("SELECT invoice_number FROM invoice_defaults WHERE ol_client_id = 1"))
            Assert.Equal(terms, Query("SELECT payment_terms_days FROM invoice_defaults WHERE ol_client_id = 1").ToString)
        Finally
            Query("UPDATE invoice_defaults SET invoice_number = @n, payment_terms_days = NULL, expense_markup_use_percent = NULL, billing_period_timespan = NULL, expense_markup = NULL, timer_round_to_minutes = NULL, billing_eff_target_prcnt = NULL, pref_invoice_output = NULL WHERE ol_client_id = 1", "@n", before)
        End Try
    End Sub

    <Fact>
    Public Sub AddsAndEditsAnExpenseAccountCode()
        Dim name = "Mileage " & Unique()
        Dim user = Admin()
        user.Get("/Preference/BillingAccounting.aspx")
        user.Post(New Dictionary(Of String, String), imageButton:="btnAddRecord")
        Dim row = EmptyTextBox(user.Html, "txtname").Replace("txtname", "")
        Try
            user.Post(New Dictionary(Of String, String) From {{row & "txtname", name}, {row & "txtPrice", "0.65"}, {row & "txtQuantity", "10"}, {row & "chkEmpReimb", "on"}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})

            Assert.Contains(name, user.Html)
            Assert.Equal("10|1|expense", Query("SELECT CAST(default_quantity AS varchar(10)) + '|' + CAST(emp_reimbursable AS varchar(10)) + '|' + account_type FROM account_code WHERE name = @n", "@n", name))
        Finally
            Query("DELETE FROM account_code WHERE account_type = 'expense' AND (name = @n OR name = '')", "@n", name)
        End Try
    End Sub

    <Fact>
    Public Sub AddsAWorkgroupAndAllowsAPrivilege()
        Dim name = "Group " & Unique()
        Dim user = Admin()
        user.Get("/Preference/WorkGroupSecurity.aspx")
        user.Post(New Dictionary(Of String, String), imageButton:="btnAddRecord")
        Dim row = EmptyTextBox(user.Html, "txtname").Replace("txtname", "")
        user.Post(New Dictionary(Of String, String) From {{row & "txtname", name}, {row & "hdnRowChanged", "RowChanged"}, {"__EVENTTARGET", "lnkSave"}})
        user.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {"__EVENTTARGET", "ddType"}})
        user.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {RowPrefix(user.Html, "gridPrivilege", ">Accounting<") & "chkAllowed", "on"}, {"__EVENTTARGET", "lnkSave"}})

        Assert.Contains("Privileges: " & name, user.Html)
        Assert.Equal("Accounting", Query("SELECT p.name FROM security_group g JOIN security_group_privilege gp ON gp.security_group_id = g.security_group_id JOIN security_privilege p ON p.security_privilege_id = gp.security_privilege_id WHERE g.name = @n AND gp.is_allowed = 1", "@n", name))
    End Sub

    <Fact>
    Public Sub NewUserLogsInAndIsRefusedWhatThePrivilegeDenies()
        Dim name = "User " & Unique()
        Dim logon = "u" & Unique()
        Dim admin = Preferences(New WebUser())
        admin.Get("/Preference/UsersDetails.aspx")
        admin.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", name & "^UT^" & logon & "^pw 15"}}, button:="btnDone")
        Assert.Contains(name, admin.Html)
        Assert.Equal("pw 15", Query("SELECT user_password FROM user_table WHERE user_logon = @l", "@l", logon))

        ' HR frame: the user is licensed
        admin.Get("/Preference/UsersHR.aspx")
        admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(admin.Html, name)(0)}})
        Dim row = RowPrefix(admin.Html, "gridUser", name)
        admin.Post(New Dictionary(Of String, String) From {{row & "chkLicensed", "on"}, {row & "hdnRowChanged", "RowChanged"}, {"hdngridUserUpdated", "True"}}, imageButton:="cmdSave")
        Assert.Equal("1", Query("SELECT CAST(is_licensed AS varchar(5)) FROM user_table WHERE user_logon = @l", "@l", logon))

        ' Security frame: the System privilege "Preferences" taken away
        admin.Get("/Preference/UsersSecurity.aspx")
        admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(admin.Html, name)(0)}})
        admin.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {"__EVENTTARGET", "ddType"}})
        admin.Post(New Dictionary(Of String, String) From {{"ddType", SystemCategory}, {RowPrefix(admin.Html, "gridPrivilege", ">Accounting<") & "chkAllowed", "on"}, {"__EVENTTARGET", "lnkSave"}})
        Assert.Equal("0", Query("SELECT CAST(usp.is_allowed AS varchar(5)) FROM user_security_privilege usp JOIN security_privilege p ON p.security_privilege_id = usp.security_privilege_id JOIN user_table u ON u.user_id = usp.user_id WHERE u.user_logon = @l AND p.name = 'Preferences'", "@l", logon))

        Dim newUser As New WebUser()
        newUser.LogIn(logon, "pw 15")
        Assert.Equal("/Main/Dashboard.aspx", newUser.Url.AbsolutePath)
        Preferences(newUser, False).Get("/Preference/UsersDetails.aspx")
        Assert.Contains(name, newUser.Html)
        ' the users list holds the user's own row only
        Assert.Single((From m As Match In Regex.Matches(newUser.Html, "gridUser\$ctl\d+\$hdnRowChanged") Select m.Value).Distinct())
        Assert.DoesNotContain("id=""btnNew""", newUser.Html)
    End Sub

    <Fact>
    Public Sub AUserLogonInUseIsRefusedWithTheCodesMessage()
        Dim name = "Dup " & Unique()
        Dim logon = "d" & Unique()
        NewUser(name, logon, "pw")
        Dim user = Admin()
        user.Get("/Preference/UsersDetails.aspx")

        user.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", "Other " & Unique() & "^OT^" & logon & "^pw"}}, button:="btnDone")

        Assert.Contains("The user login " & logon & " is already in use with another user account.", WebUtility.HtmlDecode(Regex.Unescape(user.Html)))
        Assert.Equal(1, CInt(Query("SELECT COUNT(*) FROM user_table WHERE user_logon = @l", "@l", logon)))
    End Sub

    ' ---- helpers ----

    Private Shared Function Unique() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>Logs Admin in and opens the preferences container, which the frames rely on.</summary>
    Private Shared Function Admin() As WebUser
        Return Preferences(New WebUser())
    End Function

    Private Shared Function Preferences(user As WebUser, Optional logIn As Boolean = True) As WebUser
        If logIn Then user.LogIn()
        user.Get("/Preference/Preference.aspx")
        Return user
    End Function

    ''' <summary>Adds a user through the users frame; returns its user_id.</summary>
    Private Shared Function NewUser(name As String, logon As String, password As String) As String
        Dim user = Admin()
        user.Get("/Preference/UsersDetails.aspx")
        user.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", name & "^XX^" & logon & "^" & password}}, button:="btnDone")
        Return Query("SELECT user_id FROM user_table WHERE user_logon = @l", "@l", logon).ToString
    End Function

    Private Shared Sub SaveDateFormat(user As WebUser, format As String)
        user.Get("/Preference/SystemFormats.aspx")
        Dim fields As New Dictionary(Of String, String) From {{"ddDateFormat", format}, {"__EVENTTARGET", "lnkSave"}}
        For Each list In {"ddPhoneNumberFormat", "ddCurrencyFormat", "ddTimeFormat"}
            Dim sel = Regex.Match(user.Html, "<select name=""" & list & """.*?</select>", RegexOptions.Singleline).Value
            fields(list) = WebUtility.HtmlDecode(Regex.Match(sel, "selected=""selected"" value=""([^""]*)""").Groups(1).Value)
        Next
        user.Post(fields)
        Assert.Equal(format, Query("SELECT date_format FROM preferences_locale WHERE ol_client_id = 1"))
    End Sub

    Private Shared Function StartDateOf(user As WebUser, name As String) As String
        user.Get("/Preference/UsersHR.aspx")
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", RowTargets(user.Html, name)(0)}})
        Return WebUtility.HtmlDecode(Regex.Match(Regex.Match(user.Html, "<input[^>]*name=""txtSDate""[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The name of the first text box of the given ID with no value (a row just added).</summary>
    Private Shared Function EmptyTextBox(html As String, id As String) As String
        For Each m As Match In Regex.Matches(html, "<input[^>]*>")
            Dim n = Regex.Match(m.Value, "name=""([^""]*\$" & id & ")""").Groups(1).Value
            If n <> "" AndAlso Not m.Value.Contains("value=") Then Return n
        Next
        Throw New Exception("no empty " & id)
    End Function

    Private Shared Function RowHtml(html As String, label As String) As String
        For Each m As Match In Regex.Matches(html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            If m.Value.Contains(label) Then Return m.Value
        Next
        Throw New Exception("no row " & label)
    End Function

    ''' <summary>The naming prefix of a grid row (e.g. "gridUser$ctl02$") that shows the label.</summary>
    Private Shared Function RowPrefix(html As String, grid As String, label As String) As String
        Return Regex.Match(RowHtml(html, label), Regex.Escape(grid) & "\$ctl\d+\$").Value
    End Function

    ''' <summary>The postback targets of a row's links (Select first, then Delete).</summary>
    Private Shared Function RowTargets(html As String, label As String) As List(Of String)
        Return (From m As Match In Regex.Matches(RowHtml(html, label), "__doPostBack\(&#39;([^&]*)&#39;") Select m.Groups(1).Value).ToList()
    End Function

    Private Shared Function Query(sql As String, ParamArray args() As Object) As Object
        Using cn As New SqlConnection(Stack.ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i = 0 To args.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Class

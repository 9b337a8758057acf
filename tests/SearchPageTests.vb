''' <summary>
''' The pages the code opens that the first commit lacked (the project, contact and RFI
''' searches, a user's default home screens, the admin folder browser), the report centre's
''' Search, the project list's My list and the redirects to it; the contact list's Find, Refind
''' and Print. Projects, contacts and RFIs are test data put in the database.
''' </summary>
Public Class SearchPageTests

    ''' <summary>
    ''' Reads the id of the user whose logon is Admin, which the tests that log in as Admin use as a
    ''' record's creator or filter owner.
    ''' </summary>
    Private Shared Function AdminId() As Guid
        Return CType(Exec("SELECT user_id FROM user_table WHERE user_logon = 'Admin'"), Guid)
    End Function

    ''' <summary>
    ''' Inserts an Active project with a fresh id, so every call adds a new row. When createdBy is
    ''' omitted the creator column gets DBNull, so only a project made with AdminId counts as the
    ''' signed-in user's own in My list.
    ''' </summary>
    Private Shared Function NewProject(number As String, name As String, Optional createdBy As Object = Nothing) As Guid
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, status, created_by_id, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p3, 1)",
             id, number, name, If(createdBy, DBNull.Value))
        Return id
    End Function

    ''' <summary>A contact with a billing address (a project's billing client must have one).</summary>
    Private Shared Function NewContact(name As String, company As String) As Guid
        ' The contact's name fills the name, display and last name columns, so a search on any of
        ' them finds it by the same text.
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name, clc_contact_name_display, last_name, company_name, ol_client_id) VALUES (@p0, @p1, @p1, @p1, @p2, 1)", id, name, company)
        ' The one address is flagged as billing, which lets the contact be assigned as a project's
        ' billing client.
        Exec("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (@p0, @p1, 1, 1, 1)", Guid.NewGuid(), id)
        Return id
    End Function

    ''' <summary>Posts the page back to its form's action, as a browser does (a search hands over to its list with Server.Transfer).</summary>
    Private Shared Function PostForm(user As WebUser, fields As Dictionary(Of String, String), Optional imageButton As String = Nothing) As String
        ' Takes the action of the first form in the current HTML. It is decoded because ampersands
        ' in the attribute arrive as entities, and it is resolved against the current URL because
        ' the action is usually relative.
        Dim action = Regex.Match(user.Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value
        user.Url = New Uri(user.Url, Net.WebUtility.HtmlDecode(action))
        Return user.Post(fields, imageButton:=imageButton)
    End Function

    ''' <summary>Opens a page that leads into the report centre, with the report centre's address of this machine set as the office would.</summary>
    Private Shared Function GetThroughReportCentre(user As WebUser, page As String) As String
        ' Keeps whatever report centre address was configured so the Finally block can put it back
        ' afterwards.
        Dim url = Exec("SELECT ParamValue FROM AOSTable WHERE ParamName = 'REPORTCENTER_URL'")
        Exec("DELETE FROM AOSTable WHERE ParamName = 'REPORTCENTER_URL'")
        ' Deletes before inserting so only one row holds the parameter, pointing at this site's
        ' own report centre.
        Exec("INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('REPORTCENTER_URL', @p0)", Stack.WebBase & "/ReportCenter/Default.aspx")
        Try
            Return user.Get(page)
        Finally
            ' Runs even when the request throws, so a failed test leaves the setting as it was.
            ' The saved value is reinserted only if there was one.
            Exec("DELETE FROM AOSTable WHERE ParamName = 'REPORTCENTER_URL'")
            If url IsNot Nothing Then Exec("INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('REPORTCENTER_URL', @p0)", url)
        End Try
    End Function

    ''' <summary>Presses the assign button of the list's row that shows the contact.</summary>
    Private Shared Sub Assign(user As WebUser, contactId As Guid)
        ' The lazy match starts at the contact's id and stops at the first assign button after it.
        ' That takes the button of this contact's row, not of a row listed further down.
        Dim row = Regex.Match(user.Html, contactId.ToString() & "[\s\S]*?name=""(gridContacts\$[^""]*\$cmdAssign)""")
        Assert.True(row.Success, "the contact is listed with its assign button")
        ' Posts no fields and names the image button, so the page runs the button's click handler,
        ' as pressing it would.
        PostForm(user, New Dictionary(Of String, String), row.Groups(1).Value)
    End Sub

    ''' <summary>
    ''' The search terms are prefixed with the test's tag, so only the projects made here can match.
    ''' </summary>
    <Fact>
    Public Sub ProjectFindFromTheRecordListsTheMatchesAndRefindKeepsTheCriteria()
        ' A name search for "tag Alpha" should list A1 and A2 but not B1; a number search for
        ' "tag-B" should list only B1.
        Dim tag = Unique("PS")
        Dim a1 = NewProject(tag & "-A1", tag & " Alpha one"), a2 = NewProject(tag & "-A2", tag & " Alpha two"), b1 = NewProject(tag & "-B1", tag & " Beta")
        Dim user = OpenProject(a1)

        user.Post(Fields("__EVENTTARGET", "lnkfind"))
        Assert.EndsWith("/Search/ProjectSearch.aspx", user.Url.AbsolutePath)
        Dim html = user.Post(Fields("txtproject_name", tag & " Alpha"), "btnsearch")
        Assert.Contains("ProjectDetailView.aspx?pid=" & a1.ToString(), html)
        Assert.Contains("ProjectDetailView.aspx?pid=" & a2.ToString(), html)
        Assert.DoesNotContain(b1.ToString(), html)

        user.Get("/Search/ProjectSearch.aspx?Page=Project")
        html = user.Post(Fields("txtproject_number", tag & "-B"), "btnsearch")
        Assert.Contains(b1.ToString(), html)
        Assert.DoesNotContain(a1.ToString(), html)

        ' Refind from a project view should bring back the criteria of the last search, the number
        ' tag-B, and not the earlier name search. The pattern accepts the id and value attributes
        ' in either order.
        user.Get("/Project/ProjectDetailView.aspx?pid=" & a1.ToString())
        user.Post(Fields("__EVENTTARGET", "lnkrefind"))
        Assert.Matches("id=""txtproject_number""[^>]*value=""" & tag & "-B""|value=""" & tag & "-B""[^>]*id=""txtproject_number""", user.Html)

        ' No project's number starts with tag-C, so the tag must not appear anywhere in the result
        ' page.
        html = user.Post(Fields("txtproject_number", tag & "-C"), "btnsearch")
        Assert.DoesNotContain(tag, html)
    End Sub

    ''' <summary>
    ''' Covers the contact list's Find and Refind. After the search, the URL stays on the search
    ''' page while the HTML is the list's, so Refind goes through PostForm.
    ''' </summary>
    <Fact>
    Public Sub ContactListFindListsTheMatchesAndRefindKeepsTheCriteria()
        Dim tag = Unique("CS")
        Dim ann = NewContact("Ann " & tag, tag & " Works"), bob = NewContact("Bob " & tag, tag & " Works"), cy = NewContact("Cy " & tag, tag & " Other")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactList.aspx?List=FindAll")

        user.Post(Fields("__EVENTTARGET", "lnkfind"))
        Assert.EndsWith("/Search/ContactSearch.aspx", user.Url.AbsolutePath)
        Dim html = user.Post(Fields("txtcompany_name", tag & " Works"), "btnsearch")
        Assert.Contains(ann.ToString(), html)
        Assert.Contains(bob.ToString(), html)
        Assert.DoesNotContain(cy.ToString(), html)

        PostForm(user, Fields("__EVENTTARGET", "lnkrefind"))
        Assert.Contains("value=""" & tag & " Works""", user.Html)
        ' Clears the company field that Refind filled in, so only the name criterion applies and
        ' just Cy matches.
        html = user.Post(Fields("txtcompany_name", "", "txtcontact_name", "Cy " & tag), "btnsearch")
        Assert.Contains(cy.ToString(), html)
        Assert.DoesNotContain(ann.ToString(), html)
    End Sub

    ''' <summary>
    ''' The printed report should hold only the contacts the list showed. Ann's company matches the
    ''' search and Bob's does not.
    ''' </summary>
    <Fact>
    Public Sub ContactListPrintPrintsTheContactsListed()
        Dim tag = Unique("CP")
        NewContact("Ann " & tag, tag & " Works")
        NewContact("Bob " & tag, tag & " Other")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Search/ContactSearch.aspx?Page=Contact")
        user.Post(Fields("txtcompany_name", tag & " Works"), "btnsearch")

        PostForm(user, Fields("__EVENTTARGET", "lnkPrint"))
        ' The list answers Print with a window.open script. The path after the leading ".." is
        ' taken as a site-relative address.
        Dim window = Regex.Match(user.Html, "window\.open\('\.\.(/Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_Contact\+List)'")
        Assert.True(window.Success, "the contact list report opens in the report centre")
        Dim document = GetThroughReportCentre(user, window.Groups(1).Value)
        Assert.Contains("Ann " & tag, document)
        Assert.DoesNotContain("Bob " & tag, document)
    End Sub

    ''' <summary>
    ''' The reassign button is a script that sets the parent window's location. The page is decoded
    ''' first so the quotes in the script can be matched.
    ''' </summary>
    <Fact>
    Public Sub ReassigningTheBillingClientFindsTheContactAndAssignsIt()
        Dim tag = Unique("RB")
        Dim project = NewProject(tag, tag & " project")
        Dim client = NewContact("Client " & tag, tag & " Builders")
        Dim user = OpenProject(project)
        Dim reassign = Regex.Match(Net.WebUtility.HtmlDecode(user.Get("/Project/ProjectDetails.aspx")), "parent\.window\.location = '\.\.(/Search/ContactSearch\.aspx\?[^']*)'")
        Assert.True(reassign.Success, "the reassign button opens the contact search")

        user.Get(reassign.Groups(1).Value)
        user.Post(Fields("txtcompany_name", tag & " Builders"), "btnsearch")
        Assign(user, client)

        ' Success means the project's contact_id now holds the chosen contact and the browser is
        ' back on the project view.
        Assert.Equal(client, CType(Exec("SELECT contact_id FROM project WHERE project_id = @p0", project), Guid))
        Assert.Contains("ProjectDetailView.aspx", user.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub AssigningOthersToAnEventFindsTheContactAndMakesItAnAttendee()
        Dim tag = Unique("EA")
        Dim guest = NewContact("Guest " & tag, tag & " Guests")
        Dim eventId = CInt(Exec("INSERT INTO event (name, start_datetime, end_datetime, ol_client_id) VALUES (@p0, @p1, @p1, 1); SELECT @@IDENTITY", tag, Date.Today))
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Search/ContactSearch.aspx?Page=Calendar&pEventID=" & eventId & "&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & eventId & "~Page=Calendar")

        user.Post(Fields("txtcontact_name", "Guest " & tag), "btnsearch")
        Assign(user, guest)

        ' Exactly one attendee row should link this event and contact.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND contact_id = @p1", eventId, guest.ToString())))
    End Sub

    ''' <summary>
    ''' Inserts a status value for the RFIs to refer to, then three RFIs numbered tag-1, tag-2 and
    ''' tag-9, all with the description "about " plus the number.
    ''' </summary>
    <Fact>
    Public Sub RfiListReturnsToTheRfiSearchWhichListsTheMatches()
        Dim tag = Unique("RS")
        Dim statusId = Guid.NewGuid()
        Exec("INSERT INTO value_lists_values (vl_values_id, description, vl_id, ol_client_id) VALUES (@p0, 'Open', 27, 1)", statusId)
        Dim ids As New List(Of Guid)
        For Each number In {tag & "-1", tag & "-2", tag & "-9"}
            Dim id = Guid.NewGuid()
            ids.Add(id)
            Exec("INSERT INTO rfi (rfi_id, rfi_number, description, status_id, created_by_id, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, 1)", id, number, "about " & number, statusId, AdminId())
        Next
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Search/RFISearch.aspx?Page=Project")
        ' The number search for tag-9 should list only ids(2).
        Dim html = user.Post(Fields("txtrfi_number", tag & "-9"), "btnsearch")
        Assert.Contains("RFI_ID=" & ids(2).ToString(), html)
        Assert.DoesNotContain("RFI_ID=" & ids(0).ToString(), html)

        ' Return on the list has to reopen the RFI search. The common description prefix "about
        ' tag-" then matches every RFI made here, including ids(0) and ids(1).
        PostForm(user, Fields("__EVENTTARGET", "lnk_return"))
        Assert.EndsWith("/Search/RFISearch.aspx", user.Url.AbsolutePath)
        html = user.Post(Fields("txtdescription", "about " & tag & "-"), "btnsearch")
        Assert.Contains("RFI_ID=" & ids(0).ToString(), html)
        Assert.Contains("RFI_ID=" & ids(1).ToString(), html)
    End Sub

    ''' <summary>
    ''' Adds a user through the users page, with its details joined by carets in the hidden field
    ''' the page reads. The new row's id is then looked up by logon.
    ''' </summary>
    <Fact>
    Public Sub TheUsersDefaultHomeScreensAreTheOnesTicked()
        Dim logon = Unique("hs")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Preference/Preference.aspx")
        user.Get("/Preference/UsersDetails.aspx")
        user.Post(Fields("hdnUserDetails", logon & "^HS^" & logon & "^pw"), "btnDone")
        Dim userId = CType(Exec("SELECT user_id FROM user_table WHERE user_logon = @p0", logon), Guid)
        user.Get("/Preference/UsersDashboards.aspx")
        ' Finds the table row whose cell text is exactly the new logon. The negative lookahead
        ' stops the match from crossing into an earlier row.
        Dim row = Regex.Match(user.Html, "<tr(?:(?!</tr>)[\s\S])*?>" & logon & "<[\s\S]*?</tr>").Value
        ' The postback target is between &#39; entities, the encoded quotes of the __doPostBack
        ' call. Posting it selects that user before cmdDefault is pressed.
        user.Post(Fields("__EVENTTARGET", Regex.Match(row, "__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value))
        user.Post(New Dictionary(Of String, String), imageButton:="cmdDefault")
        Dim window = Regex.Match(user.Html, "window\.open\('(UsersDashBoardsDefault\.aspx\?UserID=[^']*)'")
        Assert.True(window.Success, "the default home screens window opens")

        Dim html = user.Get("/Preference/" & window.Groups(1).Value)
        Assert.Contains(userId.ToString(), window.Groups(1).Value)
        ' Maps each home screen's name in the cell before a checkbox to that checkbox's field
        ' name. The window is expected to offer seven.
        Dim boxes = Regex.Matches(html, "<td>(\w+)</td><td><input[^>]*name=""([^""]*chkDefault)""").Cast(Of Match)().ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
        Assert.Equal(7, boxes.Count)
        ' Only News and Dashboard are sent as "on". Unticked boxes are left out, as a browser
        ' would leave them, so exactly those two should be saved as the user's system home rows.
        user.Post(Fields(boxes("News"), "on", boxes("Dashboard"), "on"), "btnSave")

        Assert.Equal(2, CInt(Exec("SELECT COUNT(*) FROM home WHERE user_id = @p0 AND flag_system = 1", userId)))
        Assert.Equal(2, CInt(Exec("SELECT COUNT(*) FROM home WHERE user_id = @p0 AND flag_system = 1 AND home_name IN ('News', 'Dashboard')", userId)))
    End Sub

    <Fact>
    Public Sub TheFolderBrowserWritesTheChosenFolderIntoTheSettingsField()
        ' A temp folder with a Templates subfolder gives the browser a known path to walk down.
        Dim folder = Path.Combine(Path.GetTempPath(), Unique("fl"))
        Directory.CreateDirectory(Path.Combine(folder, "Templates"))
        Dim settings = Path.Combine(Stack.Root, "005_ArchiOfficeAdmin", "src", "Setting", "AO2016Setting.ini")
        ' The settings file's text is kept here and written back in Finally, so whatever the admin
        ' pages write to it does not outlast the test.
        Dim kept = File.ReadAllText(settings)
        Try
            Dim user As New WebUser()
            user.Get("/Admin/frmNewdatabase.aspx?Mode=OPEN&DataProviderType=SQL")
            user.Post(Fields("txtDatabaseName", "AO2016", "txtSQLServerName", Stack.TdsServer, "txtSQLUserID", "sa", "txtSQLPassword", "sa", "chkAuthenticationMode", "0"), "cmdOK")
            Dim browse = Regex.Match(Net.WebUtility.HtmlDecode(user.Html), "window\.open\('(folderlist\.aspx\?[^']*txtBox=txtTemplateLocation[^']*)'")
            Assert.True(browse.Success, "Browse opens the folder list")
            Dim html = user.Get("/Admin/" & browse.Groups(1).Value)
            ' Builds each folder from the root down. For example, C:\Temp\fl1 gives C:\, C:\Temp,
            ' C:\Temp\fl1 and then C:\Temp\fl1\Templates.
            Dim steps As New List(Of String) From {Path.GetPathRoot(folder)}
            For Each part In folder.Substring(steps(0).Length).Split(Path.DirectorySeparatorChar)
                steps.Add(Path.Combine(steps.Last(), part))
            Next
            steps.Add(Path.Combine(folder, "Templates"))
            ' Each step must be offered as a list value before it is chosen with an autopostback
            ' of lstFolders, and that postback shows the next level.
            For Each s In steps
                Assert.Contains("value=""" & s & """", html)
                html = user.Post(Fields("__EVENTTARGET", "lstFolders", "lstFolders", s))
            Next

            html = user.Post(New Dictionary(Of String, String), "btnSelect")
            ' The chosen path is written into the opener's field as a JavaScript string, so each
            ' backslash appears doubled.
            Assert.Contains("getElementById('txtTemplateLocation').value = '" & Path.Combine(folder, "Templates").Replace("\", "\\") & "'", html)
        Finally
            File.WriteAllText(settings, kept)
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>Searches projects in the window the report centre's Search opened; returns the page.</summary>
    Private Shared Function SearchFromReportCentre(user As WebUser, window As Uri, name As String) As String
        ' Only the path and query are used, so the request goes to this site through the same
        ' session.
        user.Get(window.PathAndQuery)
        Return user.Post(Fields("txtproject_name", name), "btnsearch")
    End Function

    <Fact>
    Public Sub TheReportCentresSearchLeavesTheProjectsFoundAsTheReportsFoundSet()
        Dim tag = Unique("RC")
        NewProject(tag & "-1", tag & " one")
        NewProject(tag & "-2", tag & " two")
        ' Keeps the id of Admin's filter row for the Project Summary report. The Finally block
        ' clears its found set, so later runs start without one.
        Dim filters = Exec("SELECT report_filters_id FROM report_filters f JOIN report r ON r.report_id = f.report_id WHERE r.name = 'Project Summary' AND f.user_id = @p0", AdminId())
        Try
            Dim user As New WebUser()
            user.LogIn()
            GetThroughReportCentre(user, "/Main/ReportCenter.aspx?LoadApp=ReportCenter")
            ' Takes the tree's postback argument for the Project Summary node. Posting it selects
            ' that report before its Search button is pressed.
            Dim node = Regex.Match(user.Html, "__doPostBack\(&#39;tvStandardReports&#39;,&#39;([^&]+)&#39;\)""[^>]*>Project Summary<").Groups(1).Value
            user.Post(Fields("__EVENTTARGET", "tvStandardReports", "__EVENTARGUMENT", node))
            user.Post(New Dictionary(Of String, String), "btnSearch")
            Dim open = Regex.Match(user.Html, "window\.open\('([^']*)','Search'")
            Assert.True(open.Success, "Search opens the search window")
            Dim window As New Uri(user.Url, open.Groups(1).Value)
            Assert.Equal("/Search/ProjectSearch.aspx", window.AbsolutePath)

            ' Two of this test's projects match the tag. The page reports two records, and two are
            ' stored as the filter's found set size, which the report list then shows.
            Assert.Contains("fp_SetRecordCount(2)", SearchFromReportCentre(user, window, tag))
            Assert.Equal(2, CInt(Exec("SELECT foundset_size FROM report_filters WHERE report_filters_id = @p0", filters)))
            user.Get("/ReportCenter/ReportCenter/Reports.aspx")
            user.Post(Fields("__EVENTTARGET", "tvStandardReports", "__EVENTARGUMENT", node))
            Assert.Contains("2 Records found", user.Html)

            ' A search matching nothing has to overwrite the stored size with 0, not keep the
            ' earlier 2.
            Assert.Contains("fp_SetRecordCount(0)", SearchFromReportCentre(user, window, tag & " none"))
            Assert.Equal(0, CInt(Exec("SELECT foundset_size FROM report_filters WHERE report_filters_id = @p0", filters)))
        Finally
            Exec("UPDATE report_filters SET foundset_pks = NULL, foundset_size = NULL WHERE report_filters_id = @p0", filters)
        End Try
    End Sub

    ''' <summary>
    ''' Each WebUser signs in separately, so the two searches run in different sessions.
    ''' </summary>
    <Fact>
    Public Sub ASearchWindowOfTheReportCentreInAnotherSessionLeavesAUsersSearchListingItsMatches()
        Dim tag = Unique("RS")
        Dim project = NewProject(tag & "-1", tag & " one")
        ' two people signed in at once, each in a browser of their own
        Dim other As New WebUser(), user As New WebUser()
        For Each u In {other, user}
            u.Get("/Default.aspx")
            u.Post(Fields("txtUserName", "Admin", "txtPassword", "Admin"), imageButton:="ibOk")
        Next
        ' The other session opens the project search with a report id, as the report centre's
        ' window does. The user's own plain search must still list its project links.
        other.Get("/Search/ProjectSearch.aspx?ReportID=" & Guid.NewGuid().ToString())

        user.Get("/Search/ProjectSearch.aspx?Page=Project")
        Dim html = user.Post(Fields("txtproject_name", tag), "btnsearch")

        Assert.Contains("ProjectDetailView.aspx?pid=" & project.ToString(), html)
    End Sub

    <Fact>
    Public Sub MyListShowsTheUsersOwnProjects()
        Dim tag = Unique("ML")
        ' Mine is created by Admin, the user who signs in; the other project has a random creator,
        ' so My list should show only mine.
        Dim mine = NewProject(tag & "-M", tag & " mine", AdminId()), others = NewProject(tag & "-O", tag & " others", Guid.NewGuid())
        Dim user = OpenProject(mine)

        Dim html = user.Post(Fields("__EVENTTARGET", "lnkcmd_mylist"))

        Assert.Contains(mine.ToString(), html)
        Assert.DoesNotContain(others.ToString(), html)
    End Sub

    ''' <summary>
    ''' Each listed page is opened with no project chosen. The assertion holds only if user.Url
    ''' reflects the page the redirect ends on.
    ''' </summary>
    <Theory>
    <InlineData("/ListForms/TransactionList.aspx")>
    <InlineData("/Billing/ProjectInvoicesList.aspx")>
    Public Sub WithoutAProjectTheBillingListsGoToTheProjectList(page As String)
        Dim user As New WebUser()
        user.Get("/Default.aspx")
        user.Post(Fields("txtUserName", "Admin", "txtPassword", "Admin"), imageButton:="ibOk")

        user.Get(page)

        Assert.Equal("/Project/ProjectList.aspx", user.Url.AbsolutePath)
    End Sub

End Class

''' <summary>
''' 001's new records: a new project from the dashboard and from the project record, its number
''' checked against the others, a new number that keeps the project's documents folder, a new
''' contact with its address tabs and communications (Contact/ContactEdit.aspx and the
''' Contact/ContactAjax.ashx operations its script calls), and the dashboard's New, List and Find
''' links.
''' </summary>
Public Class NewRecordTests

    ''' <summary>
    ''' The pattern needs the id attribute to come before the value attribute inside the same tag,
    ''' and the id is spliced in unescaped, so a "$" or "." in it acts as regex syntax. The value
    ''' comes back as written in the markup, with no HTML entities decoded. A missing element fails
    ''' the test with "no " and the id.
    ''' </summary>
    Private Shared Function Hidden(html As String, id As String) As String
        Dim m = Regex.Match(html, "id=""" & id & """[^>]*value=""([^""]*)""")
        Assert.True(m.Success, "no " & id)
        Return m.Groups(1).Value
    End Function

    ''' <summary>A project with a number, as the Details tab leaves it; returns its id.</summary>
    Private Shared Function NewProject(number As String) As Guid
        Dim id = Guid.NewGuid()
        ' The name is always "Project " & number, which the duplicate-name check below depends on.
        ' Status 'Active' and ol_client_id 1 match the client whose preferences the other tests
        ' read and change.
        Exec("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', 1)", id, number, "Project " & number)
        Return id
    End Function

    ''' <summary>Posts the fields to a handler of the site as the page's script does; its answer.</summary>
    Private Shared Function Ajax(user As WebUser, url As String, ParamArray pairs() As String) As String
        ' No page is loaded for the handler, so its address is set on the user directly. Html is
        ' emptied first so no markup from the previously shown page remains on the user when the
        ' answer comes back.
        user.Url = New Uri(WebBase & url)
        user.Html = ""
        Return user.Post(Fields(pairs))
    End Function

    ''' <summary>The address tab the contact page shows.</summary>
    Private Shared Function ShownTab(html As String) As String
        ' The lazy match runs from the ddTab select to the first option written exactly as
        ' selected="selected" followed by value. It returns that option's value, which is an
        ' address id (see the Guid.Parse below). A failed match yields "".
        Return Regex.Match(html, "name=""ddTab""[\s\S]*?<option selected=""selected"" value=""([^""]+)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub NewProjectsFromTheDashboardAndTheRecordOpenOnTheirDetailsTab()
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Main/Dashboard.aspx")
        ' A dashboard link is clicked by posting its control name as __EVENTTARGET. The page then
        ' redirects to the project record on its Details tab.
        user.Post(Fields("__EVENTTARGET", "LinkButton4"))
        Assert.EndsWith("/Project/ProjectDetailView.aspx?page=Project&_setTab=ProjectDetails", user.Url.PathAndQuery)
        ' The project row already exists at this point, before any number is typed. Its id comes
        ' back in hdncurrentID.
        Dim first = Guid.Parse(Hidden(user.Html, "hdncurrentID"))
        Assert.Contains("show_Page('ProjectDetails.aspx','detailstab');", user.Html)

        ' lnknew on the open record creates a second project and makes it the current one.
        user.Post(Fields("__EVENTTARGET", "lnknew"))
        Dim second = Guid.Parse(Hidden(user.Html, "hdncurrentID"))
        Assert.NotEqual(first, second)
        ' Each of the two new projects must be Active and have exactly one project_bill row.
        For Each id In {first, second}
            Assert.Equal("Active", Exec("SELECT status FROM project WHERE project_id=@p0", id))
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM project_bill WHERE project_id=@p0", id)))
        Next

        ' the user types the number and name on the Details tab
        Dim number = Unique("NP")
        user.Get("/Project/ProjectDetails.aspx")
        ' The number and name land on the second project, not the first, because the Details tab
        ' saves to the project currently held for the user.
        user.Post(Fields("txtPrjNo", number, "txtPrjName", "Name " & number), button:="btnYes")
        Assert.Equal(number, Exec("SELECT project_number FROM project WHERE project_id=@p0", second))
        Assert.Equal("Name " & number, Exec("SELECT project_name FROM project WHERE project_id=@p0", second))
    End Sub

    <Fact>
    Public Sub ANewProjectTakesTheNextNumberOfThePreferencesAndMovesItOn()
        Dim user As New WebUser()
        user.LogIn()
        ' The trailing "-0041" gives the preferences counter digits to advance. The old value is
        ' kept so the Finally block can restore it.
        Dim number = Unique("NN") & "-0041", before = Exec("SELECT project_number FROM preferences WHERE ol_client_id=1")
        Exec("UPDATE preferences SET project_number=@p0 WHERE ol_client_id=1", number)
        Try
            user.Get("/Main/Dashboard.aspx")
            user.Post(Fields("__EVENTTARGET", "LinkButton4"))
            ' The new project takes the preferences number as it stands.
            Assert.Equal(number, Exec("SELECT project_number FROM project WHERE project_id=@p0", Guid.Parse(Hidden(user.Html, "hdncurrentID"))))
            ' The counter moves on by one and keeps its zero padding: "-0041" becomes "-0042".
            Assert.Equal(number.Replace("-0041", "-0042"), Exec("SELECT project_number FROM preferences WHERE ol_client_id=1"))
        Finally
            ' Restores the shared preferences row even if an assert failed, so other tests see the
            ' counter as it was.
            Exec("UPDATE preferences SET project_number=@p0 WHERE ol_client_id=1", before)
        End Try
    End Sub

    <Fact>
    Public Sub TheNumberCheckAnswersANameInUseAndLeavesOutWhatIsNotSent()
        Dim number = Unique("PU")
        ' The project is created only so that its name, "Project " & number, is already in use.
        NewProject(number)
        Dim user As New WebUser()
        user.LogIn()
        Const check As String = "/Project/ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate"
        ' the pages' script sends "undefined" for a number or name that did not change
        Assert.Equal("", Ajax(user, check, "pnum", "undefined", "pname", "undefined"))
        Assert.Equal("This Project Name already exists", Ajax(user, check, "pnum", "undefined", "pname", "Project " & number))
        ' A backslash in the number is rejected. StartsWith is used because the message goes on
        ' past this text.
        Assert.StartsWith("The Project Number cannot contain restricted characters", Ajax(user, check, "pnum", "A\B", "pname", "undefined"))
    End Sub

    <Fact>
    Public Sub ARenumberedProjectKeepsItsDocumentsFolder()
        Dim number = Unique("RN")
        Dim id = NewProject(number)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDocuments.aspx")
        ' "sel|0" selects the root node of the documents tree, so the new folder is added under
        ' it.
        user.Post(Fields("__EVENTTARGET", "tvDocuments", "__EVENTARGUMENT", "sel|0"))
        user.Post(Fields("__EVENTTARGET", "cmdAddRoot", "hdnNewFolder", "Drawings"))
        ' The folder is looked up by the document row that cmdAddRoot made for it.
        Dim folder = Exec("SELECT document_id FROM document WHERE clc_project_id=@p0 AND title='Drawings'", id)

        ' Yes: the folder is renamed with the number
        user.Get("/Project/ProjectDetails.aspx")
        user.Post(Fields("txtPrjNo", number & "-2", "txtPrjName", "Project " & number), button:="btnYes")
        ' Yes renames the project's folder to the new number: RN… becomes RN…-2.
        Assert.Equal(number & "-2", Exec("SELECT folder FROM project WHERE project_id=@p0", id))
        ' Backslashes become slashes so the suffix check works whatever separator the stored path
        ' uses.
        Dim path = CStr(Exec("SELECT file_unc_path FROM document WHERE document_id=@p0", folder)).Replace("\", "/")
        Assert.EndsWith("/" & number & "-2/Drawings", path)
        ' The folder must exist on disk under its new name, not only in the database.
        Assert.True(Directory.Exists(path))
        Assert.Contains("Drawings", user.Get("/Project/ProjectDocuments.aspx"))

        ' No: the folder keeps its name
        user.Get("/Project/ProjectDetails.aspx")
        ' No changes the number to "-3" but leaves folder at "-2". The documents tab still lists
        ' Drawings from there.
        user.Post(Fields("txtPrjNo", number & "-3", "txtPrjName", "Project " & number), button:="btnNo")
        Assert.Equal(number & "-3", Exec("SELECT project_number FROM project WHERE project_id=@p0", id))
        Assert.Equal(number & "-2", Exec("SELECT folder FROM project WHERE project_id=@p0", id))
        Assert.Contains("Drawings", user.Get("/Project/ProjectDocuments.aspx"))
    End Sub

    ''' <summary>A new contact from the dashboard's New link; returns its id.</summary>
    Private Shared Function NewContact(user As WebUser) As Guid
        user.Get("/Main/Dashboard.aspx")
        ' LinkButton1 creates the contact and opens ContactEdit with the new id in the query
        ' string. The same id is kept in hiddenContactId.
        user.Post(Fields("__EVENTTARGET", "LinkButton1"))
        Assert.Contains("/Contact/ContactEdit.aspx?Page=Contact&ContactId=", user.Url.PathAndQuery)
        Return Guid.Parse(Hidden(user.Html, "hiddenContactId"))
    End Function

    <Fact>
    Public Sub ANewContactGetsItsNameAddressAndCommunications()
        Dim user As New WebUser()
        user.LogIn()
        Dim id = NewContact(user)
        ' The number of entries in value list 19 sets how many address tabs a new contact gets. An
        ' empty list would make the counts below trivially equal, hence the guard.
        Dim tabs = CInt(Exec("SELECT COUNT(*) FROM value_lists_values WHERE vl_id=19"))
        Assert.True(tabs > 0, "no address tabs in value list 19")
        Assert.Equal(tabs, CInt(Exec("SELECT COUNT(*) FROM address WHERE contact_id=@p0", id)))
        ' There is one communication row per tab for each type whose addflag is nonzero. For
        ' example, 3 tabs and 2 such types give 6 rows.
        Assert.Equal(tabs * CInt(Exec("SELECT COUNT(*) FROM pref_communication_types WHERE addflag <> 0")), CInt(Exec("SELECT COUNT(*) FROM communications WHERE contact_id=@p0", id)))

        Dim last = Unique("Muster")
        ' The handler answers with first, middle and last name joined by "|". The middle name is
        ' empty, giving "Anna||" & last.
        Assert.Equal("Anna||" & last, Ajax(user, "/Contact/ContactAjax.ashx?operation=SAVENEWCONTACTNAME",
                                              "hiddenContactId", id.ToString(), "CFN", "Anna", "CMI", "", "CLN", last, "IsSave", "true", "Clc_Name", "Anna " & last))
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id.ToString())
        ' The field name of the communication grid's ctl02 row is read from the page, so the post
        ' names it exactly as the browser would.
        Dim description = Regex.Match(user.Html, "name=""(gridCommunication\$ctl02\$txtDescription)""").Groups(1).Value
        ' ddTab is posted with the tab the page shows. On a new contact that is tab 1, where the
        ' asserts below look for the city and the communication.
        user.Post(Fields("ddTab", ShownTab(user.Html), "txtCompany", "Muster AG", "txtAddress1", "Gasse 1", "txtCity", "Bern", description, "anna@example.test", "__EVENTTARGET", "lnkSave"))

        ' The stored contact_name joins first, middle and last with spaces. The empty middle name
        ' leaves two spaces.
        Assert.Equal("Anna  " & last, Exec("SELECT contact_name FROM contact WHERE contact_id=@p0", id))
        Assert.Equal("Muster AG", Exec("SELECT company_name FROM contact WHERE contact_id=@p0", id))
        Assert.Equal("Bern", Exec("SELECT city FROM address WHERE contact_id=@p0 AND tab_number=1", id))
        ' The join through address proves the communication was saved on tab 1, not merely for the
        ' contact.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM communications C INNER JOIN address A ON A.address_id=C.address_id WHERE A.tab_number=1 AND C.contact_id=@p0 AND C.description='anna@example.test'", id)))
    End Sub

    <Fact>
    Public Sub ContactAjaxKeepsTheActiveFlagBillingAddressAndTabsOfTheContactPage()
        Dim user As New WebUser()
        user.LogIn()
        Dim id = NewContact(user)
        Const op As String = "/Contact/ContactAjax.ashx?operation="

        ' the communication types the page leaves in the session
        Assert.Contains("""System_ID"":""4""", Ajax(user, op & "GETNEWCOMMUNICATIONTYPE", "Communication_type", "00000002-0000-0000-0000-000000000000"))

        ' a tab the user names, after the others
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id.ToString())
        ' btnAddTab adds the named tab and shows it, so ShownTab then returns the new address id.
        user.Post(Fields("hdnNewTabName", "Holiday"), button:="btnAddTab")
        Dim work = Guid.Parse(ShownTab(user.Html)), number = Hidden(user.Html, "hdnTabNumber")
        Assert.Equal("Holiday", Exec("SELECT tab_name FROM address WHERE address_id=@p0", work))
        ' The new tab's number equals the contact's address count, so it comes after all the
        ' default tabs. For example, 3 defaults make it tab 4.
        Assert.Equal(CInt(Exec("SELECT COUNT(*) FROM address WHERE contact_id=@p0", id)), CInt(number))

        ' Marking the contact active adds exactly one user_contact row.
        Assert.Equal("true", Ajax(user, op & "SAVECONTACTACTIVEINACTIVE", "hiddenContactId", id.ToString(), "clc_flag_active", "true", "selectedtab", ""))
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM user_contact WHERE contact_id=@p0", id)))
        ' The tab is named as "tb" plus its number. The flag goes onto that address, and the
        ' contact's clc_flag_billing becomes "yellow".
        Assert.Equal("true", Ajax(user, op & "SAVECONTACTBILLINGCHECKBOX", "hiddenContactId", id.ToString(), "ObjId", "chkBilling", "objFlag", "true", "selectedtab", "tb" & number))
        Assert.Equal(1, CInt(Exec("SELECT billing_flag FROM address WHERE address_id=@p0", work)))
        Assert.Equal("yellow", Exec("SELECT clc_flag_billing FROM contact WHERE contact_id=@p0", id))

        ' The rename handler answers with the new name.
        Assert.Equal("Office", Ajax(user, op & "RENAMEADDRESSTAB", "ContactId", id.ToString(), "adressid", work.ToString(), "tab_name", "Office"))
        Assert.Contains("""canDelete"":""yes""", Ajax(user, op & "CANDELETETAB", "ContactId", id.ToString(), "AddressId", work.ToString()))
        ' The invoice refers only to the contact, yet it blocks deleting the tab. The deletion
        ' rule is therefore judged per contact, not per address.
        Exec("INSERT INTO invoice (invoice_id, contact_id, ol_client_id) VALUES (@p0, @p1, 1)", Guid.NewGuid(), id)
        Assert.Contains("""canDelete"":""no""", Ajax(user, op & "CANDELETETAB", "ContactId", id.ToString(), "AddressId", work.ToString()))

        ' another tab, deleted with its communications
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id.ToString())
        user.Post(Fields("hdnNewTabName", "Spare"), button:="btnAddTab")
        Dim spare = ShownTab(user.Html)
        ' btnDeleteTab deletes the tab chosen in ddTab. Office, added earlier, must survive.
        user.Post(Fields("ddTab", spare), button:="btnDeleteTab")
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM address WHERE contact_id=@p0 AND tab_name='Spare'", id)))
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM address WHERE contact_id=@p0 AND tab_name='Office'", id)))
    End Sub

    <Fact>
    Public Sub ANewContactIsOfferedTheDefaultTabNames()
        Dim user As New WebUser()
        user.LogIn()
        ' the contact page of a new contact sends an empty id
        Assert.StartsWith("{""valuesLeft"":", Ajax(user, "/Contact/ContactAjax.ashx?operation=CHECKFORDEFAULTTABNAMES", "ContactId", ""))
    End Sub

    <Fact>
    Public Sub EachDashboardLinkOpensItsPage()
        Dim user As New WebUser()
        user.LogIn()
        ' The key is the dashboard control to post, and the value is the exact path and query
        ' expected after the redirect. "To%20Do" stays URL-encoded.
        Dim links As New Dictionary(Of String, String) From {
            {"LinkButton3", "/Contact/ContactList.aspx?Page=Contact"},
            {"LinkButton2", "/Search/ContactSearch.aspx?Page=Contact"},
            {"lnk_NewAppointment", "/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventType=Appointment"},
            {"lnk_ListAppointment", "/Cal/EventList.aspx?Page=Calendar"},
            {"lnk_FindAppointment", "/Cal/CalendarEventSearch.aspx?Page=Calendar"},
            {"lnk_NewTE", "/TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail"},
            {"lnk_FindTE", "/TimeExpense/TimeSearch.aspx?Page=Time"},
            {"LinkButton6", "/Project/ProjectList.aspx?ListType=List&Page=Project"},
            {"LinkButton5", "/Search/ProjectSearch.aspx?Page=Project&requestFrom=../Project/ProjectDetailView.aspx&cancel=detailstab"},
            {"lnk_NewToDo", "/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventType=To%20Do"},
            {"lnk_ListToDo", "/Cal/EventList.aspx?Page=Calendar"},
            {"lnk_FindToDo", "/Cal/CalendarEventSearch.aspx?Page=Calendar"}}
        For Each link In links
            ' Each click navigates away from the dashboard, so the dashboard is loaded again
            ' before every link.
            user.Get("/Main/Dashboard.aspx")
            user.Post(Fields("__EVENTTARGET", link.Key))
            Assert.Equal(link.Value, user.Url.PathAndQuery)
            ' A page that fails with an error title still lands on the right URL. That case is
            ' caught here.
            Assert.DoesNotMatch("<title>\s*Error \d+", user.Html)
        Next
    End Sub
End Class

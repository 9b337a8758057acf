''' <summary>
''' Pictures uploaded on the contact, document and user pages are served by the site, and a
''' contact's projects tab adds the project picked in both its lists; the contact's name, events
''' and pictures, and the lists' counts, as the pages' script posts them.
''' </summary>
Public Class ContactTests

    ''' <summary>A 4 x 3 PNG.</summary>
    Private Shared ReadOnly Picture As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAQAAAADCAIAAAA7ljmRAAAAEElEQVR4nGP4z8AARww4OQD1MQv1NXv7ggAAAABJRU5ErkJggg==")

    ''' <summary>The bytes the site answers for the src of the page's image imageId, as a browser reads it (backslashes as slashes).</summary>
    Private Shared Function ImageOf(user As WebUser, imageId As String) As Byte()
        ' The pattern is built from imageId, so it only matches an img tag whose id attribute
        ' comes directly before its src. When nothing matches, Groups(1).Value is the empty
        ' string, which the next assertion rejects before any request goes out.
        Dim src = Regex.Match(user.Html, "<img id=""" & imageId & """ src=""([^""]+)""").Groups(1).Value
        Assert.NotEqual("", src)
        ' The src is resolved against the page last loaded, so a relative path works as it would
        ' in a browser once its backslashes are turned into slashes.
        Dim response = user.Client.GetAsync(New Uri(user.Url, src.Replace("\", "/"))).Result
        ' Any status other than 200 fails here, so callers only ever compare bytes the site
        ' actually served.
        Assert.Equal(Net.HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsByteArrayAsync().Result
    End Function

    <Fact>
    Public Sub UploadedPicturesAreServedBySite()
        ' The tag names the contact, the document's title and file, and the user that this test
        ' makes.
        Dim tag = Unique("Pic")
        Dim user As New WebUser()
        user.LogIn()

        ' the contact's logo on its miscellaneous tab
        Dim contactId = NewContact(tag)
        ' The tab's URL carries no contact id, so opening ContactEdit with the id first is what
        ' picks the contact that the miscellaneous tab shows and stores the upload against.
        user.Get("/Contact/ContactEdit.aspx?ContactId=" & contactId.ToString())
        user.Get("/Contact/Contact_Miscellaneous.aspx")
        ' The file goes up as a postback of UploadDoc through the fileUploaddocument input.
        user.PostFile(Fields("__EVENTTARGET", "UploadDoc", "__EVENTARGUMENT", ""), "fileUploaddocument", "picture.png", Picture)
        Assert.Equal(Picture, ImageOf(user, "LogoPic"))
        ' The stored name is the contact's id plus the upload's extension, so the upload's own
        ' name, picture.png, is not kept.
        Assert.Equal(contactId.ToString() & ".png", Stack.Exec("SELECT misc_image FROM contact WHERE contact_id = @p0", contactId))

        ' the thumbnail of an image document
        Dim file = Path.Combine(Path.GetTempPath(), tag & ".png")
        ' The document row below points at this file, so the file must exist before the thumbnail
        ' is asked for.
        IO.File.WriteAllBytes(file, Picture)
        Dim docId = Guid.NewGuid()
        ' @p1 fills both title and file_name, and clc_file_type 'Image' makes it an image
        ' document.
        Stack.Exec("INSERT INTO document (document_id, title, file_name, file_unc_path, clc_file_type, is_folder, ol_client_id) VALUES (@p0, @p1, @p1, @p2, 'Image', 0, 1)", docId, tag, file)
        ' A thumbnail.png left by an earlier run could be served and let the check below pass
        ' without a new one being made. File.Delete raises nothing when the file is absent.
        IO.File.Delete(Path.Combine(Stack.Root, "001_ArchiOffice", "src", "AOPhotos", "Thumbnails", "thumbnail.png")) ' the last one made
        user.Get("/Project/ProjectDocumentInfoView.aspx?docId=" & docId.ToString())
        user.Post(New Dictionary(Of String, String) From {{"loadThumbnailBtn", "loadThumbnailBtn"}})
        ' In a PNG the 8-byte signature is followed by the IHDR chunk's 4-byte length and 4-byte
        ' type. Bytes 16 to 19 therefore hold the big-endian width, and byte 19 is its low byte,
        ' so a thumbnail 4 pixels wide gives 4 here.
        Assert.Equal(4, ImageOf(user, "imgLoadDoc")(19)) ' the picture's width, from its PNG header
        Assert.Equal(1, CInt(Stack.Exec("SELECT thumbnail FROM document WHERE document_id = @p0", docId)))
        IO.File.Delete(file)

        ' a user's photo on the users' HR tab
        Dim userId = Guid.NewGuid(), hrId = Guid.NewGuid()
        ' The HR row and the user row point at each other through user_hr_id and user_id. The user
        ' reuses the contact made above, and the users' grid shows it under tag.
        Stack.Exec("INSERT INTO user_hr (user_hr_id, user_id, ol_client_id) VALUES (@p0, @p1, 1)", hrId, userId)
        Stack.Exec("INSERT INTO user_table (user_id, clc_user_name, user_hr_id, contact_id, status, is_active, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', 1, 1)", userId, tag, hrId, contactId)
        user.Get("/Preference/Preference.aspx")
        user.Get("/Preference/UsersHR.aspx")
        ' Singleline lets .*? cross line breaks. Being lazy, it stops at the first __doPostBack
        ' after the cell holding tag, so the group is that row's own select target, such as
        ' gridUser$ctl03$ctl00. &#39; is the page's encoded apostrophe.
        Dim selectRow = Regex.Match(user.Html, "fp_SelRow\(\d+\)"">" & tag & "</td>.*?__doPostBack\(&#39;(gridUser\$ctl\d+\$ctl00)&#39;", RegexOptions.Singleline).Groups(1).Value
        ' Posting the row's target selects that user, so cmdAddPicture then acts on this user's HR
        ' record.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", selectRow}, {"__EVENTARGUMENT", ""}})
        user.PostFile(Fields("cmdAddPicture", "cmdAddPicture"), "fuPicture", "picture.png", Picture)
        Assert.Equal(Picture, ImageOf(user, "imgPicture"))
        ' EndsWith is used because picture_image holds a path before the file name. The file is
        ' named after the user's id, not the HR row's.
        Assert.EndsWith(userId.ToString() & ".png", CStr(Stack.Exec("SELECT picture_image FROM user_hr WHERE user_hr_id = @p0", hrId)))
    End Sub

    <Fact>
    Public Sub ProjectsTabAddsTheProjectPickedInBothLists()
        Dim tag = Unique("CP")
        Dim contactId = NewContact(tag)
        ' projects whose client is the contact: the tab lists the projects linked to it of a client linked to them
        Dim projects = {"A", "B"}.Select(Function(n)
                                             Dim id = Guid.NewGuid()
                                             Stack.Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', 1)", id, tag & n, tag & " house " & n, contactId)
                                             Return id
                                         End Function).ToArray()
        Dim user As New WebUser()
        user.LogIn()
        ' The projects tab has no id in its URL either, so this request picks the contact for all
        ' the requests in the loop.
        user.Get("/Contact/ContactEdit.aspx?ContactId=" & contactId.ToString())

        For Each projectId In projects
            user.Get("/Contact/contact_projects.aspx")
            ' Both lists, the number list ddprjno and the name list ddprjname, carry the same
            ' project id, and the postback target is cmd_addProject.
            Dim html = user.Post(New Dictionary(Of String, String) From {
                {"ddprjno", projectId.ToString()}, {"ddprjname", projectId.ToString()}, {"__EVENTTARGET", "cmd_addProject"}, {"__EVENTARGUMENT", ""}})
            Assert.Contains("<td>" & projectId.ToString() & "</td>", html)
            ' Inside the ddprjname select, any run of unselected options may come first, but the
            ' selected option must be the project just added.
            Assert.Matches("<select name=""ddprjname""[^>]*>\s*(<option value=""[^""]*"">[^<]*</option>\s*)*<option selected=""selected"" value=""" & projectId.ToString() & """", html)
        Next
        ' One project_contact row per added project gives 2 after the loop.
        Assert.Equal(2, CInt(Stack.Exec("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", contactId)))

        ' the same project again adds no row
        user.Get("/Contact/contact_projects.aspx")
        ' Only the number list names the project here. The count staying at 2 shows that adding an
        ' already linked project inserts no row.
        user.Post(New Dictionary(Of String, String) From {{"ddprjno", projects(0).ToString()}, {"__EVENTTARGET", "cmd_addProject"}, {"__EVENTARGUMENT", ""}})
        Assert.Equal(2, CInt(Stack.Exec("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", contactId)))
    End Sub

    ''' <summary>The projects tab lists a project the contact is linked to whose client is another contact.</summary>
    <Fact>
    Public Sub ProjectsTabListsALinkedProjectOfAnotherClient()
        Dim tag = Unique("CO")
        Dim contactId = NewContact(tag), projectId = Guid.NewGuid()
        ' The project's client, its contact_id, is a second new contact. The only tie to contactId
        ' is therefore the project_contact row inserted next.
        Stack.Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id) VALUES (@p0, @p1, @p1, @p2, 'Active', 1)", projectId, tag, NewContact(tag & " client"))
        Stack.Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), projectId, contactId)
        ' OpenContact's user is already on this contact, so the page that Get returns is
        ' contactId's projects tab.
        Assert.Contains("<td>" & projectId.ToString() & "</td>", OpenContact(contactId).Get("/Contact/contact_projects.aspx"))
    End Sub

    ''' <summary>The documents tab keeps the user's saved sort (here by title) when a filter is changed.</summary>
    <Fact>
    Public Sub DocumentsTabKeepsItsSortWhenTheTypeFilterChanges()
        Dim tag = Unique("CD")
        Dim contactId = NewContact(tag), typeId = Guid.NewGuid()
        ' Titles sort A before B, while descriptions "2" and "1" sort B first. A list sorted by
        ' description would therefore fail the order checks.
        For Each doc In {({"A " & tag, "2"}), ({"B " & tag, "1"})}
            Dim docId = Guid.NewGuid()
            ' Both documents share typeId, so filtering by that type keeps both listed.
            Stack.Exec("INSERT INTO document (document_id, title, description, clc_file_type, clc_file_type_id, ol_client_id) VALUES (@p0, @p1, @p2, 'Document', @p3, 1)", docId, doc(0), doc(1), typeId)
            Stack.Exec("INSERT INTO document_contact (document_contact_id, contact_id, document_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), contactId, docId)
        Next
        ' The setting's name joins ContactDocumentSortOrder and the Admin user's id with a bar.
        Dim setting = "ContactDocumentSortOrder|" & Stack.Exec("SELECT user_id FROM user_table WHERE user_logon = 'Admin'").ToString()
        ' Deleting before inserting leaves exactly one row under this name, whatever an earlier
        ' run left behind.
        Stack.Exec("DELETE FROM AOSTable WHERE ParamName = @p0; INSERT INTO AOSTable (ParamName, ParamValue) VALUES (@p0, '2|gridHeaderSortASC|title ASC')", setting)
        Try
            Dim user = OpenContact(contactId)
            user.Get("/Contact/contact_documents.aspx")
            Assert.True(user.Html.IndexOf("A " & tag) < user.Html.IndexOf("B " & tag))
            ' Changing DDType posts back with the type filter set to typeId.
            user.Post(Fields("__EVENTTARGET", "DDType", "__EVENTARGUMENT", "", "DDType", typeId.ToString()))
            ' The > 0 check is needed because IndexOf gives -1 for missing text, and -1 would make
            ' the order comparison pass on its own.
            Assert.True(user.Html.IndexOf("A " & tag) > 0 AndAlso user.Html.IndexOf("A " & tag) < user.Html.IndexOf("B " & tag))
        Finally
            ' Removing the setting in Finally keeps this sort out of other tests even when an
            ' assertion fails.
            Stack.Exec("DELETE FROM AOSTable WHERE ParamName = @p0", setting)
        End Try
    End Sub

    ''' <summary>A new contact of that name opened on its tab (Contact/name.aspx).</summary>
    Private Shared Function OnContactTab(tab As String, name As String) As WebUser
        Dim user = OpenContact(NewContact(name))
        ' tab is a page name without its extension, so Contact_Event loads
        ' /Contact/Contact_Event.aspx.
        user.Get("/Contact/" & tab & ".aspx")
        Return user
    End Function

    <Fact>
    Public Sub ANameTypedBeforeAddOfAPhoneIsKept()
        Dim last = Unique("Name")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactList.aspx?Page=Contact&List=FindAll")
        ' The lnknew postback opens a blank contact form, whose hidden id is read next.
        user.Post(Fields("__EVENTTARGET", "lnknew", "__EVENTARGUMENT", ""))
        Dim id = Find(user.Html, "name=""hiddenContactId"" value=""([^""]+)""")
        ' The Phone option's value is the communication type id. It is used both to post the new
        ' line and to find that line in communications.
        Dim phone = Find(user.Html, "<option value=""([^""]+)"">Phone</option>")
        ' the form's submit saves the changed name first (fp_SaveContactName), then Add posts
        Dim ajax = user.Client.PostAsync(Stack.WebBase & "/Contact/ContactAjax.ashx?operation=SAVENEWCONTACTNAME",
            New Net.Http.FormUrlEncodedContent(Fields("hiddenContactId", id, "CFN", "Carla", "CMI", "", "CLN", last, "IsSave", "true", "Clc_Name", "Carla " & last))).Result
        Assert.Equal(Net.HttpStatusCode.OK, ajax.StatusCode)
        ' btnAddCommunication is posted with the name boxes still filled in.
        user.Post(Fields("txtFirstName", "Carla", "txtLastName", last, "ddNewCommunication", phone, "txtNewDescription", "555 0101"), button:="btnAddCommunication")
        user.Post(Fields("txtFirstName", "Carla", "txtLastName", last, "__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", ""))

        Assert.Equal(last, Stack.Exec("SELECT last_name FROM contact WHERE contact_id = @p0", Guid.Parse(id)))
        ' The description is looked up by both contact and Phone type, so a line stored under
        ' another type fails.
        Assert.Equal("555 0101", Stack.Exec("SELECT description FROM communications WHERE contact_id = @p0 AND communication_type_id = @p1", Guid.Parse(id), Guid.Parse(phone)))
    End Sub

    <Fact>
    Public Sub AnEventNeedsItsTypeAndDeletes()
        Dim title = Unique("Visit")
        Dim user = OnContactTab("Contact_Event", title)
        Dim typeId = Stack.Exec("SELECT event_type_id FROM event_type WHERE name = 'Appointment'").ToString()
        ' txt_Type starts empty, so this first add must be refused.
        Dim boxes = Fields("date_Entry", "12/15/2026", "txt_Start", "09:00 AM", "txt_hrs", "2", "txt_title", title, "txt_Type", "")
        user.Post(boxes, button:="bt_add")
        ' The refusal shows as the validation(); script in the answer, and no event row is
        ' written.
        Assert.Contains("validation();", user.Html)
        Assert.Equal(0, CInt(Stack.Exec("SELECT COUNT(*) FROM event WHERE name = @p0", title)))

        ' Both the typed name and the hidden type id are set before the second add.
        boxes("txt_Type") = "Appointment"
        boxes("Hidden_Type") = typeId
        user.Post(boxes, button:="bt_add")
        Assert.Equal(1, CInt(Stack.Exec("SELECT COUNT(*) FROM event WHERE name = @p0", title)))
        ' An otherwise empty form clicks the first cmd_delete image button that Find's pattern
        ' meets in the grid.
        user.Post(Fields(), imageButton:=Find(user.Html, "name=""(grid_event\$ctl\d+\$cmd_delete)"""))
        Assert.DoesNotContain("Server Error", user.Html)
        Assert.Equal(0, CInt(Stack.Exec("SELECT COUNT(*) FROM event WHERE name = @p0", title)))
    End Sub

    <Fact>
    Public Sub ALineItemsPictureIsChangedAndDeleted()
        Dim tag = Unique("Badge")
        Dim user = OnContactTab("Contact_Miscellaneous", tag)
        ' txt_Title is stored as the line item's field_name, which the next query uses to find the
        ' row.
        user.PostFile(Fields("__EVENTTARGET", "UploadLineItemPic", "__EVENTARGUMENT", "", "txt_Title", tag, "txt_Description", "front"), "fileUploaddocument", "a.png", Picture)
        Dim image = CStr(Stack.Exec("SELECT image FROM contact_misc WHERE field_name = @p0", tag))
        ' The image column holds only a file name, and the file lives under ContactMisc.
        Dim file = Path.Combine(Stack.Root, "001_ArchiOffice", "src", "AOPhotos", "ContactMisc", image)
        ' ChangePhoto(0) and DeletePhoto(0) post the row's index
        Dim other = Picture.Concat({CByte(0)}).ToArray()
        user.PostFile(Fields("__EVENTTARGET", "ChangePic", "__EVENTARGUMENT", "0"), "fileUploaddocument", "b.png", other)
        Assert.Equal(other, IO.File.ReadAllBytes(file))
        user.Post(Fields("__EVENTTARGET", "DeletePic", "__EVENTARGUMENT", "0"))
        ' DeletePic removes the file and empties the image column while the row stays.
        Assert.False(IO.File.Exists(file))
        Assert.Equal("", Stack.Exec("SELECT image FROM contact_misc WHERE field_name = @p0", tag).ToString())
    End Sub

    <Fact>
    Public Sub ListsGiveTheirCounts()
        Dim user As New WebUser()
        user.LogIn()
        ' the contact list hands its query to ContactAjax (gf_SetGridTotalRecords with 0)
        user.Get("/Contact/ContactList.aspx?Page=Contact&List=FindAll")
        ' The page writes 0 as its total, leaving the real count to the handler.
        Assert.Contains("gf_SetGridTotalRecords('gridContacts', 0, 25)", user.Html)
        ' The hidden field holds the list's SQL URL-encoded. It is passed on as it is and decoded
        ' only for the check below.
        Dim sql = Find(user.Html, "name=""hdnShowTotalRecordsSQL"" value=""([^""]+)""")
        Dim count = user.Client.GetStringAsync(Stack.WebBase & "/Contact/ContactAjax.ashx?operation=SHOWTOTALRECORDS&hdnShowTotalRecordsSQL=" & sql).Result
        ' Wrapping the SQL as a subquery with alias AO counts its rows directly, and the two
        ' counts are compared as strings.
        Assert.Equal(Stack.Exec("SELECT COUNT(*) FROM (" & Net.WebUtility.UrlDecode(sql) & ") AO").ToString(), count)
        ' A count of zero would make the equality above prove nothing.
        Assert.NotEqual("0", count)
        ' the list's script asks without the query: the page kept it in the session
        Assert.Equal(count, user.Client.GetStringAsync(Stack.WebBase & "/Contact/ContactAjax.ashx?operation=SHOWTOTALRECORDS").Result)
        ' a search's list (Server.Transfer) writes its count in a block of its own
        user.Get("/Search/NotesSearch.aspx")
        ' Posting btnsearch with no criteria runs the notes search.
        user.Post(Fields(), button:="btnsearch")
        ' The call must sit inside a CDATA block ending with //]]>, with any row count and 25.
        Assert.Matches("CDATA\[\s*gf_SetGridTotalRecords\('GrdNotesList', \d+, 25\)\s*//\]\]>", user.Html)
    End Sub

End Class

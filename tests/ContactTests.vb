''' <summary>
''' Issue 28: pictures uploaded on the contact, document and user pages are served by the site, and
''' a contact's projects tab adds the project picked in both its lists.
''' </summary>
Public Class ContactTests

    ''' <summary>A 4 x 3 PNG.</summary>
    Private Shared ReadOnly Picture As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAQAAAADCAIAAAA7ljmRAAAAEElEQVR4nGP4z8AARww4OQD1MQv1NXv7ggAAAABJRU5ErkJggg==")

    ''' <summary>The bytes the site answers for the src of the page's image imageId, as a browser reads it (backslashes as slashes).</summary>
    Private Shared Function ImageOf(user As WebUser, imageId As String) As Byte()
        Dim src = Regex.Match(user.Html, "<img id=""" & imageId & """ src=""([^""]+)""").Groups(1).Value
        Assert.NotEqual("", src)
        Dim response = user.Client.GetAsync(New Uri(user.Url, src.Replace("\", "/"))).Result
        Assert.Equal(Net.HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsByteArrayAsync().Result
    End Function

    <Fact>
    Public Sub UploadedPicturesAreServedBySite()
        Dim tag = Unique("Pic")
        Dim user As New WebUser()
        user.LogIn()

        ' the contact's logo on its miscellaneous tab
        Dim contactId = NewContact(tag)
        user.Get("/Contact/ContactEdit.aspx?ContactId=" & contactId.ToString())
        user.Get("/Contact/Contact_Miscellaneous.aspx")
        user.PostFile(Fields("__EVENTTARGET", "UploadDoc", "__EVENTARGUMENT", ""), "fileUploaddocument", "picture.png", Picture)
        Assert.Equal(Picture, ImageOf(user, "LogoPic"))
        Assert.Equal(contactId.ToString() & ".png", Stack.Exec("SELECT misc_image FROM contact WHERE contact_id = @p0", contactId))

        ' the thumbnail of an image document
        Dim file = Path.Combine(Path.GetTempPath(), tag & ".png")
        IO.File.WriteAllBytes(file, Picture)
        Dim docId = Guid.NewGuid()
        Stack.Exec("INSERT INTO document (document_id, title, file_name, file_unc_path, clc_file_type, is_folder, ol_client_id) VALUES (@p0, @p1, @p1, @p2, 'Image', 0, 1)", docId, tag, file)
        IO.File.Delete(Path.Combine(Stack.Root, "001_ArchiOffice", "src", "AOPhotos", "Thumbnails", "thumbnail.png")) ' the last one made
        user.Get("/Project/ProjectDocumentInfoView.aspx?docId=" & docId.ToString())
        user.Post(New Dictionary(Of String, String) From {{"loadThumbnailBtn", "loadThumbnailBtn"}})
        Assert.Equal(4, ImageOf(user, "imgLoadDoc")(19)) ' the picture's width, from its PNG header
        Assert.Equal(1, CInt(Stack.Exec("SELECT thumbnail FROM document WHERE document_id = @p0", docId)))
        IO.File.Delete(file)

        ' a user's photo on the users' HR tab
        Dim userId = Guid.NewGuid(), hrId = Guid.NewGuid()
        Stack.Exec("INSERT INTO user_hr (user_hr_id, user_id, ol_client_id) VALUES (@p0, @p1, 1)", hrId, userId)
        Stack.Exec("INSERT INTO user_table (user_id, clc_user_name, user_hr_id, contact_id, status, is_active, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', 1, 1)", userId, tag, hrId, contactId)
        user.Get("/Preference/Preference.aspx")
        user.Get("/Preference/UsersHR.aspx")
        Dim selectRow = Regex.Match(user.Html, "fp_SelRow\(\d+\)"">" & tag & "</td>.*?__doPostBack\(&#39;(gridUser\$ctl\d+\$ctl00)&#39;", RegexOptions.Singleline).Groups(1).Value
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", selectRow}, {"__EVENTARGUMENT", ""}})
        user.PostFile(Fields("cmdAddPicture", "cmdAddPicture"), "fuPicture", "picture.png", Picture)
        Assert.Equal(Picture, ImageOf(user, "imgPicture"))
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
        user.Get("/Contact/ContactEdit.aspx?ContactId=" & contactId.ToString())

        For Each projectId In projects
            user.Get("/Contact/contact_projects.aspx")
            Dim html = user.Post(New Dictionary(Of String, String) From {
                {"ddprjno", projectId.ToString()}, {"ddprjname", projectId.ToString()}, {"__EVENTTARGET", "cmd_addProject"}, {"__EVENTARGUMENT", ""}})
            Assert.Contains("<td>" & projectId.ToString() & "</td>", html)
            Assert.Matches("<select name=""ddprjname""[^>]*>\s*(<option value=""[^""]*"">[^<]*</option>\s*)*<option selected=""selected"" value=""" & projectId.ToString() & """", html)
        Next
        Assert.Equal(2, CInt(Stack.Exec("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", contactId)))

        ' the same project again adds no row
        user.Get("/Contact/contact_projects.aspx")
        user.Post(New Dictionary(Of String, String) From {{"ddprjno", projects(0).ToString()}, {"__EVENTTARGET", "cmd_addProject"}, {"__EVENTARGUMENT", ""}})
        Assert.Equal(2, CInt(Stack.Exec("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", contactId)))
    End Sub

End Class

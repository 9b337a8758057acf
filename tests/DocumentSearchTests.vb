''' <summary>
''' The document, checklist-task, note, drawing and submittal searches hand their
''' results to the list pages (new, extend, reduce, no match) with links to the detail pages, the
''' RFI list finds, a document is made from a template for a contact, a stored email shows and
''' hands out its attachment, and the AJAX handler answers autocomplete lookups.
''' </summary>
Public Class DocumentSearchTests

    Private Shared Sub Exec(sql As String, ParamArray values() As Object)
        Using cn As New SqlConnection(Stack.ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Search(user As WebUser, page As String, field As String, value As String, button As String) As String
        user.Get(page)
        Return user.Post(New Dictionary(Of String, String) From {{field, value}}, button)
    End Function

    <Fact>
    Public Sub DocumentSearchFindsExtendsReducesAndOpensAResult()
        ' A letter followed by the first eight of the GUID's 32 hex digits gives each run its own
        ' tag, for example "D1a2b3c4d". Every row this test writes starts with the tag, so the
        ' assertions can tell these rows apart from rows left in the database by other tests or
        ' earlier runs.
        Dim tag As String = "D" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As New List(Of Guid)
        ' Two titles share tag & "Doc" and one does not, so the first search must split them two
        ' to one. The order matters: ids(0) is the id of "Doc Alpha".
        For Each title In {tag & "Doc Alpha", tag & "Doc Beta", tag & "Other Gamma"}
            Dim id As Guid = Guid.NewGuid()
            ids.Add(id)
            ' Each document gets an id, a title and a file name of the title plus ".txt". With
            ' is_folder 0 the rows are plain documents.
            Exec("INSERT INTO document (document_id, title, file_name, is_folder) VALUES (@p0, @p1, @p2, 0)", id, title, title & ".txt")
        Next
        Dim user As New WebUser()
        user.LogIn()

        ' btnsearch starts a new list from the rows that match the posted text.
        Dim html As String = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Doc", "btnsearch")
        Assert.Contains(tag & "Doc Alpha", html)
        Assert.Contains(tag & "Doc Beta", html)
        Assert.DoesNotContain(tag & "Other Gamma", html)
        ' The link to the detail page carries the document's id. The check ignores case because
        ' Guid.ToString writes lowercase hex and the page may print the id in another case.
        Assert.Contains("../Project/ProjectDocumentInfoView.aspx?docId=" & ids(0).ToString(), html, StringComparison.OrdinalIgnoreCase)

        ' Extend adds the new matches to the list already shown. Gamma joins and Beta stays, so
        ' the list now holds all three rows.
        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Other", "btnextend")
        Assert.Contains(tag & "Other Gamma", html)
        Assert.Contains(tag & "Doc Beta", html)

        ' Reduce drops the listed rows that match the text. tag & "Doc B" matches only Beta, which
        ' leaves Alpha and Gamma.
        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Doc B", "btnreduce")
        Assert.DoesNotContain(tag & "Doc Beta", html)
        Assert.Contains(tag & "Doc Alpha", html)
        Assert.Contains(tag & "Other Gamma", html)
        ' a reduce that every listed row matches leaves none
        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag, "btnreduce")
        ' Checking for ">" & tag looks only at cell text. The tag can still stand in the search
        ' box's value attribute, where it follows a quote rather than ">".
        Assert.DoesNotContain(">" & tag, html)

        ' A new search whose text no row holds must empty the list instead of keeping the list
        ' shown before.
        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Nothing", "btnsearch")
        Assert.DoesNotContain(">" & tag, html)
    End Sub

    <Fact>
    Public Sub ChecklistTaskSearchListsTheMatchingTasks()
        ' The checklist-task search posts the text in txttask and lists the matching project_task
        ' rows.
        Dim tag As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The third task drops the tag's second character. Tag "T1a2b3c4d" gives "Ta2b3c4d other",
        ' which does not contain the tag, so a search on the tag must not list it.
        For Each task In {tag & " survey", tag & " drawings", "T" & tag.Substring(2) & " other"}
            Exec("INSERT INTO project_task (project_task_id, task, ol_client_id) VALUES (@p0, @p1, 1)", Guid.NewGuid(), task)
        Next
        Dim user As New WebUser()
        user.LogIn()

        ' The first two tasks start with the tag followed by a space, so the search on the bare
        ' tag must find both of them.
        Dim html As String = Search(user, "/Search/ChecklistTask_Search.aspx", "txttask", tag, "btnsearch")
        Assert.Contains(tag & " survey", html)
        Assert.Contains(tag & " drawings", html)
        Assert.DoesNotContain(tag.Substring(2) & " other", html)

        ' No task holds tag & "x", so the answer lists no row.
        html = Search(user, "/Search/ChecklistTask_Search.aspx", "txttask", tag & "x", "btnsearch")
        Assert.DoesNotContain(">" & tag, html)
    End Sub

    ''' <summary>A project with three rows of one kind: two whose text holds tag &amp; "1", one tag &amp; "2".</summary>
    Private Shared Function LogRows(kind As String, tag As String) As List(Of Guid)
        ' Each call makes a new project and a new status value. The status value is used only by
        ' RFI rows.
        Dim projectId As Guid = Guid.NewGuid(), statusId As Guid = Guid.NewGuid()
        ' The Admin user's id is passed on as the Object that Scalar returns and fills
        ' created_by_id.
        Dim adminId As Object = Stack.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'Admin'")
        Exec("INSERT INTO project (project_id, project_number, project_name, ol_client_id) VALUES (@p0, @p1, @p2, 1)", projectId, tag, tag & " project")
        Exec("INSERT INTO value_lists_values (vl_values_id, description, vl_id, ol_client_id) VALUES (@p0, @p1, 27, 1)", statusId, tag & " open")
        Dim ids As New List(Of Guid)
        ' With tag "S1234abcd" the rows are "S1234abcd1 A", "S1234abcd1 B" and "S1234abcd2 C". A
        ' search on tag & "1" matches the first two rows.
        For Each rowText In {tag & "1 A", tag & "1 B", tag & "2 C"}
            Dim id As Guid = Guid.NewGuid()
            ids.Add(id)
            ' A kind that is not listed here inserts no rows. The three ids are still returned,
            ' but no rows stand behind them.
            Select Case kind
                Case "Notes"
                    ' Each row is written to its own table and then joined to the project through
                    ' a link table. The searches opened with page=Project find rows through that
                    ' link.
                    Exec("INSERT INTO note (note_id, note_comment, create_date, created_by_id, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1)", id, rowText, DateTime.Now, adminId)
                    Exec("INSERT INTO note_project (note_project_id, note_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, projectId)
                Case "Drawing"
                    ' @p1 appears twice, so the drawing's title and its number hold the same text.
                    ' This is why the drawing detail test expects the same value in both boxes.
                    Exec("INSERT INTO drawing (drawing_id, title, drawing_nr, create_date, created_by_id, ol_client_id) VALUES (@p0, @p1, @p1, @p2, @p3, 1)", id, rowText, DateTime.Now, adminId)
                    Exec("INSERT INTO drawing_project (drawing_project_id, drawing_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, projectId)
                Case "Submittals"
                    ' The submittal number and its description both take the row text.
                    Exec("INSERT INTO submittal (submittal_id, submittal_nr, clc_event_description, create_date, created_by_id, ol_client_id) VALUES (@p0, @p1, @p1, @p2, @p3, 1)", id, rowText, DateTime.Now, adminId)
                    Exec("INSERT INTO submittal_project (submittal_project_id, submittal_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, projectId)
                Case "RFI"
                    ' The RFI number and description both take the row text, and status_id points
                    ' at this project's status value.
                    Exec("INSERT INTO rfi (rfi_id, rfi_number, description, status_id, create_date, created_by_id, ol_client_id) VALUES (@p0, @p1, @p1, @p2, @p3, @p4, 1)", id, rowText, statusId, DateTime.Now, adminId)
                    Exec("INSERT INTO rfi_project (rfi_project_id, rfi_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, projectId)
            End Select
        Next
        ' The ids come back in row order A, B, C, so ids(0) is the "1 A" row.
        Return ids
    End Function

    <Theory>
    <InlineData("Notes", "txtnote_comment", "ProjectNotesDetailview.aspx?LogPage=Project&amp;FromList=true&amp;noteID=")>
    <InlineData("Drawing", "txttitle", "ProjectDrawingDetailView.aspx?LogPage=Project&amp;FromList=true&amp;drawingID=")>
    <InlineData("Submittals", "txtsubmittal_nr", "ProjectSubmittalDetailview.aspx?LogPage=Project&amp;FromList=true&amp;submittalID=")>
    Public Sub LogSearchListsTheMatchesWithTheirDetailLinks(kind As String, field As String, detail As String)
        Dim tag As String = "S" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As List(Of Guid) = LogRows(kind, tag)
        Dim user As New WebUser()
        user.LogIn()

        Dim html As String = Search(user, "/Search/" & kind & "Search.aspx?page=Project", field, tag & "1", "btnsearch")
        Assert.Contains(tag & "1 A", html)
        Assert.Contains(tag & "1 B", html)
        Assert.DoesNotContain(tag & "2 C", html)
        ' The expected link is the prefix followed by the id of the "1 A" row.
        Assert.Contains("../Project/" & detail & ids(0).ToString(), html)

        html = Search(user, "/Search/" & kind & "Search.aspx?page=Project", field, tag & "9", "btnsearch")
        ' A search on tag & "9" matches no row. Checking that tag & "1" is absent covers both A
        ' and B.
        Assert.DoesNotContain(tag & "1", html)
    End Sub

    <Fact>
    Public Sub SubmittalSearchExtendsFromAReduceThatLeftNone()
        Dim tag As String = "S" & Guid.NewGuid().ToString("N").Substring(0, 8)
        LogRows("Submittals", tag)
        Dim user As New WebUser()
        user.LogIn()

        ' The first search lists A and B.
        Search(user, "/Search/SubmittalsSearch.aspx?page=Project", "txtsubmittal_nr", tag & "1", "btnsearch")
        ' Reducing by the same text removes both rows, so the list is left empty.
        Search(user, "/Search/SubmittalsSearch.aspx?page=Project", "txtsubmittal_nr", tag & "1", "btnreduce")
        ' Extending the empty list must add only the new match C. It must not fall back to the A
        ' and B rows found by the first search.
        Dim html As String = Search(user, "/Search/SubmittalsSearch.aspx?page=Project", "txtsubmittal_nr", tag & "2", "btnextend")
        Assert.Contains(tag & "2 C", html)
        Assert.DoesNotContain(tag & "1 A", html)
    End Sub

    <Fact>
    Public Sub RfiListFindsTheMatchingRfis()
        Dim tag As String = "R" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As List(Of Guid) = LogRows("RFI", tag)
        Dim user As New WebUser()
        user.LogIn()
        ' The RFI list has its own find box. The text goes in txtFind and is posted through the
        ' cmdFind image button.
        user.Get("/ListForms/RFIList.aspx")

        Dim html As String = user.Post(New Dictionary(Of String, String) From {{"txtFind", tag & "1"}}, imageButton:="cmdFind")
        Assert.Contains(tag & "1 A", html)
        Assert.Contains(tag & "1 B", html)
        Assert.DoesNotContain(tag & "2 C", html)
        ' The link to the RFI carries its id after an encoded ampersand.
        Assert.Contains("&amp;RFI_ID=" & ids(0).ToString(), html)

        html = user.Post(New Dictionary(Of String, String) From {{"txtFind", tag & "9"}}, imageButton:="cmdFind")
        Assert.DoesNotContain(tag & "1 A", html)
    End Sub

    <Fact>
    Public Sub RfiListSortedAfterAFindKeepsTheRfisFound()
        Dim tag As String = "R" & Guid.NewGuid().ToString("N").Substring(0, 8)
        LogRows("RFI", tag)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/ListForms/RFIList.aspx")
        ' The find leaves the two "1" rows in the grid.
        user.Post(New Dictionary(Of String, String) From {{"txtFind", tag & "1"}}, imageButton:="cmdFind")

        ' The grid postback argument "Sort$rfi_number" asks for a sort on that column. Sorting
        ' must keep the found rows instead of reloading the whole list.
        Dim html As String = user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "grid_RFIList"}, {"__EVENTARGUMENT", "Sort$rfi_number"}})
        Assert.Contains(tag & "1 B", html)
        ' The 2 in the script call is the number of rows the find left.
        Assert.Contains("gf_SetGridTotalRecords('grid_RFIList', 2, 25)", html)
    End Sub

    <Fact>
    Public Sub DrawingListSortedAfterAFindKeepsTheDrawingsFound()
        Dim tag As String = "W" & Guid.NewGuid().ToString("N").Substring(0, 8)
        LogRows("Drawing", tag)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/ListForms/DrawingList.aspx")
        user.Post(New Dictionary(Of String, String) From {{"txtFind", tag & "1"}}, imageButton:="cmdFind")

        ' grddring is the drawing list grid's name. The sort is on title.
        Dim html As String = user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "grddring"}, {"__EVENTARGUMENT", "Sort$title"}})
        Assert.Contains(tag & "1 B", html)
        Assert.DoesNotContain(tag & "2 C", html)
        ' The total stays 2 after the sort, the count of "1" rows found.
        Assert.Contains("gf_SetGridTotalRecords('grddring', 2, 25)", html)
    End Sub

    ''' <summary>
    ''' A drawing found by a search opens from the list: the drawing window that the detail view's
    ''' script loads with the project the view hands it shows the drawing's number and title.
    ''' </summary>
    <Fact>
    Public Sub DrawingOpenedFromTheListShowsItsNumberAndTitle()
        Dim tag As String = "W" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id As Guid = LogRows("Drawing", tag)(0)
        Dim user As New WebUser()
        user.LogIn()
        Dim html As String = Search(user, "/Search/DrawingSearch.aspx?page=Project", "txttitle", tag & "1", "btnsearch")

        ' The page writes the detail link inside window.open with quotes encoded as &#39;. "[^#]"
        ' stops at the "#" of that entity, and the group starts after "..", which leaves the
        ' site-relative path.
        Dim view As String = Regex.Match(html, "window\.open\(&#39;\.\.(/Project/ProjectDrawingDetailView\.aspx\?[^#]*?drawingID=" & id.ToString() & "[^#]*)&#39;").Groups(1).Value
        ' HtmlDecode turns &amp; back into "&" before the view is loaded. The project id is read
        ' from the RefreshbottomGrid('...') call in the view's script, and Regex.Unescape undoes
        ' the backslash escapes of that script string.
        Dim projectId As String = Regex.Unescape(Regex.Match(user.Get(Net.WebUtility.HtmlDecode(view)), "RefreshbottomGrid\('([^']*)'\)").Groups(1).Value)
        ' The project id is escaped so it can stand as a value in the query string.
        Dim detail As String = user.Get("/Project/ProjectDrawingDetail.aspx?Project_ID=" & Uri.EscapeDataString(projectId) & "&drawingID=" & id.ToString() & "&LogPage=Project")
        ' LogRows stored the same text as both number and title, so "1 A" must fill txtDrawingNo
        ' and txtDrawingTitle.
        Assert.Contains("value=""" & tag & "1 A"" name=""txtDrawingNo""", detail)
        Assert.Contains("value=""" & tag & "1 A"" name=""txtDrawingTitle""", detail)
    End Sub

    ''' <summary>
    ''' A quick-document template (its file in the templates folder under preferences.doc_link_path_win)
    ''' and a contact; the user opens the contact, then the new-document page, and picks the template.
    ''' </summary>
    Private Shared Function OpenNewContactDocument(tag As String, writeTemplate As Boolean, ByRef contactId As Guid) As WebUser
        ' The root comes from preferences. Backslashes become forward slashes so that Path.Combine
        ' and the file calls below work with "/" separators.
        Dim root As String = CStr(Stack.Scalar("SELECT doc_link_path_win FROM preferences")).Replace("\", "/")
        Dim templates As String = Path.Combine(root, "Storage", "Templates")
        Directory.CreateDirectory(templates)
        Dim templateFile As String = Path.Combine(templates, tag & " letter.txt")
        ' With writeTemplate False the template row points at a file that does not exist. The page
        ' then reports the missing file.
        If writeTemplate Then IO.File.WriteAllText(templateFile, "template " & tag)
        Dim typeId As Guid = Guid.NewGuid()
        contactId = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name, company_name, ol_client_id) VALUES (@p0, @p1, @p2, 1)", contactId, tag & " Smith", tag & " Co")
        ' The document type with ext_type 'txt' is linked to the template through
        ' clc_file_type_id.
        Exec("INSERT INTO pref_document_type (pref_document_type_id, ext_type) VALUES (@p0, 'txt')", typeId)
        ' is_quick_doc 1 puts the template in the quick-document tree. file_unc_path holds the
        ' full path of the template file.
        Exec("INSERT INTO pref_document_template (pref_document_template_id, file_name, file_title, file_unc_path, is_quick_doc, clc_file_type_id, sort_order, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1, @p4, 1, 1)",
             Guid.NewGuid(), tag & " letter.txt", tag & " letter", templateFile, typeId)
        Dim user As New WebUser()
        user.LogIn()
        ' The new-document page gets no contact id in its query. It works for the contact opened
        ' just before, so these two GETs must stay in this order.
        user.Get("/Contact/ContactEdit.aspx?ContactId=" & contactId.ToString())
        Dim html As String = user.Get("/DocumentManagement/NewContactDocument.aspx?Page=Contact")
        ' The regex takes the tree node's postback argument from the encoded
        ' __doPostBack('tv_quickdocs','sel|...') call whose link text starts with the tag.
        ' Asserting that it is not empty makes a missing template fail here rather than at the
        ' post.
        Dim node As String = Regex.Match(html, "tv_quickdocs&#39;,&#39;(sel\|[0-9_]+)&#39;\)"">" & tag).Groups(1).Value
        Assert.NotEqual("", node)
        ' Posting the node picks the template. The returned user keeps the answer in Html for the
        ' callers.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "tv_quickdocs"}, {"__EVENTARGUMENT", node}})
        Return user
    End Function

    <Fact>
    Public Sub DocumentFromATemplateIsMadeForTheContact()
        Dim tag As String = "N" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim contactId As Guid
        Dim user As WebUser = OpenNewContactDocument(tag, True, contactId)
        ' Picking the template fills the title box with the template's file_title.
        Assert.Contains("value=""" & tag & " letter""", user.Html)
        ' The default-contact box belongs to a row of the grd_Contacts grid, and its full name is
        ' taken from the page. Posting it as "on" is what makes is_default_contact 1 below.
        Dim defaultBox As String = Regex.Match(user.Html, "name=""(grd_Contacts\$[^""]*chkdefault)""").Groups(1).Value
        Assert.NotEqual("", defaultBox)

        ' The page's script posts "CreateContactDoc" for a contact's quick document.
        user.Post(New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "CreateContactDoc"}, {"__EVENTARGUMENT", ""}, {"hdnCallFrom", "Contact Document"},
            {"hdnDocType", "QuickDocks"}, {"txt_title", tag & " to Smith"}, {defaultBox, "on"}})

        Dim filePath As String = CStr(Stack.Scalar("SELECT file_unc_path FROM document WHERE title = '" & tag & " to Smith'"))
        ' The new file lands in Storage\Contact Docs\C followed by the contact id. It is named
        ' after the posted title and takes the template's extension.
        Assert.EndsWith("\Storage\Contact Docs\C" & contactId.ToString() & "\" & tag & " to Smith.txt", filePath)
        ' The new file's content is a copy of the template. Backslashes are turned into "/" before
        ' the file is read.
        Assert.Equal("template " & tag, IO.File.ReadAllText(filePath.Replace("\", "/")))
        Assert.Equal(1, CInt(Stack.Scalar("SELECT dc.is_default_contact FROM document_contact dc INNER JOIN document d ON d.document_id = dc.document_id WHERE d.title = '" & tag & " to Smith' AND dc.contact_id = '" & contactId.ToString() & "'")))
    End Sub

    <Fact>
    Public Sub TemplateWithoutItsFileIsReportedAndMakesNoDocument()
        Dim tag As String = "M" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim contactId As Guid
        Dim user As WebUser = OpenNewContactDocument(tag, False, contactId)
        ' Once the template without a file is picked, the page's script is told that the file is
        ' missing.
        Assert.Contains("fp_showAlertIfNodocExists('NotPhysical');", user.Html)

        user.Post(New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "CreateContactDoc"}, {"__EVENTARGUMENT", ""}, {"hdnCallFrom", "Contact Document"},
            {"hdnDocType", "QuickDocks"}, {"txt_title", tag & " to Smith"}})
        ' The create post then writes no document row.
        Assert.Equal(0, CInt(Stack.Scalar("SELECT COUNT(*) FROM document WHERE title = '" & tag & " to Smith'")))
    End Sub

    ''' <summary>A stored email of a new project with one attachment file; returns the email's document id.</summary>
    Private Shared Function NewEmail(tag As String, ByRef projectId As Guid) As Guid
        ' The document folders are read from preferences; an empty setting is pointed at this machine.
        Exec("UPDATE preferences SET doc_link_path_win = @p0 WHERE ISNULL(doc_link_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "ao-docs"))
        ' After the update, the setting holds either the existing root or the temporary folder.
        Dim root As String = CStr(Stack.Scalar("SELECT doc_link_path_win FROM preferences"))
        Dim docId As Guid = Guid.NewGuid(), emailId As Guid = Guid.NewGuid()
        projectId = Guid.NewGuid()
        ' @p1 is used twice, so the project's folder is its number, the tag. This is the folder
        ' the attachment is written under below.
        Exec("INSERT INTO project (project_id, project_number, project_name, folder, ol_client_id) VALUES (@p0, @p1, @p2, @p1, 1)", projectId, tag, tag & " project")
        Exec("INSERT INTO document (document_id, title, is_folder) VALUES (@p0, @p1, 0)", docId, tag & " mail")
        Exec("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), docId, projectId)
        Exec("INSERT INTO email (email_id, document_id, email_subject, email_from, email_to, email_text_body, email_sent_on, ol_client_id) VALUES (@p0, @p1, @p2, 'a@example.org', 'b@example.org', 'the body', @p3, 1)", emailId, docId, tag & " subject", DateTime.Now)
        ' filepath 'att' and filename_original give the attachment's place under the project
        ' folder: Storage/Project Docs/tag/att/tag.txt.
        Exec("INSERT INTO email_attachment (email_attachment_id, email_id, document_id, filepath, filename_original, ol_client_id) VALUES (@p0, @p1, @p2, 'att', @p3, 1)", Guid.NewGuid(), emailId, docId, tag & ".txt")
        Dim folder As String = Path.Combine(root.Replace("\", "/"), "Storage", "Project Docs", tag, "att")
        Directory.CreateDirectory(folder)
        IO.File.WriteAllText(Path.Combine(folder, tag & ".txt"), "attachment " & tag)
        Return docId
    End Function

    <Fact>
    Public Sub StoredEmailShowsAndHandsOutItsAttachment()
        Dim tag As String = "E" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The project id is not needed here, so Nothing is passed and the ByRef result is dropped.
        Dim docId As Guid = NewEmail(tag, Nothing)
        Dim user As New WebUser()
        user.LogIn()

        Dim html As String = user.Get("/DocumentManagement/EmailInfo.aspx?id=" & docId.ToString())
        Assert.Contains(tag & " subject", html)
        Assert.Contains(tag & ".txt", html)

        ' "Select$0" selects the first row of the attachment grid. The answer is the file's own
        ' text.
        Dim download As String = user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "grid_attachment"}, {"__EVENTARGUMENT", "Select$0"}})
        Assert.StartsWith("attachment " & tag, download)
    End Sub

    <Fact>
    Public Sub SubmittalListFindsByProjectNameAndNumber()
        Dim tag As String = "F" & Guid.NewGuid().ToString("N").Substring(0, 8)
        LogRows("Submittals", tag)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/ListForms/SubmittalsList.aspx")

        ' The find on the project name "tag project" lists rows of every number.
        Dim html As String = user.Post(New Dictionary(Of String, String) From {{"txtFind", tag & " project"}}, imageButton:="cmdFind")
        Assert.Contains(tag & "1 A", html)
        Assert.Contains(tag & "2 C", html)
        ' The find on tag & "1" matches the submittal numbers and leaves C out.
        html = user.Post(New Dictionary(Of String, String) From {{"txtFind", tag & "1"}}, imageButton:="cmdFind")
        Assert.Contains(tag & "1 B", html)
        Assert.DoesNotContain(tag & "2 C", html)
    End Sub

    <Fact>
    Public Sub ChecklistTaskSearchFindsTheTasksOfAPhase()
        Dim tag As String = "H" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim projectId As Guid = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, ol_client_id) VALUES (@p0, @p1, @p1, 1)", projectId, tag)
        ' Each array holds a phase name followed by its tasks: Design has sketch and model, and
        ' Build has pour.
        For Each phaseTasks In {({"Design", "sketch", "model"}), ({"Build", "pour"})}
            Dim phaseId As Guid = Guid.NewGuid()
            Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, ol_client_id) VALUES (@p0, @p1, @p2, 1)", phaseId, projectId, tag & " " & phaseTasks(0))
            For Each task In phaseTasks.Skip(1)
                Exec("INSERT INTO project_task (project_task_id, task, project_id, phase_id, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1)", Guid.NewGuid(), tag & " " & task, projectId, phaseId)
            Next
        Next
        Dim user As New WebUser()
        user.LogIn()

        ' txtphase_name_ft searches on the phase name and lists the tasks of the matching phase.
        Dim html As String = Search(user, "/Search/ChecklistTask_Search.aspx", "txtphase_name_ft", tag & " Design", "btnsearch")
        Assert.Contains(tag & " sketch", html)
        Assert.Contains(tag & " model", html)
        Assert.DoesNotContain(tag & " pour", html)
        html = Search(user, "/Search/ChecklistTask_Search.aspx", "txtphase_name_ft", tag & " Build", "btnsearch")
        Assert.Contains(tag & " pour", html)
        Assert.DoesNotContain(tag & " sketch", html)
    End Sub

    ''' <summary>
    ''' Response.End (the attachment download) and Server.Transfer (a search handing on to its list)
    ''' inside a Try end the page each time: the answer is the file alone, the list alone.
    ''' </summary>
    <Fact>
    Public Sub EndedResponseCarriesNothingOfThePageAfterIt()
        Dim tag As String = "Q" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim docId As Guid = NewEmail(tag, Nothing)
        ' Notes rows with the same tag give the notes search something to list.
        LogRows("Notes", tag)
        Dim user As New WebUser()
        user.LogIn()
        ' Twenty rounds check that the page ends on every request, not only on the first.
        For i As Integer = 1 To 20
            user.Get("/DocumentManagement/EmailInfo.aspx?id=" & docId.ToString())
            ' Equal, rather than StartsWith, proves that nothing of the page follows the file.
            Assert.Equal("attachment " & tag, user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "grid_attachment"}, {"__EVENTARGUMENT", "Select$0"}}))
            Dim html As String = Search(user, "/Search/NotesSearch.aspx?page=Project", "txtnote_comment", tag & "1", "btnsearch")
            Assert.Contains(tag & "1 A", html)
            ' A single "<html" means the search page was not written ahead of the list it handed
            ' on to.
            Assert.Equal(1, Regex.Matches(html, "<html").Count)
            ' The search form's button must not appear in the list's answer.
            Assert.DoesNotContain("name=""btnsearch""", html)
        Next
    End Sub

    <Fact>
    Public Sub EmailLinksOpenItsProjectAssignAContactAndDeleteIt()
        Dim tag As String = "K" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim projectId As Guid
        ' NewEmail fills projectId, which the project-link check below needs.
        Dim docId As Guid = NewEmail(tag, projectId)
        Exec("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, @p1, 1)", Guid.NewGuid(), tag & " Jones")
        Dim user As New WebUser()
        user.LogIn()
        Dim page As String = "/DocumentManagement/EmailInfo.aspx?id=" & docId.ToString()

        user.Get(page)
        ' lnkProject answers with a script that sends the opener's parent window to the project's
        ' detail view.
        Assert.Contains("window.opener.parent.location = '../Project/ProjectDetailView.aspx?pid=" & projectId.ToString() & "&Page=Project'",
                        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkProject"}, {"__EVENTARGUMENT", ""}}))

        user.Get(page)
        Dim list As String = user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkAssignContact"}, {"__EVENTARGUMENT", ""}})
        ' The assign link moves the user to the contact list. Its query names the email's document
        ' and the page to return to.
        Assert.EndsWith("/Contact/ContactList.aspx?AssignContact=y&LogID=" & docId.ToString() & "&PName=EmailInfo.aspx", user.Url.ToString())
        ' the list's first contact (a page of the list holds 25) is assigned
        Dim row As Match = Regex.Match(list, "name=""(gridContacts\$ctl\d+\$)chkStatus""[^>]*ContactActiveInactive\(&#39;[^&]*&#39;,&#39;([0-9a-f-]{36})&#39;")
        ' The assign button shares its row's name prefix. It is an image button, so the post uses
        ' imageButton.
        user.Post(New Dictionary(Of String, String), imageButton:=row.Groups(1).Value & "cmdAssign")
        ' One document_contact row must link the email's document to the contact read from that
        ' grid row.
        Assert.Equal(1, CInt(Stack.Scalar("SELECT COUNT(*) FROM document_contact WHERE document_id = '" & docId.ToString() & "' AND contact_id = '" & row.Groups(2).Value & "'")))

        user.Get(page)
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "LnkDel"}, {"__EVENTARGUMENT", ""}})
        ' Deleting answers with a script that closes the window.
        Assert.Contains("window.close();", user.Html)
        Assert.Equal(0, CInt(Stack.Scalar("SELECT COUNT(*) FROM email WHERE document_id = '" & docId.ToString() & "'")))
        ' The email row and its document row are both gone.
        Assert.Equal(0, CInt(Stack.Scalar("SELECT COUNT(*) FROM document WHERE document_id = '" & docId.ToString() & "'")))
    End Sub

    ''' <summary>
    ''' The project's logs tab leaves the project's contacts in Session("Project_Contact_ajax") for
    ''' its contact box, whose script asks GetItems(this,event,'Project_Contact_ajax',false).
    ''' </summary>
    <Fact>
    Public Sub AjaxLookupAnswersWithTheMatchingNames()
        Dim tag As String = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim projectId As Guid = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, ol_client_id) VALUES (@p0, @p1, @p1, 1)", projectId, tag)
        For Each name In {tag & " Adams", tag & " Baker"}
            Dim contactId As Guid = Guid.NewGuid()
            Exec("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, @p1, 1)", contactId, name)
            Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, is_active, ol_client_id) VALUES (@p0, @p1, @p2, 1, 1)", Guid.NewGuid(), projectId, contactId)
        Next
        Dim user As New WebUser()
        user.LogIn()
        ' The detail view must come first, because the logs page works on the project it opened.
        user.Get("/Project/ProjectDetailView.aspx?pid=" & projectId.ToString())
        ' Per the summary above, the logs page leaves the project's contacts in the session.
        user.Get("/Project/ProjectLogs.aspx")

        ' The lookup names the session entry in sn and the text to match in q.
        Dim answer As String = user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=Project_Contact_ajax&q=" & tag)
        ' Each matching name is followed by " |. " in the answer.
        Assert.Contains(tag & " Adams |. ", answer)
        Assert.Contains(tag & " Baker |. ", answer)
        ' A text no contact holds gets an empty answer.
        Assert.Equal("", user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=Project_Contact_ajax&q=" & tag & "x"))
    End Sub

    <Fact>
    Public Sub AjaxHandlerRefusesRequestsWithoutASession()
        Dim user As New WebUser()
        ' A user that never logged in has no session, and the handler answers with nothing.
        Assert.Equal("", user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=user_ajax&q=Adm"))
    End Sub

End Class

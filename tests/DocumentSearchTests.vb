Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Issue 14: the document and checklist-task searches hand their results to the list pages
''' (new, extend, reduce, no match), a stored email shows and hands out its attachment, and the
''' AJAX handler answers autocomplete lookups.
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
        Dim tag As String = "D" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As New List(Of Guid)
        For Each title In {tag & "Doc Alpha", tag & "Doc Beta", tag & "Other Gamma"}
            Dim id As Guid = Guid.NewGuid()
            ids.Add(id)
            Exec("INSERT INTO document (document_id, title, file_name, is_folder) VALUES (@p0, @p1, @p2, 0)", id, title, title & ".txt")
        Next
        Dim user As New WebUser()
        user.LogIn()

        Dim html As String = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Doc", "btnsearch")
        Assert.Contains(tag & "Doc Alpha", html)
        Assert.Contains(tag & "Doc Beta", html)
        Assert.DoesNotContain(tag & "Other Gamma", html)
        Assert.Contains("../Project/ProjectDocumentInfoView.aspx?docId=" & ids(0).ToString(), html, StringComparison.OrdinalIgnoreCase)

        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Other", "btnextend")
        Assert.Contains(tag & "Other Gamma", html)
        Assert.Contains(tag & "Doc Beta", html)

        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Doc B", "btnreduce")
        Assert.DoesNotContain(tag & "Doc Beta", html)
        Assert.Contains(tag & "Doc Alpha", html)
        Assert.Contains(tag & "Other Gamma", html)

        html = Search(user, "/Search/DocumentsSearch.aspx", "txttitle", tag & "Nothing", "btnsearch")
        Assert.DoesNotContain(">" & tag, html)
    End Sub

    <Fact>
    Public Sub ChecklistTaskSearchListsTheMatchingTasks()
        Dim tag As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        For Each task In {tag & " survey", tag & " drawings", "T" & tag.Substring(2) & " other"}
            Exec("INSERT INTO project_task (project_task_id, task, ol_client_id) VALUES (@p0, @p1, 1)", Guid.NewGuid(), task)
        Next
        Dim user As New WebUser()
        user.LogIn()

        Dim html As String = Search(user, "/Search/ChecklistTask_Search.aspx", "txttask", tag, "btnsearch")
        Assert.Contains(tag & " survey", html)
        Assert.Contains(tag & " drawings", html)
        Assert.DoesNotContain(tag.Substring(2) & " other", html)

        html = Search(user, "/Search/ChecklistTask_Search.aspx", "txttask", tag & "x", "btnsearch")
        Assert.DoesNotContain(">" & tag, html)
    End Sub

    <Fact>
    Public Sub StoredEmailShowsAndHandsOutItsAttachment()
        Dim tag As String = "E" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The document folders are read from preferences; an empty setting is pointed at this machine.
        Exec("UPDATE preferences SET doc_link_path_win = @p0 WHERE ISNULL(doc_link_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "ao-docs"))
        Dim root As String = CStr(Stack.Scalar("SELECT doc_link_path_win FROM preferences"))
        Dim docId As Guid = Guid.NewGuid(), projectId As Guid = Guid.NewGuid(), emailId As Guid = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, folder, ol_client_id) VALUES (@p0, @p1, @p2, @p1, 1)", projectId, tag, tag & " project")
        Exec("INSERT INTO document (document_id, title, is_folder) VALUES (@p0, @p1, 0)", docId, tag & " mail")
        Exec("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), docId, projectId)
        Exec("INSERT INTO email (email_id, document_id, email_subject, email_from, email_to, email_text_body, email_sent_on, ol_client_id) VALUES (@p0, @p1, @p2, 'a@example.org', 'b@example.org', 'the body', @p3, 1)", emailId, docId, tag & " subject", DateTime.Now)
        Exec("INSERT INTO email_attachment (email_attachment_id, email_id, document_id, filepath, filename_original, ol_client_id) VALUES (@p0, @p1, @p2, 'att', @p3, 1)", Guid.NewGuid(), emailId, docId, tag & ".txt")
        Dim folder As String = Path.Combine(root.Replace("\", "/"), "Storage", "Project Docs", tag, "att")
        Directory.CreateDirectory(folder)
        IO.File.WriteAllText(Path.Combine(folder, tag & ".txt"), "attachment " & tag)
        Dim user As New WebUser()
        user.LogIn()

        Dim html As String = user.Get("/DocumentManagement/EmailInfo.aspx?id=" & docId.ToString())
        Assert.Contains(tag & " subject", html)
        Assert.Contains(tag & ".txt", html)

        Dim download As String = user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "grid_attachment"}, {"__EVENTARGUMENT", "Select$0"}})
        Assert.StartsWith("attachment " & tag, download)
    End Sub

    <Fact>
    Public Sub AjaxLookupAnswersWithTheMatchingNames()
        Dim tag As String = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        For Each name In {tag & " Adams", tag & " Baker"}
            Exec("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, @p1, 1)", Guid.NewGuid(), name)
        Next
        Dim user As New WebUser()
        user.LogIn()

        Dim answer As String = user.Get("/Ajax/AOAjax.ashx?action=tablelookup&tableName=contact&textFld=contact_name&valueFld=contact_id&q=" & tag)
        Assert.Contains(tag & " Adams |. ", answer)
        Assert.Contains(tag & " Baker |. ", answer)
        Assert.Equal("", user.Get("/Ajax/AOAjax.ashx?action=tablelookup&tableName=contact&textFld=contact_name&valueFld=contact_id&q=" & tag & "x"))

        ' The login page leaves the user names for its autocomplete in Session("user_ajax").
        Assert.StartsWith("Admin |. ", user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=user&q=Adm"))
    End Sub

    <Fact>
    Public Sub AjaxHandlerRefusesRequestsWithoutASession()
        Dim user As New WebUser()
        Assert.Equal("", user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=user&q=Adm"))
    End Sub

End Class

''' <summary>
''' Jobs whose given T-SQL leans on SQL Server's own rules, through the pages: '' compared with a
''' number (the project's Documents tab "View all"), ISNULL taking its first argument's type (the
''' day's slips on TEDetail), REPLACE putting in its third argument as plain text (005's folder
''' settings), and a WITH clause ahead of an UPDATE (a phase template's subphases).
''' </summary>
Public Class TsqlTests

    ''' <summary>
    ''' The same id is written as the slip's user_id and posted as ddEmployee, so the page asks for
    ''' the slips of the employee who owns the inserted row.
    ''' </summary>
    Private Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    ''' <summary>
    ''' Inserts an Active, billable project under client 1 with a fresh Guid. Its name is "Project "
    ''' plus the number, which is the text the time-entry test later looks for in the grid.
    ''' </summary>
    Private Shared Function NewProject(number As String) As Guid
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id, flag_billable) VALUES (@p0, @p1, @p2, 'Active', 1, 1)", id, number, "Project " & number)
        Return id
    End Function

    <Fact>
    Public Sub DocumentsTabViewAllListsTheProjectsDocumentsButNotItsFolders()
        Dim id = NewProject(Unique("VA"))
        ' One plain document (Folder 0) and one folder (Folder 1) are made and both are linked to
        ' the project through document_project, so only is_folder can tell them apart in the list.
        For Each doc In {New With {.Title = Unique("Minutes"), .Folder = 0}, New With {.Title = Unique("Drawings"), .Folder = 1}}
            Dim docId = Guid.NewGuid()
            Exec("INSERT INTO document (document_id, title, file_unc_path, clc_project_id, document_status, is_folder, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', @p4, 1)", docId, doc.Title, "/tmp/" & doc.Title, id, doc.Folder)
            Exec("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), docId, id)
        Next
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDocuments.aspx")

        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkViewAll"}})

        ' Takes the text of every element whose markup contains lblFileTitle. Exactly one match,
        ' titled Minutes, means the folder row was left out.
        Dim listed = Regex.Matches(user.Html, "lblFileTitle[^""]*""[^>]*>([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
        Assert.Single(listed)
        Assert.StartsWith("Minutes-", listed(0))
    End Sub

    <Fact>
    Public Sub TimeEntryListsTheDaysSlipsWithTheirHours()
        Dim number = Unique("TH")
        Dim id = NewProject(number)
        ' The slip is dated 2031-03-05 with 2.5 hours, and its description is the project number.
        Exec("INSERT INTO time_expense (time_expense_id, user_id, project_id, slip_date, slip_type_id, hours, total, description, ol_client_id) VALUES (@p0, @p1, @p2, '2031-03-05', 1, 2.5, 250, @p3, 1)", Guid.NewGuid(), New Guid(AdminId), id, number)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/TimeExpense/TEDetail.aspx")

        ' Posts the same day in month/day/year form, 03/05/2031, with the date box as the event
        ' target so the grid reloads for that day.
        user.Post(New Dictionary(Of String, String) From {{"ddEmployee", AdminId}, {"txtGridDate", "03/05/2031"}, {"__EVENTTARGET", "txtGridDate"}})

        ' The project cell must be followed directly by a cell showing the hours as 2.5.
        Assert.Contains("<td>Project " & number & "</td><td>2.5</td>", user.Html)
    End Sub

    <Fact>
    Public Sub FolderSettingsPutTheTypedTemplatesFolderIntoTheTemplatesPaths()
        Dim folders = {Unique("tmpl"), Unique("tmpl")}
        ' The current paths and template rows are read before the save changes them, so the
        ' Finally block can put them back.
        Dim keptPaths = {Exec("SELECT doc_storage_path_win FROM preferences"), Exec("SELECT doc_link_path_win FROM preferences")}
        Dim keptInvoices = Exec("SELECT invoices_path_pc FROM invoice_defaults")
        Dim keptTemplates As New DataTable()
        ' Keeps every existing template's id and path, since the save may rewrite paths in any
        ' row.
        Call New SqlDataAdapter("SELECT pref_document_template_id, file_unc_path FROM pref_document_template", ConnectionString()).Fill(keptTemplates)
        Dim template = Guid.NewGuid()
        Try
            For Each f In folders
                ' Each typed folder is created on disk before it is saved.
                Directory.CreateDirectory("/tmp/" & f)
            Next
            Dim user As New WebUser()
            ' SettingPath is the escaped path of 005's Setting folder under Root, with a trailing
            ' slash.
            user.Get("/Admin/frmOtherSettings.aspx?sfromPage=Preferences&Mode=SavePrefDocPaths&SettingPath=" & Uri.EscapeDataString(Path.Combine(Root, "005_ArchiOfficeAdmin", "src", "Setting") & "/"))
            ' Saves the template and project-contact locations as the given folder and posts the
            ' kept invoices path back, so that setting keeps its value.
            Dim save = Sub(folder As String) user.Post(New Dictionary(Of String, String) From {{"txtTemplateLocation", "\\tmp\" & folder}, {"txtProjContactLocation", "\\tmp\" & folder}, {"txtLegacyInvoicesLoc", CStr(keptInvoices)}}, "cmdSave")
            save(folders(0))
            ' The template is added after the first save, so its path starts with the first
            ' folder. The second save must move it to the second folder.
            Exec("INSERT INTO pref_document_template (pref_document_template_id, file_title, file_unc_path, ol_client_id) VALUES (@p0, 'Letter', @p1, 1)", template, "\\tmp\" & folders(0) & "\Letter.txt")

            save(folders(1))

            Assert.Equal("\\tmp\" & folders(1) & "\Letter.txt", Exec("SELECT file_unc_path FROM pref_document_template WHERE pref_document_template_id=@p0", template))
            Assert.Equal("\\tmp\" & folders(1), Exec("SELECT doc_storage_path_win FROM preferences"))
        Finally
            ' Cleanup deletes the test template, restores the kept template paths and settings,
            ' then removes only the folders that still exist.
            Exec("DELETE FROM pref_document_template WHERE pref_document_template_id=@p0", template)
            For Each t As DataRow In keptTemplates.Rows
                Exec("UPDATE pref_document_template SET file_unc_path=@p1 WHERE pref_document_template_id=@p0", t(0), t(1))
            Next
            Exec("UPDATE preferences SET doc_storage_path_win=@p0, doc_link_path_win=@p1", keptPaths(0), keptPaths(1))
            Exec("UPDATE invoice_defaults SET invoices_path_pc=@p0", keptInvoices)
            For Each f In folders.Where(Function(d) Directory.Exists("/tmp/" & d))
                Directory.Delete("/tmp/" & f)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub SavingAnActivePhaseTemplateMakesItsSubphasesActive()
        Dim name = Unique("Phase")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Preference/ProjectPhasesJobCodes.aspx?ID=1")
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkAddMainphase"}})
        user.Post(New Dictionary(Of String, String) From {{"txtPhaseDetails", name}, {"__EVENTTARGET", "lnkbtnSavePhases"}})
        ' The phase is found by its unique description once the first save has stored it.
        Dim phase = CType(Exec("SELECT pref_phase_id FROM pref_phases WHERE description=@p0", name), Guid)
        Try
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkAddChildPhase"}})
            ' The child is read by parent_id, which holds only while the new phase has this single
            ' child.
            Dim child = CType(Exec("SELECT pref_phase_id FROM pref_phases WHERE parent_id=@p0", phase), Guid)
            ' Pulls the postback argument of the tree node whose link text is the phase name.
            ' &#39; is an encoded apostrophe.
            Dim node = Regex.Match(user.Html, "treeviewPhases&#39;,&#39;([^&]*)&#39;\)"">" & name & "<").Groups(1).Value
            ' Selecting the node makes the next save apply to the parent phase.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "treeviewPhases"}, {"__EVENTARGUMENT", node}})

            user.Post(New Dictionary(Of String, String) From {{"txtPhaseDetails", name}, {"chkActive", "on"}, {"__EVENTTARGET", "lnkbtnSavePhases"}})

            Assert.Equal(1, CInt(Exec("SELECT active_flag FROM pref_phases WHERE pref_phase_id=@p0", child)))
        Finally
            ' A single statement removes both the phase and its child, because @p0 matches either
            ' the id or the parent_id.
            Exec("DELETE FROM pref_phases WHERE pref_phase_id=@p0 OR parent_id=@p0", phase)
        End Try
    End Sub

End Class

''' <summary>
''' 001's project record (Project/ProjectDetailView.aspx) and its tabs, run as Admin on a project
''' and client that each test puts in the database (no page of the program creates a project).
''' Value-list rows (note types, submittal types, drawing statuses) and employees are test data too:
''' the program's own pages for them are other parts' pages.
''' </summary>
Public Class ProjectTests

    ''' <summary>A client and an active billable project of it; returns the project id.</summary>
    Private Shared Function NewProject(number As String) As Guid
        ' Makes two ids per call. The client contact is inserted first because the project row
        ' refers to it through contact_id. Its name, "Client " plus the number, is the text the
        ' submittal contact test later finds on the page.
        Dim contactId = Guid.NewGuid(), projectId = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", contactId, "Client " & number)
        ' The fixed values make every project an Active, billable project of client 1. Only the
        ' number, the name and the client vary, so tests tell projects apart by the number they
        ' pass in.
        Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id, flag_billable, project_type_display, clc_category) " &
             "VALUES (@p0, @p1, @p2, @p3, 'Active', 1, 1, 'Billable', 'Billable')", projectId, number, "Project " & number, contactId)
        Return projectId
    End Function

    ''' <summary>A row of value list vlId (7 note types, 12 submittal types, 4 roles).</summary>
    Private Shared Function NewListValue(vlId As Integer, description As String) As Guid
        Dim id = Guid.NewGuid()
        ' Rows are always made active for client 1. The returned id is what tests post in hidden
        ' fields or compare with stored foreign keys.
        Exec("INSERT INTO value_lists_values (vl_values_id, vl_id, description, ol_client_id, is_active) VALUES (@p0, @p1, @p2, 1, 1)", id, vlId, description)
        Return id
    End Function

    ''' <summary>An active employee whose HR record has the given bill rate; returns the user id.</summary>
    Private Shared Function NewEmployee(name As String, billRate As Decimal) As Guid
        ' Links three rows. The contact supplies the name, user_hr holds the bill rate, and
        ' user_table ties both to the user id that the team and slip tests use.
        Dim contactId = Guid.NewGuid(), hrId = Guid.NewGuid(), userId = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", contactId, name)
        ' The rate stored here is the one a newly added team member is expected to take, as the
        ' team member test checks with 85.
        Exec("INSERT INTO user_hr (user_hr_id, bill_rate, ol_client_id) VALUES (@p0, @p1, 1)", hrId, billRate)
        ' The user name equals the contact name, so the employee can be recognised on a page by
        ' that text.
        Exec("INSERT INTO user_table (user_id, clc_user_name, user_hr_id, contact_id, status, is_active, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', 1, 1)",
             userId, name, hrId, contactId)
        Return userId
    End Function

    <Fact>
    Public Sub DetailsTabSavesNameStatusAndAddress()
        Dim number = Unique("PD")
        Dim id = NewProject(number)
        Dim user = OpenProject(id)
        ' The record view's header joins number and name with a colon. For a number N it reads
        ' "N:Project N".
        Assert.Contains(number & ":Project " & number, user.Html)

        ' The Details tab is fetched first so that the following post goes back to it. Its number
        ' box must already hold the project's number.
        Assert.Contains("value=""" & number & """", user.Get("/Project/ProjectDetails.aspx"))
        ' Posting lnkSave as __EVENTTARGET acts as a click on the save link. The number goes back
        ' unchanged, while name, department, status, billing type and city change.
        user.Post(Fields("__EVENTTARGET", "lnkSave", "txtPrjNo", number, "txtPrjName", "Renamed",
                         "txtDepartment", "Design", "ddPrjStatus", "Awarded", "ptype", "radBillable", "txtCity", "Bern"))

        Assert.Contains("Project detail updated successfully.", user.Html)
        Assert.Equal("Renamed", Exec("SELECT project_name FROM project WHERE project_id=@p0", id))
        Assert.Equal("Awarded", Exec("SELECT status FROM project WHERE project_id=@p0", id))
        ' The city lives in project_address rather than in project, so the address row is checked
        ' separately.
        Assert.Equal("Bern", Exec("SELECT project_city FROM project_address WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub DetailsTabLooksUpDepartmentsAndCountriesWithTheirOwnIds()
        Dim department = Unique("Dept"), country = Unique("Land")
        ' Adds one row to value list 24 and one to list 11. Each lookup below must answer with its
        ' own row's id, not one from the other list.
        Dim departmentId = NewListValue(24, department), countryId = NewListValue(11, country)
        Dim user = OpenProject(NewProject(Unique("PK")))
        ' The Details tab is loaded before the lookups, as it would be open in a browser.
        user.Get("/Project/ProjectDetails.aspx")

        ' The lookup answers "description |. id". Trim drops surrounding whitespace, and
        ' ignoreCase lets the id's letter case differ from the lower case of Guid.ToString.
        Assert.Equal(department & " |. " & departmentId.ToString(), user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=Project_Department_ajax&q=" & department).Trim(), ignoreCase:=True)
        Assert.Equal(country & " |. " & countryId.ToString(), user.Get("/Ajax/AOAjax.ashx?action=lookup&sn=Project_Country_ajax&q=" & country).Trim(), ignoreCase:=True)
    End Sub

    <Fact>
    Public Sub RenamingTheFolderRewritesOnlyTheProjectsOwnDocumentPaths()
        Dim number = Unique("RN"), renamed = Unique("RM")
        ' The second project's number is the first's with "-2" appended. Its folder path therefore
        ' contains this project's number as text, and a rewrite matching only that text would also
        ' change the other document, which the last assertion rules out.
        Dim id = NewProject(number), other = NewProject(number & "-2")
        Dim user = OpenProject(other)
        ' hdnDocPath's value starts with the project's folder followed by a ^. The pattern
        ' captures everything before the first ^.
        Dim otherFolder = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^^""]*)\^")
        user = OpenProject(id)
        Dim folder = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^^""]*)\^")
        ' The project's folder is made on disk before any document path in it is recorded.
        Directory.CreateDirectory(folder)
        Dim ownDoc = Guid.NewGuid(), otherDoc = Guid.NewGuid()
        ' One document in each project's folder, both named plan.txt, so only the folder part of
        ' the two paths differs.
        Exec("INSERT INTO document (document_id, file_unc_path, clc_project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", ownDoc, Path.Combine(folder, "plan.txt"), id)
        Exec("INSERT INTO document (document_id, file_unc_path, clc_project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", otherDoc, Path.Combine(otherFolder, "plan.txt"), other)

        user.Get("/Project/ProjectDetails.aspx")
        ' btnYes confirms the save with a new number and the unchanged name, the case that moves
        ' the project's folder.
        user.Post(Fields("txtPrjNo", renamed, "txtPrjName", "Project " & number), button:="btnYes")

        Assert.Equal(renamed, Exec("SELECT project_number FROM project WHERE project_id=@p0", id))
        ' Only that the new number appears in the stored path is checked, not the path's full
        ' form.
        Assert.Contains(renamed, CStr(Exec("SELECT file_unc_path FROM document WHERE document_id=@p0", ownDoc)))
        ' The other project's document must keep its exact path.
        Assert.Equal(Path.Combine(otherFolder, "plan.txt"), Exec("SELECT file_unc_path FROM document WHERE document_id=@p0", otherDoc))
    End Sub

    <Fact>
    Public Sub DetailsTabAddsAPhaseAndAJobCodeAndLinksThem()
        Dim number = Unique("PP")
        Dim id = NewProject(number)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDetails.aspx")
        Dim keep = Fields("txtPrjNo", number, "txtPrjName", "Project " & number)
        ' post copies keep and lays the extra fields over it. Every post therefore resends number
        ' and name, and keep itself never changes.
        Dim post = Sub(extra As Dictionary(Of String, String))
                       Dim f As New Dictionary(Of String, String)(keep)
                       For Each kv In extra
                           f(kv.Key) = kv.Value
                       Next
                       user.Post(f)
                   End Sub
        ' Links are counted through project_phase because project_phase_job_code holds phase ids,
        ' not project ids.
        Dim links = Function() CInt(Exec("SELECT COUNT(*) FROM project_phase_job_code PPJ INNER JOIN project_phase PP ON PP.project_phase_id = PPJ.project_phase_id WHERE PP.project_id=@p0", id))

        ' Adding a main phase first opens an edit box, which the next assertion checks before the
        ' phase is saved.
        post(Fields("__EVENTTARGET", "linkAddMainphase"))
        Assert.Contains("Edit Description", user.Html)
        post(Fields("__EVENTTARGET", "lnkbtnSavePhases", "txtPhaseDetails", "Schematic Design"))
        post(Fields("__EVENTTARGET", "linkAddMainJobcode"))
        ' The job code is saved with its name and a bill rate of 100.
        post(Fields("__EVENTTARGET", "lnkbtnSaveJobcodes", "txtJobCodeDetails", "Drafting", "txtBillRate", "100"))
        Assert.Equal("Schematic Design", Exec("SELECT phase_name FROM project_phase WHERE project_id=@p0", id))
        Assert.Equal("Drafting", Exec("SELECT job_code_name FROM project_job_code WHERE project_id=@p0", id))

        ' The job code's check box under the selected phase links the two; clearing it unlinks them.
        post(Fields("__EVENTTARGET", "treeviewPhases", "__EVENTARGUMENT", "sel|0"))
        ' The previous post selected the first phase node with sel|0. Ticking the first job code's
        ' check box and saving makes one link.
        post(Fields("__EVENTTARGET", "lnkSave", "treeviewJobCodes_cs_0", "on"))
        Assert.Equal(1, links())
        ' Saving without treeviewJobCodes_cs_0 is how an unticked box arrives, because browsers
        ' send nothing for an unchecked check box. The link is removed.
        post(Fields("__EVENTTARGET", "lnkSave"))
        Assert.Equal(0, links())
    End Sub

    <Fact>
    Public Sub DetailsTabAddsATeamMemberAtTheHrRateAndUpdatesTheRate()
        Dim number = Unique("PT")
        Dim id = NewProject(number)
        Dim employee = NewEmployee("Tom " & number, 85D)
        Dim role = "Architect " & number
        NewListValue(4, role)
        Dim user = OpenProject(id)
        ' The Details tab must list the new employee's id before it can be added.
        Assert.Contains(employee.ToString(), user.Get("/Project/ProjectDetails.aspx"))
        Dim keep = Fields("txtPrjNo", number, "txtPrjName", "Project " & number)

        ' The collection initializer adds hdn_EmpId to a copy, so keep stays just number and name
        ' for the later update. btnOk adds the member at 85, the HR rate.
        user.Post(New Dictionary(Of String, String)(keep) From {{"hdn_EmpId", employee.ToString()}}, button:="btnOk")
        Assert.Equal(85D, CDec(Exec("SELECT bill_rate FROM project_member WHERE project_id=@p0 AND user_id=@p1", id, employee)))

        ' The grid row's name prefix, such as grid$ctl02, is taken from its bill rate box so that
        ' the row's other boxes can be named after it.
        Dim row = Find(user.Html, "name=""(grid\$ctl\d+)\$txtBillRate""")
        ' The Update link's postback target is HTML-encoded in the page, so &#39; stands for the
        ' quotes around it.
        Dim update = Find(user.Html, "__doPostBack\(&#39;(grid\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Update")
        ' Update posts the row's new rate, a role from value list 4 and the active box ticked.
        ' Both rate and role must then be stored on the member row.
        user.Post(New Dictionary(Of String, String)(keep) From {{"__EVENTTARGET", update}, {row & "$txtBillRate", "120"}, {row & "$txtRole", role}, {row & "$chkFlagActive", "on"}})
        Assert.Equal(120D, CDec(Exec("SELECT bill_rate FROM project_member WHERE project_id=@p0 AND user_id=@p1", id, employee)))
        Assert.Equal(role, Exec("SELECT member_role FROM project_member WHERE project_id=@p0 AND user_id=@p1", id, employee))
    End Sub

    <Fact>
    Public Sub AnEmployeeJoinsTheTeamOnlyOnce()
        Dim number = Unique("PO")
        Dim id = NewProject(number)
        Dim employee = NewEmployee("Ann " & number, 70D)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDetails.aspx")
        Dim add = Fields("txtPrjNo", number, "txtPrjName", "Project " & number, "hdn_EmpId", employee.ToString())

        user.Post(add, button:="btnOk")
        ' After the first add, the employee is no longer offered in ddlEmployees. The second post
        ' sends the same id anyway.
        Assert.DoesNotContain("value=""" & employee.ToString() & """", Regex.Match(user.Html, "<select name=""ddlEmployees"".*?</select>", RegexOptions.Singleline).Value)
        user.Post(add, button:="btnOk")

        ' Two adds must still leave exactly one member row.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM project_member WHERE project_id=@p0 AND user_id=@p1", id, employee)))
    End Sub

    <Fact>
    Public Sub TemplateJobCodesAreCopiedEachWithItsOwnRate()
        Dim number = Unique("PJ")
        Dim id = NewProject(number)
        ' A fresh project type id keeps this template apart from any other. Its rows are deleted
        ' by that id at the end.
        Dim type = Guid.NewGuid()
        ' the template: Root > A (rate 100), B (no rate) > B1 (rate 100), B2 (no rate)
        Dim codes As New Dictionary(Of String, Guid)
        ' Each entry is name:parent:rate, and parents come before children because a child's
        ' parent id is read from codes, filled by earlier entries. For example "B1:B:100" splits
        ' into B1, B and 100, giving parent codes("B") and rate 100.0.
        For Each c In {"Root::", "A:Root:100", "B:Root:", "B1:B:100", "B2:B:"}
            Dim part = c.Split(":"c), code = Guid.NewGuid()
            codes(part(0)) = code
            ' An empty parent or rate becomes DBNull. sort_order is codes.Count after the add, so
            ' 1 to 5 in list order. Descriptions get the number appended so the names stay
            ' distinct between runs.
            Exec("INSERT INTO pref_job_codes (pref_job_code_id, description, parent_id, bill_rate, cap_flag, active_flag, ol_client_id, pref_project_types_id, sort_order) VALUES (@p0, @p1, @p2, @p3, 1, 1, 1, @p4, @p5)",
                 code, part(0) & " " & number, If(part(1) = "", CObj(DBNull.Value), codes(part(1))), If(part(2) = "", CObj(DBNull.Value), CDbl(part(2))), type, codes.Count)
        Next
        ' Try/Finally removes the template rows even when an assertion fails, since they are not
        ' tied to the test's project.
        Try
            Dim user = OpenProject(id)
            user.Get("/Project/ProjectDetails.aspx")
            ' btnjobcodeOk copies the template under Root, whose id is in hdn_jobcode, for the
            ' type in hdnProjectTypeId.
            user.Post(Fields("txtPrjNo", number, "txtPrjName", "Project " & number, "hdnProjectTypeId", type.ToString(), "hdn_jobcode", codes("Root").ToString()), button:="btnjobcodeOk")

            Dim rate = Function(name As String) Exec("SELECT bill_rate FROM project_job_code WHERE project_id=@p0 AND job_code_name=@p1", id, name & " " & number)
            ' B1 keeps its own 100. B and B2, which had no rate, must stay null rather than take a
            ' parent's or a sibling's rate.
            Assert.Equal(100.0, CDbl(rate("B1")))
            Assert.Equal(DBNull.Value, rate("B"))
            Assert.Equal(DBNull.Value, rate("B2"))
        Finally
            Exec("DELETE FROM pref_job_codes WHERE pref_project_types_id=@p0", type)
        End Try
    End Sub

    <Fact>
    Public Sub GeneralTabSavesTheMiscData()
        Dim id = NewProject(Unique("PG"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")

        ' imgbtnSaveData is posted as an image button. The first save of the misc data reports a
        ' newly created record.
        user.Post(Fields("txtDiscShort", "Short text", "txtNotes", "Secret note"), imageButton:="imgbtnSaveData")

        Assert.Contains("New record created successfully.", user.Html)
        Assert.Equal("Short text", Exec("SELECT description_short FROM project_misc WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub GeneralTabAddsAMilestone()
        Dim id = NewProject(Unique("GM"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")

        ' The milestone name arrives through the hidden hdntxtMilestoneName field.
        user.Post(Fields("hdntxtMilestoneName", "Permit granted"), button:="btnAddMilestones")

        ' The new event is found by project, name and a fixed event type id, and is expected to
        ' start as Pending.
        Assert.Equal("Pending", Exec("SELECT clc_eventstatus FROM event WHERE project_id=@p0 AND name='Permit granted' AND event_type_id='00000001-0000-0000-0000-000000000000'", id))
        Assert.Contains("Permit granted", user.Html)
    End Sub

    <Fact>
    Public Sub GeneralTabAddsAFunctionCodeAndAProfileCode()
        Dim id = NewProject(Unique("GK"))
        ' One row each in value lists 15 and 16. Each grid's footer is expected to store the id
        ' posted to it.
        Dim functionCode = NewListValue(15, "Offices"), profileCode = NewListValue(16, "Schools")
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")
        ' add finds the grid's footer row prefix from its hidden description field and the Add
        ' link's encoded postback target. It then posts the code id in that field. It reads
        ' user.Html each time, so the second call works on the page the first post returned.
        Dim add = Sub(grid As String, code As Guid)
                      Dim footer = Find(user.Html, "name=""(" & grid & "\$ctl\d+)\$HiddenFooterDescription""")
                      Dim button = Find(user.Html, "__doPostBack\(&#39;(" & grid & "\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Add")
                      user.Post(Fields("__EVENTTARGET", button, footer & "$HiddenFooterDescription", code.ToString()))
                  End Sub

        add("gridFunctionCodes", functionCode)
        add("gridProfileCodes", profileCode)

        Assert.Equal(functionCode, Exec("SELECT function_code_id FROM project_function_codes WHERE project_id=@p0", id))
        Assert.Equal(profileCode, Exec("SELECT profile_code_id FROM project_profile_code WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub GeneralTabMarksATeamMemberForProposals()
        Dim id = NewProject(Unique("GT"))
        Dim member = Guid.NewGuid()
        ' The member is inserted directly, leaving flag_use_for_proposal to the table. The
        ' employee's name uses the project id in N format to stay unique.
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, member_role, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 'Architect', 1, 1)", member, id, NewEmployee("Eve " & id.ToString("N"), 60D))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")

        Dim row = Find(user.Html, "name=""(gridTeam\$ctl\d+)\$chkFlagUse""")
        ' The row's $ctl00 control is the event target and the check box goes in ticked, so the
        ' row's own postback stores the flag as 1.
        user.Post(Fields("__EVENTTARGET", row & "$ctl00", row & "$chkFlagUse", "on"))

        Assert.Equal(1, CInt(Exec("SELECT flag_use_for_proposal FROM project_member WHERE project_member_id=@p0", member)))
    End Sub

    <Fact>
    Public Sub GeneralTabSetsThePhotoFolderChosenInTheFolderTree()
        Dim id = NewProject(Unique("GF"))
        Dim user = OpenProject(id)
        ' The Documents tab gives the project's root folder, which the photo folder is made under.
        Dim root = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^^""]*)\^")
        Directory.CreateDirectory(root & "Photos")
        ' The folder row stores its path with backslashes. The same path is posted below with each
        ' \ written as *|*.
        Dim folder = Guid.NewGuid(), folderPath = (root & "Photos").Replace("/", "\")
        Exec("INSERT INTO document (document_id, title, file_unc_path, is_folder, clc_project_id, document_status, ol_client_id) VALUES (@p0, 'Photos', @p1, 1, @p2, 'Active', 1)", folder, folderPath, id)
        user.Get("/Project/ProjectGeneral.aspx")

        ' sel|0_0 selects the first child of the tree's root.
        user.Post(Fields("__EVENTTARGET", "tvProjectStructure", "__EVENTARGUMENT", "sel|0_0"))
        ' OK saves, as the photo folder, the document whose path matches hdnNodePath.
        user.Post(Fields("hdnNodePath", folderPath.Replace("\", "*|*")), button:="btnOk")

        Assert.Equal(folder, Exec("SELECT photo_folder_id FROM project_misc WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub GeneralTabSaysSoWhenTheChosenPhotoFolderIsNotAmongTheDocuments()
        Dim id = NewProject(Unique("GN"))
        Dim user = OpenProject(id)
        Dim root = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^^""]*)\^")
        ' The folder exists on disk, but no document row names it.
        Directory.CreateDirectory(root & "Site photos")
        user.Get("/Project/ProjectGeneral.aspx")

        user.Post(Fields("__EVENTTARGET", "tvProjectStructure", "__EVENTARGUMENT", "sel|0_0"))
        user.Post(Fields("hdnNodePath", (root & "Site photos").Replace("/", "\").Replace("\", "*|*")), button:="btnOk")

        ' The page answers with this alert and still renders the folder tree for another choice.
        Assert.Contains("alert('The photo folder could not be saved.');", user.Html)
        Assert.Contains("name=""tvProjectStructure", user.Html)
    End Sub

    <Fact>
    Public Sub ChoosingThePhotoFolderKeepsTheSavedMiscData()
        Dim id = NewProject(Unique("GK"))
        Dim user = OpenProject(id)
        Dim root = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^^""]*)\^")
        Directory.CreateDirectory(root & "Photos")
        Dim folder = Guid.NewGuid(), folderPath = (root & "Photos").Replace("/", "\")
        Exec("INSERT INTO document (document_id, title, file_unc_path, is_folder, clc_project_id, document_status, ol_client_id) VALUES (@p0, 'Photos', @p1, 1, @p2, 'Active', 1)", folder, folderPath, id)
        user.Get("/Project/ProjectGeneral.aspx")
        ' The misc data is saved first. The later folder choice must update that same project_misc
        ' row without clearing description_short.
        user.Post(Fields("txtDiscShort", "Short text", "txtSiteArea", "1200"), imageButton:="imgbtnSaveData")

        user.Post(Fields("__EVENTTARGET", "tvProjectStructure", "__EVENTARGUMENT", "sel|0_0"))
        user.Post(Fields("hdnNodePath", folderPath.Replace("\", "*|*")), button:="btnOk")

        Assert.Equal(folder, Exec("SELECT photo_folder_id FROM project_misc WHERE project_id=@p0", id))
        Assert.Equal("Short text", Exec("SELECT description_short FROM project_misc WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub GeneralTabShowsCashAndAccruedProfit()
        Dim id = NewProject(Unique("GP"))
        ' One invoice of 1000 without tax, and one complete time slip costing 50 × 4 = 200.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_amount, tax_amount1, tax_amount2) VALUES (@p0, @p1, 1000, 0, 0)", Guid.NewGuid(), id)
        Exec("INSERT INTO time_expense (time_expense_id, project_id, cost_rate, hours, completion_image, slip_type_id) VALUES (@p0, @p1, 50, 4, 'Complete', 1)", Guid.NewGuid(), id)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")
        Dim profit = Function() Find(user.Html, "value=""([^""]*)"" name=""txtTotalAccuredProfit""")

        ' cash counts payments received (none), accrual the invoices
        user.Post(Fields("viewType", "radioCash"))
        ' Cash: with no payments, 0 − 200 is shown as ($200.00).
        Assert.Equal("($200.00)", profit())
        user.Post(Fields("viewType", "radioAccured"))
        ' Accrual: 1000 − 200 = 800, and 800 of the 1000 invoiced is the 80% shown.
        Assert.Equal("$800.00", profit())
        Assert.Contains("value=""80%""", user.Html)
    End Sub

    <Fact>
    Public Sub LogsTabAddsANoteAndDeletesIt()
        Dim number = Unique("PN")
        Dim id = NewProject(number)
        Dim type = NewListValue(7, "Phone " & number)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")
        Dim notes = Function() CInt(Exec("SELECT COUNT(*) FROM note_project WHERE project_id=@p0", id))

        ' The note type goes in as text in txtType and as its id in HiddenType. bt_add saves a
        ' note linked to the project through note_project.
        user.Post(Fields("txt_date_Entry", "12/15/2026", "txt_Start", "10:00 AM", "txtType", "Phone " & number, "HiddenType", type.ToString(), "txtDescription", "Called the client"), button:="bt_add")
        Assert.Contains("Called the client", user.Html)
        Assert.Equal("Called the client", Exec("SELECT N.note_comment FROM note N INNER JOIN note_project NP ON NP.note_id = N.note_id WHERE NP.project_id=@p0", id))

        ' The delete control is an image input, so the post sends its .x and .y click coordinates,
        ' as a browser does.
        Dim delete = Find(user.Html, "name=""(grid\$ctl\d+\$cmd_deleteSlip)""")
        user.Post(Fields(delete & ".x", "1", delete & ".y", "1"))
        Assert.Equal(0, notes())
        Assert.DoesNotContain("Called the client", user.Html)
    End Sub

    <Fact>
    Public Sub LogsTabAddsADrawing()
        Dim number = Unique("PW")
        Dim id = NewProject(number)
        ' Reads the id of the Issued row already in value list 14; nothing is inserted.
        Dim status = Exec("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 14 AND description = 'Issued'")
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")

        ' Hiddenstatus carries that id and txtstatus its text. The drawing's stored status_id must
        ' equal the id.
        user.Post(Fields("txtdrawing_no", "A-101", "txtdate_issued", "12/01/2026", "txtlatestrev", "B", "txttitle", "Ground floor plan", "Hiddenstatus", status.ToString(), "txtstatus", "Issued"), button:="btnAddDrawing")

        Assert.Contains("Ground floor plan", user.Html)
        Assert.Equal("A-101", Exec("SELECT D.drawing_nr FROM drawing D INNER JOIN drawing_project DP ON DP.drawing_id = D.drawing_id WHERE DP.project_id=@p0", id))
        Assert.Equal(status, Exec("SELECT D.status_id FROM drawing D INNER JOIN drawing_project DP ON DP.drawing_id = D.drawing_id WHERE DP.project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub NoteWindowSavesANoteThatTheLogsTabLists()
        Dim number = Unique("NW")
        Dim id = NewProject(number)
        Dim type = NewListValue(7, "Meeting " & number)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")

        user.Get("/Project/ProjectNotesDetailview.aspx?Page=Project&LogPage=Project")
        ' donBtn saves the note. Its type is stored as the row's description text in
        ' clc_note_type, which is checked next.
        user.Post(Fields("ddlNoteType", type.ToString(), "txtComments", "Site meeting minutes", "txtCreatedDate", "12/10/2026", "txtCreateTime", "09:30 AM"), button:="donBtn")

        Assert.Equal("Meeting " & number, Exec("SELECT N.clc_note_type FROM note N INNER JOIN note_project NP ON NP.note_id = N.note_id WHERE NP.project_id=@p0", id))
        ' The Logs tab, fetched again, lists the note made in the window.
        Assert.Contains("Site meeting minutes", user.Get("/Project/ProjectLogs.aspx"))
    End Sub

    <Fact>
    Public Sub NoteWindowSavesTheTimeOfANoteEdited()
        Dim id = NewProject(Unique("NE"))
        Dim type = NewListValue(7, "Meeting " & id.ToString("N"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")
        user.Get("/Project/ProjectNotesDetailview.aspx?Page=Project&LogPage=Project")
        user.Post(Fields("ddlNoteType", type.ToString(), "txtComments", "Site meeting", "txtCreatedDate", "12/10/2026", "txtCreateTime", "09:30 AM"), button:="donBtn")
        ' The new note's id is read through its link to the project.
        Dim note = Exec("SELECT note_id FROM note_project WHERE project_id=@p0", id).ToString()

        ' Opening the window with noteID edits that note instead of making another.
        user.Get("/Project/ProjectNotesDetailview.aspx?Page=Project&LogPage=Project&noteID=" & note)
        ' Only the time changes and no date is posted. create_date must keep the first save's day
        ' and take 10:15 as its time.
        user.Post(Fields("ddlNoteType", type.ToString(), "txtComments", "Site meeting", "txtCreateTime", "10:15 AM"), button:="donBtn")

        Assert.Equal(New Date(2026, 12, 10, 10, 15, 0), CDate(Exec("SELECT create_date FROM note WHERE note_id=@p0", Guid.Parse(note))))
    End Sub

    <Fact>
    Public Sub ANoteWindowOpenedOutsideAProjectMakesItsNoteAndLinksAContact()
        Dim name = Unique("Noted"), contact = NewContact(name)
        ' A fresh logged-in session that never opened a project.
        Dim user As New WebUser()
        user.LogIn()
        ' neither a project's nor a contact's window: no project is known
        user.Get("/Project/ProjectNotesDetailview.aspx")
        ' btnAddContact links the contact whose id is in hdn_contact. The window must have made a
        ' note for note_contact to refer to.
        user.Post(Fields("hdn_contact", contact.ToString()), button:="btnAddContact")

        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM note_contact NC INNER JOIN note N ON N.note_id = NC.note_id WHERE NC.contact_id=@p0", contact)))
        Assert.Contains(name, user.Html)
    End Sub

    <Fact>
    Public Sub SubmittalWindowSavesASubmittalThatTheLogsTabLists()
        Dim number = Unique("SW")
        Dim id = NewProject(number)
        Dim type = NewListValue(12, "Shop drawings " & number)
        Dim user = OpenProject(id)
        Dim logs = user.Get("/Project/ProjectLogs.aspx")
        ' The Logs tab carries the project's id as a field value, which the submittal window
        ' depends on.
        Assert.Contains("value=""" & id.ToString() & """", logs)

        user.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & id.ToString())
        ' ddlStatus is posted with a fixed status id. The Logs tab is then expected to show
        ' Pending for the submittal.
        user.Post(Fields("ddlType", type.ToString(), "txtSbmittalno", "S-001", "txtdescription", "Steel shop drawings", "ddlStatus", "0003d61b-0000-0000-0000-000000000000"), button:="donBtn")

        Assert.Equal("S-001", Exec("SELECT S.submittal_nr FROM submittal S INNER JOIN submittal_project SP ON SP.submittal_id = S.submittal_id WHERE SP.project_id=@p0", id))
        logs = user.Get("/Project/ProjectLogs.aspx")
        Assert.Contains("Steel shop drawings", logs)
        Assert.Contains("Pending", logs)
    End Sub

    <Fact>
    Public Sub RfiWindowSavesAnRfiThatTheLogsTabLists()
        Dim id = NewProject(Unique("RW"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")

        ' The record view hands the project to its frame, whose first load makes the RFI and
        ' reopens the view on it.
        user.Get("/Project/ProjectRFIDetailView.aspx?Page=Project&LogPage=Project")
        ' RefreshbottomGrid's first argument is the project's id.
        Assert.Equal(id.ToString(), Find(user.Html, "RefreshbottomGrid\('([^']*)',''\)"))
        ' An empty RFI_ID makes the frame create the RFI. The frame then sends the parent window
        ' to a URL holding the new id, which is captured next.
        user.Get("/Project/ProjectRFIDetail.aspx?Project_ID=" & id.ToString() & "&RFI_ID=&LogPage=Project")
        Dim rfiId = Find(user.Html, "parent.window.location='[^']*RFI_ID=([0-9a-f-]{36})'")
        ' The frame is loaded again with that id before posting, so that Done edits the RFI just
        ' made.
        user.Get("/Project/ProjectRFIDetail.aspx?Project_ID=" & id.ToString() & "&RFI_ID=" & rfiId & "&LogPage=Project")
        user.Post(Fields("txtRfiNumber", "RFI-7", "txtDescription", "Which beam size?", "txtDueDate", "12/20/2026"), button:="donBtn")

        Assert.Equal("RFI-7", Exec("SELECT R.rfi_number FROM rfi R INNER JOIN rfi_project RP ON RP.rfi_id = R.rfi_id WHERE RP.project_id=@p0", id))
        ' The new RFI's status resolves through value_lists_values to Open.
        Assert.Equal("Open", Exec("SELECT V.description FROM rfi R INNER JOIN value_lists_values V ON V.vl_values_id = R.status_id WHERE R.rfi_id=@p0", Guid.Parse(rfiId)))
        Assert.Contains("Which beam size?", user.Get("/Project/ProjectLogs.aspx"))
    End Sub

    <Fact>
    Public Sub DrawingWindowSavesADrawingThatTheLogsTabLists()
        Dim number = Unique("DW")
        Dim id = NewProject(number)
        Dim status = Exec("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 14 AND description = 'Superseded'")
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")

        user.Get("/Project/ProjectDrawingDetailView.aspx?Page=Project&LogPage=Project")
        ' Like the RFI view, the drawing view passes the project id to RefreshbottomGrid, but with
        ' a single argument.
        Assert.Equal(id.ToString(), Find(user.Html, "RefreshbottomGrid\('([^']*)'\)"))
        ' As with the RFI, an empty drawingID makes the drawing, and the redirect carries its id.
        user.Get("/Project/ProjectDrawingDetail.aspx?Project_ID=" & id.ToString() & "&drawingID=&LogPage=Project&createUserID=")
        Dim drawingId = Find(user.Html, "parent.window.location='[^']*drawingID=([0-9a-f-]{36})'")
        user.Get("/Project/ProjectDrawingDetail.aspx?Project_ID=" & id.ToString() & "&drawingID=" & drawingId & "&LogPage=Project&createUserID=")
        ' The status is posted as the id read from value list 14. Both title and status_id are
        ' checked against the saved row.
        user.Post(Fields("txtDrawingNo", "A-201", "txtDrawingTitle", "Roof plan", "ddlStatus", status.ToString(), "txtDateIssued", "12/02/2026"), button:="donBtn")

        Assert.Equal("Roof plan", Exec("SELECT title FROM drawing WHERE drawing_id=@p0", Guid.Parse(drawingId)))
        Assert.Equal(status, Exec("SELECT status_id FROM drawing WHERE drawing_id=@p0", Guid.Parse(drawingId)))
        Assert.Contains("Roof plan", user.Get("/Project/ProjectLogs.aspx"))
    End Sub

    <Fact>
    Public Sub SubmittalWindowLinksAProjectContactOnceAndUnlinksIt()
        Dim number = Unique("SC")
        Dim id = NewProject(number)
        ' The project's own client is read back and made a project contact, so the submittal
        ' window can offer it.
        Dim contact = CType(Exec("SELECT contact_id FROM project WHERE project_id=@p0", id), Guid)
        Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, contact_role, is_active, ol_client_id) VALUES (@p0, @p1, @p2, 'Client', 1, 1)", Guid.NewGuid(), id, contact)
        Dim user = OpenProject(id)
        ' the Logs tab clears the session's contact, which a new submittal would link too
        user.Get("/Project/ProjectLogs.aspx")
        user.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & id.ToString())
        ' Opening the new-submittal window has already created the submittal and its project link.
        Dim submittal = Exec("SELECT S.submittal_id FROM submittal S INNER JOIN submittal_project SP ON SP.submittal_id = S.submittal_id WHERE SP.project_id=@p0", id)
        Dim links = Function() CInt(Exec("SELECT COUNT(*) FROM submittal_contact WHERE submittal_id=@p0", submittal))

        ' The same contact is added twice. links must still count one, and the page must show the
        ' client's name.
        user.Post(Fields("hdn_contact", contact.ToString()), button:="btnAddContact")
        user.Post(Fields("hdn_contact", contact.ToString()), button:="btnAddContact")
        Assert.Equal(1, links())
        Assert.Contains("Client " & number, user.Html)

        ' The contact row's delete is an image input, posted with click coordinates.
        Dim delete = Find(user.Html, "name=""(gridContact\$ctl\d+\$lnkDelete)""")
        user.Post(Fields(delete & ".x", "1", delete & ".y", "1"))
        Assert.Equal(0, links())
    End Sub

    <Fact>
    Public Sub ASubmittalsToDoTakesTheDocumentsOfThatSubmittal()
        Dim number = Unique("ST")
        Dim id = NewProject(number), other = NewProject(number & "-2")
        Dim employee = NewEmployee("Sam " & number, 80D)
        ' An active member of the project can be chosen as the to-do's responsible user.
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, ol_client_id, flag_active) VALUES (@p0, @p1, @p2, 1, 1)", Guid.NewGuid(), id, employee)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")
        user.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & id.ToString())
        Dim name = Unique("spec") & ".txt"
        ' The file goes in through Attach_Document on this submittal's window.
        user.PostFile(Fields("__EVENTTARGET", "Attach_Document", "__EVENTARGUMENT", ""), "fileUploaddocument", name, Text.Encoding.UTF8.GetBytes("spec"))
        ' meanwhile a window of another project's new submittal, with no documents, opens
        Dim another = OpenProject(other)
        ' A second session is used, so the window just opened does not replace this user's
        ' submittal.
        another.Get("/Project/ProjectLogs.aspx")
        another.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & other.ToString())

        ' lnkCreateToDo, with a planned date and a responsible user, makes the to-do from this
        ' window's submittal.
        user.Post(Fields("__EVENTTARGET", "lnkCreateToDo", "__EVENTARGUMENT", "", "txtPlanned", "12/20/2026", "ddlResponsibleuser", employee.ToString()))

        ' The query counts the uploaded document's links to events other than this submittal's own
        ' event. Exactly one is expected, the to-do's.
        Dim submittal = Exec("SELECT submittal_id FROM submittal_project WHERE project_id=@p0", id)
        ' the to-do's event, not the submittal's own, has the document
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM event_document ED INNER JOIN document D ON D.document_id = ED.document_id INNER JOIN submittal S ON S.submittal_id = @p0 WHERE D.title = @p1 AND ED.event_id <> S.event_id", submittal, name)))
    End Sub

    <Fact>
    Public Sub ARefusedStatusChangeKeepsTheSubmittalsOwnStatus()
        Dim number = Unique("SS")
        Dim id = NewProject(number), other = NewProject(number & "-2")
        ' pending is the status id this test expects the first submittal to keep. approved is a
        ' new row in value list 17.
        Dim pending = New Guid("0003d61b-0000-0000-0000-000000000000"), approved = NewListValue(17, "Approved " & number)
        Dim admin As WebUser = Nothing
        ' Opens a new-submittal window for each project. After the loop, admin is the session of
        ' the second project, reused for the user pages.
        For Each project In {id, other}
            admin = OpenProject(project)
            admin.Get("/Project/ProjectLogs.aspx")
            admin.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString())
        Next
        ' One submittal per project. The second is set to approved directly, so its window shows a
        ' different status from the first's.
        Dim submittal = Exec("SELECT submittal_id FROM submittal_project WHERE project_id=@p0", id), approvedOne = Exec("SELECT submittal_id FROM submittal_project WHERE project_id=@p0", other)
        Exec("UPDATE submittal SET status_id=@p0 WHERE submittal_id=@p1", approved, approvedOne)
        ' a user whose privileges deny changing a submittal's status
        Dim logon = Unique("s")
        ' The Users page saves a new user from hdnUserDetails: name, a code, logon and password,
        ' separated by ^.
        admin.Get("/Preference/Preference.aspx")
        admin.Get("/Preference/UsersDetails.aspx")
        admin.Post(Fields("hdnUserDetails", "User " & logon & "^US^" & logon & "^pw"), button:="btnDone")
        ' The new user is made licensed so it can log in.
        Exec("UPDATE user_table SET is_licensed = 1 WHERE user_logon = @p0", logon)
        ' Only the new user's change_status privilege in the Submittals category is denied.
        Exec("UPDATE user_security_privilege SET is_allowed = 0 WHERE user_id = (SELECT user_id FROM user_table WHERE user_logon = @p0) AND security_privilege_id IN " &
             "(SELECT p.security_privilege_id FROM security_privilege p JOIN security_privilege_category c ON c.security_privilege_category_id = p.security_privilege_category_id WHERE c.name = 'Submittals' AND p.code = 'change_status')", logon)
        Dim user As New WebUser()
        user.LogIn(logon, "pw")
        ' The restricted user opens the first submittal by its id.
        user.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&submittalID=" & submittal.ToString())
        ' meanwhile the approved one opens in another window
        Dim another As New WebUser()
        ' A second session of the same user opens the approved submittal. Any state the two
        ' windows share would then hold the approved status.
        another.LogIn(logon, "pw")
        another.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&submittalID=" & approvedOne.ToString())

        ' the change is refused and the list goes back to the submittal's own status, which Done saves
        user.Post(Fields("__EVENTTARGET", "ddlStatus", "__EVENTARGUMENT", "", "ddlStatus", approved.ToString()))
        ' Reads the option marked selected after the refusal and posts it back with Done, as a
        ' browser would send the list's value.
        Dim shown = Find(user.Html, "(?s)<select name=""ddlStatus""[^>]*>.*?<option selected=""selected"" value=""([^""]*)""")
        user.Post(Fields("ddlStatus", shown), button:="donBtn")

        ' The stored status must still be pending, not approved from the other window.
        Assert.Equal(pending, Exec("SELECT status_id FROM submittal WHERE submittal_id=@p0", submittal))
    End Sub

    <Fact>
    Public Sub EventsTabAddsAnAppointmentAndDeletesIt()
        Dim number = Unique("EV")
        Dim id = NewProject(number)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectEvents.aspx")
        Dim events = Function() CInt(Exec("SELECT COUNT(*) FROM event WHERE project_id=@p0", id))

        ' A fixed type id, title, date, start time and two hours. bt_add saves, and the event's
        ' type is expected to be stored as Appointment.
        user.Post(Fields("ddlType", "00000003-0000-0000-0000-000000000000", "txt_title", "Kickoff " & number, "txt_date_Entry", "12/18/2026", "txt_Start", "10:00 AM", "txt_hrs", "2"), button:="bt_add")
        Assert.Contains("Kickoff " & number, user.Html)
        Assert.Equal("Appointment", Exec("SELECT event_type FROM event WHERE project_id=@p0", id))

        ' The event grid's delete is an image input, posted with click coordinates.
        Dim delete = Find(user.Html, "name=""(grid_event\$ctl\d+\$cmd_deleteEvent)""")
        user.Post(Fields(delete & ".x", "1", delete & ".y", "1"))
        Assert.Equal(0, events())
    End Sub

    <Fact>
    Public Sub ChecklistTaskIsAddedAndCompleted()
        Dim id = NewProject(Unique("PC"))
        Dim phase = Guid.NewGuid(), taskType = Guid.NewGuid()
        ' One phase with one task type, which the checklist's filter page then offers.
        Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, ol_client_id, sort_order, flag_active) VALUES (@p0, @p1, 'Design development', 1, 1, 1)", phase, id)
        Exec("INSERT INTO project_task_type (project_task_type_id, description, project_phase_id, ol_client_id) VALUES (@p0, 'Drawings', @p1, 1)", taskType, phase)
        Dim user = OpenProject(id)

        ' The tab links its filter page in a single-quoted href. HtmlDecode turns entities such as
        ' &amp; back before the link is fetched.
        Dim link = System.Net.WebUtility.HtmlDecode(Find(user.Get("/Project/ProjectCheckLists.aspx"), "href='(ProjectCheckListsFilters\.aspx[^']*)'"))
        user.Get("/Project/" & link)
        ' lnkMain with cmbType adds a main task of that type, and the page opens an edit box for
        ' it.
        user.Post(Fields("__EVENTTARGET", "lnkMain", "cmbType", taskType.ToString()))
        Assert.Contains("Edit Description", user.Html)
        ' The new task is found by its phase.
        Dim task = Exec("SELECT project_task_id FROM project_task WHERE phase_id=@p0", phase)

        Dim window = "/Project/ProjectCheckListTaskview.aspx?Task_Id=" & task.ToString() & "&PhaseId=" & phase.ToString()
        ' Done with the name and comment edited, the status left as it was (hdnlabelChgd false)
        user.Get(window)
        ' Without hdnlabelChgd the status is left alone: name and comment change while the status
        ' stays Pending.
        user.Post(Fields("txtTask", "Check door schedule", "txtdescription", "Doors of level 2"), button:="btdone")
        Assert.Equal("Doors of level 2", Exec("SELECT task_comment FROM project_task WHERE project_task_id=@p0", task))
        Assert.Equal("Pending", Exec("SELECT status FROM project_task WHERE project_task_id=@p0", task))

        ' a click on the status (fp_ChangeTaskStatus) gives hdnStatus the next one and hdnlabelChgd true
        user.Get(window)
        ' Only the status fields are posted. The task name saved before must not be blanked, as
        ' the last assertion checks.
        user.Post(Fields("hdnStatus", "Completed", "hdnlabelChgd", "true"), button:="btdone")

        Assert.Equal("Completed", Exec("SELECT status FROM project_task WHERE project_task_id=@p0", task))
        Assert.Equal("Check door schedule", Exec("SELECT task FROM project_task WHERE project_task_id=@p0", task))
    End Sub

    <Fact>
    Public Sub SavingASubtaskKeepsItsParentsStartDate()
        Dim id = NewProject(Unique("PS"))
        Dim phase = Guid.NewGuid(), parent = Guid.NewGuid(), child = Guid.NewGuid()
        Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, ol_client_id, sort_order, flag_active) VALUES (@p0, @p1, 'Design development', 1, 1, 1)", phase, id)
        ' A parent task with children and a start date, and one child of it with neither.
        Exec("INSERT INTO project_task (project_task_id, project_id, phase_id, task, node_has_children, node_expanded, budget_start_date, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 'Drawings', 1, 1, '2026-03-02', 1, 1)", parent, id, phase)
        Exec("INSERT INTO project_task (project_task_id, project_id, phase_id, parent_id, task, node_has_children, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, @p3, 'Doors', 0, 1, 1)", child, id, phase, parent)
        Dim user = OpenProject(id)

        user.Get("/Project/ProjectCheckListTaskview.aspx?Task_Id=" & child.ToString() & "&PhaseId=" & phase.ToString())
        ' 12 budget hours on the child. Saving carries them up to the parent, whose start date
        ' must survive that update.
        user.Post(Fields("txthrs", "12"), button:="btdone")

        Assert.Equal(12D, CDec(Exec("SELECT budget_hours FROM project_task WHERE project_task_id=@p0", parent)))
        ' The VB literal is read month first, so it is the same day as the inserted ISO value.
        Assert.Equal(#3/2/2026#, CDate(Exec("SELECT budget_start_date FROM project_task WHERE project_task_id=@p0", parent)))
    End Sub

    <Fact>
    Public Sub UntickingAChecklistTasksToDoRemovesIt()
        Dim id = NewProject(Unique("PU"))
        Dim phase = Guid.NewGuid(), task = Guid.NewGuid()
        Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, ol_client_id, sort_order, flag_active) VALUES (@p0, @p1, 'Design development', 1, 1, 1)", phase, id)
        Exec("INSERT INTO project_task (project_task_id, project_id, phase_id, task, node_has_children, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 'Doors', 0, 1, 1)", task, id, phase)
        ' An event tied to the task through task_id. @p0 fills both date columns with today.
        Exec("INSERT INTO event (name, event_type_id, start_datetime, event_date, project_id, task_id, ol_client_id, flag_progress_done) VALUES ('Doors', '00000002-0000-0000-0000-000000000000', @p0, @p0, @p1, @p2, 1, 0)", Date.Today, id, task)
        Dim user = OpenProject(id)

        user.Get("/Project/ProjectCheckListTaskview.aspx?Task_Id=" & task.ToString() & "&PhaseId=" & phase.ToString())
        ' A chkbox postback without its value arrives as an unticked box, which must delete the
        ' task's event.
        user.Post(Fields("__EVENTTARGET", "chkbox"))

        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM event WHERE task_id=@p0", task)))
    End Sub

    <Fact>
    Public Sub MovingAChecklistTaskDownSwapsItsInvoiceOrder()
        Dim id = NewProject(Unique("PM"))
        Dim phase = Guid.NewGuid(), taskType = Guid.NewGuid(), first = Guid.NewGuid(), second = Guid.NewGuid()
        Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, ol_client_id, sort_order, flag_active) VALUES (@p0, @p1, 'Design development', 1, 1, 1)", phase, id)
        Exec("INSERT INTO project_task_type (project_task_type_id, description, project_phase_id, ol_client_id) VALUES (@p0, 'Drawings', @p1, 1)", taskType, phase)
        For Each t In {first, second}
            Dim order = If(t = first, 1, 2)
            ' The tasks are named Task 1 and Task 2, with @p5 filling both sort_order and
            ' invoice_sort_order, so 1 and 2.
            Exec("INSERT INTO project_task (project_task_id, project_id, phase_id, project_task_type_id, task, node_has_children, ol_client_id, sort_order, invoice_sort_order) VALUES (@p0, @p1, @p2, @p3, @p4, 0, 1, @p5, @p5)", t, id, phase, taskType, "Task " & order, order)
        Next
        Dim user = OpenProject(id)
        Dim link = System.Net.WebUtility.HtmlDecode(Find(user.Get("/Project/ProjectCheckLists.aspx"), "href='(ProjectCheckListsFilters\.aspx[^']*)'"))
        user.Get("/Project/" & link)

        ' Moves the first task down, giving its sort order 1 and no parent. Its invoice order
        ' becomes 2 and the second task's becomes 1.
        user.Post(Fields("__EVENTTARGET", "lnkMoveDown", "hdnSelectedTaskId", first.ToString(), "hdnSortOrder", "1", "hdnParentId", ""))

        Assert.Equal(2, CInt(Exec("SELECT invoice_sort_order FROM project_task WHERE project_task_id=@p0", first)))
        Assert.Equal(1, CInt(Exec("SELECT invoice_sort_order FROM project_task WHERE project_task_id=@p0", second)))
    End Sub

    <Fact>
    Public Sub BudgetsTabStoresTheBudgetsOfSubPhasesAndTheirChildren()
        Dim id = NewProject(Unique("BS"))
        Dim phases = {Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid()}
        ' Three phases in a chain. Phase 0 is the root, Phase 1 its child and Phase 2 the child of
        ' Phase 1; only the first two are marked as having children.
        For i = 0 To 2
            Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, parent_id, node_has_children, ol_client_id, sort_order, flag_active) VALUES (@p0, @p1, @p2, @p3, @p4, 1, 1, 1)",
                 phases(i), id, "Phase " & i, If(i = 0, CObj(DBNull.Value), phases(i - 1)), If(i < 2, 1, 0))
        Next
        Dim user = OpenProject(id)
        user.Get("/Billing/ProjectBugdets.aspx")

        ' the hours typed in the sub-phase's and its child's boxes (fp_SetBudget), then Save
        Dim hours = Regex.Matches(user.Html, "name=""([^""]*\$hiddenbugdethours)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' One hidden hours field per phase, in page order.
        Assert.Equal(3, hours.Count)
        ' Hours go only to the sub-phase and its child, 20 and 30, and lnksavephase saves them.
        user.Post(Fields(hours(1), "20", hours(2), "30", "__EVENTTARGET", "lnksavephase"))

        Assert.Equal(20D, CDec(Exec("SELECT budget_hours FROM project_phase WHERE project_phase_id=@p0", phases(1))))
        Assert.Equal(30D, CDec(Exec("SELECT budget_hours FROM project_phase WHERE project_phase_id=@p0", phases(2))))
        ' The shown budget boxes read 0, 20 and 30 in phase order, so the root keeps 0 rather than
        ' a total.
        Assert.Equal({"0", "20", "30"}, Regex.Matches(user.Html, "title=""Budget hours"" value='([^']*)'").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Sub

    <Fact>
    Public Sub GeneralTabListsThePhotosOfTheFolderChosen()
        Dim id = NewProject(Unique("GP"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDocuments.aspx")
        user.Post(Fields("__EVENTTARGET", "tvDocuments", "__EVENTARGUMENT", "sel|0"))
        ' With the root selected, cmdAddRoot adds a folder document named by hdnNewFolder.
        user.Post(Fields("__EVENTTARGET", "cmdAddRoot", "hdnNewFolder", "Photos"))
        Dim folder = Exec("SELECT document_id FROM document WHERE clc_project_id=@p0 AND is_folder=1 AND title='Photos'", id)
        ' a picture in it as the upload window saves one
        Dim photo = Guid.NewGuid()
        ' The photo row points to the folder as its parent and is linked to the project through
        ' document_project.
        Exec("INSERT INTO document (document_id, title, file_unc_path, parent_id, is_folder, clc_file_type, document_status, ol_client_id) VALUES (@p0, 'site.jpg', 'site.jpg', @p1, 0, 'Image', 'Active', 1)", photo, folder)
        Exec("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), photo, id)

        ' Change folder, the folder clicked in the tree (fp_DocNodePath: hdnDocPath and the folder's name, each \ as *|*), OK
        user.Get("/Project/ProjectGeneral.aspx")
        ' The General tab's hdnDocPath, with its trailing backslash trimmed, plus \Photos gives
        ' the folder's path.
        Dim folderPath = Find(user.Html, "name=""hdnDocPath""[^>]*value=""([^""]*)""").TrimEnd("\"c) & "\Photos"
        ' Each path segment is URI-escaped and the segments are joined by *|*. Selecting the tree
        ' node and sending the path happen in one post.
        user.Post(Fields("__EVENTTARGET", "tvProjectStructure", "__EVENTARGUMENT", "sel|0_0", "hdnNodePath", String.Join("*|*", folderPath.Split("\"c).Select(AddressOf Uri.EscapeDataString))))

        ' OK posts no extra fields. Its answer must already list site.jpg from the chosen folder.
        Assert.Contains("site.jpg", user.Post(Fields(), button:="btnOk"))
        Assert.Equal(folder, Exec("SELECT photo_folder_id FROM project_misc WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub ANewNoteOrSubmittalOpensTheContactListForItself()
        Dim id = NewProject(Unique("NA"))
        NewListValue(7, "Call")
        NewListValue(12, "Shop drawing")
        Dim name = Unique("Assigned"), contact = NewContact(name)
        Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, sort_order, is_active, ol_client_id) VALUES (@p0, @p1, @p2, 1, 1, 1)", Guid.NewGuid(), id, contact)
        Dim user = OpenProject(id)
        ' Two anonymous-typed entries run the same steps for a note and a submittal.
        For Each log In {New With {.Page = "ProjectNotesDetailView.aspx", .Key = "noteID", .Table = "note"}, New With {.Page = "ProjectSubmittalDetailView.aspx", .Key = "submittalID", .Table = "submittal"}}
            ' a new record's Assign contacts saves it; the page calls fp_AssignContacts with its id
            user.Get("/Project/" & log.Page & "?Page=Project&LogPage=Project")
            ' fp_AssignContacts() as the event target is what a new record's Assign contacts
            ' posts. The answer renders the call again with the saved record's id.
            user.Post(Fields("__EVENTTARGET", "fp_AssignContacts()"))
            Dim logId = Find(user.Html, "fp_AssignContacts\('([0-9a-f-]{36})'\)")
            ' Table and key column come from the entry. The record must exist before any contact
            ' can be assigned to it.
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM " & log.Table & " WHERE " & log.Table & "_id=@p0", Guid.Parse(logId))))

            ' The contact list opens in assign mode with the record's id and its page name.
            user.Get("/Contact/ContactList.aspx?AssignContact=y&LogID=" & logId & "&PName=" & log.Page)
            user.Post(Fields("txtFinder", name), imageButton:="cmdFind")
            ' The assign image button in the found contact's row of gridContacts.
            user.Post(Fields(), imageButton:=Find(user.Html, "name=""(gridContacts\$[^""]*\$cmdAssign)"""))
            ' Reopening the record by its key must show the assigned contact.
            Assert.Contains(name, user.Get("/Project/" & log.Page & "?" & log.Key & "=" & logId))
        Next
    End Sub

    <Fact>
    Public Sub DocumentsTabAddsAFolderAndSavesAFileFoundInIt()
        Dim id = NewProject(Unique("DF"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDocuments.aspx")
        ' selectNode posts a tree selection, such as sel|0 for the root or sel|0_0 for its first
        ' child.
        Dim selectNode = Sub(node As String) user.Post(Fields("__EVENTTARGET", "tvDocuments", "__EVENTARGUMENT", "sel|" & node))

        selectNode("0")
        user.Post(Fields("__EVENTTARGET", "cmdAddRoot", "hdnNewFolder", "Drawings"))
        Dim folder = Exec("SELECT document_id FROM document WHERE clc_project_id=@p0 AND is_folder=1 AND title='Drawings'", id)
        ' The stored path has backslashes, which become / before the file is written in the
        ' folder.
        Dim folderPath = CStr(Exec("SELECT file_unc_path FROM document WHERE document_id=@p0", folder)).Replace("\", "/")
        File.WriteAllText(Path.Combine(folderPath, "plan.txt"), "ground floor")

        ' the folder lists the file found on disk with a button that saves it
        selectNode("0")
        ' Selecting the root and then its first child opens the new folder. Its grid lists files
        ' found on disk.
        selectNode("0_0")
        ' The row's lnkEditDoc image input saves the file as a document.
        Dim save = Find(user.Html, "name=""(grid\$ctl\d+\$lnkEditDoc)""")
        user.Post(Fields(save & ".x", "1", save & ".y", "1"))

        ' The document's title is the file name without its extension, stored under the folder and
        ' linked to the project.
        Assert.Equal("plan", Exec("SELECT title FROM document WHERE parent_id=@p0", folder))
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM document_project DP INNER JOIN document D ON D.document_id = DP.document_id WHERE D.parent_id=@p0 AND DP.project_id=@p1", folder, id)))
    End Sub

    <Fact>
    Public Sub DocumentsTabUploadSavesTheFileInTheFolderChosenAndListsIt()
        Dim id = NewProject(Unique("DU"))
        Dim user = OpenProject(id)
        ' The whole hdnDocPath value, ^ included, goes to the upload window as pass_id. The node
        ' path below keeps only the part before the ^.
        Dim docPath = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^""]*)""")
        user.Post(Fields("__EVENTTARGET", "tvDocuments", "__EVENTARGUMENT", "sel|0"))
        user.Post(Fields("__EVENTTARGET", "cmdAddRoot", "hdnNewFolder", "Plans"))
        Dim folder = Exec("SELECT document_id FROM document WHERE clc_project_id=@p0 AND is_folder=1 AND title='Plans'", id)

        ' the Upload window: Move File, a file chosen (Attach_Document), the folder clicked in the project's structure, Save
        user.Get("/DocumentManagement/NewContactDocument.aspx?Page=Project&pass_id=" & Uri.EscapeDataString(docPath))
        ' The upload window's Move File mode takes the file through Attach_Document with
        ' hdnDocType AttachTab.
        user.PostFile(Fields("__EVENTTARGET", "Attach_Document", "hdnDocType", "AttachTab", "rb_attachfolders", "Move File"), "fileUploaddocument", "ground plan.txt", Text.Encoding.UTF8.GetBytes("ground floor"))
        ' The node path is the escaped folder part of docPath, trailing / trimmed, followed by
        ' *|*Plans.
        Dim nodePath = Uri.EscapeDataString(docPath.Split("^"c)(0).TrimEnd("/"c)) & "*|*Plans"
        user.Post(Fields("__EVENTTARGET", "tvProjectStructure", "__EVENTARGUMENT", "sel|0_0", "rb_attachfolders", "Move File", "hdnNodePath", nodePath))
        ' btn_create saves the file, and its answer calls gf_LaunchDoc.
        Assert.Contains("gf_LaunchDoc(", user.Post(Fields("rb_attachfolders", "Move File"), button:="btn_create"))

        Dim saved = CStr(Exec("SELECT file_unc_path FROM document WHERE parent_id=@p0 AND title='ground plan.txt'", folder))
        ' The saved file's content must be what was uploaded.
        Assert.Equal("ground floor", File.ReadAllText(saved.Replace("\", "/")))
        ' the tab shown anew lists it, with its count
        user.Get("/Project/ProjectDocuments.aspx")
        user.Post(Fields("__EVENTTARGET", "tvDocuments", "__EVENTARGUMENT", "sel|0_0"))
        Assert.Contains("ground plan.txt", user.Html)
        ' The folder's grid reports one record.
        Assert.Contains("gf_SetGridTotalRecords('grid', 1, 15)", user.Html)
    End Sub

    <Fact>
    Public Sub DocumentsTabRemovesTheRecordAndOnlyWithBothTheFile()
        Dim id = NewProject(Unique("DR"))
        ' Two temporary files, each recorded as a document of the project and linked through
        ' document_project.
        Dim files = {Path.GetTempFileName(), Path.GetTempFileName()}
        Dim docs = files.Select(Function(f)
                                    Dim docId = Guid.NewGuid()
                                    Exec("INSERT INTO document (document_id, title, file_unc_path, clc_project_id, document_status, ol_client_id) VALUES (@p0, 'Letter', @p1, @p2, 'Active', 1)", docId, f, id)
                                    Exec("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), docId, id)
                                    Return docId
                                End Function).ToArray()
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDocuments.aspx")

        ' hdnDocumentId is id^path. Link is posted for the first document and Both for the second.
        user.Post(Fields("__EVENTTARGET", "Link", "hdnDocumentId", docs(0).ToString() & "^" & files(0)))
        user.Post(Fields("__EVENTTARGET", "Both", "hdnDocumentId", docs(1).ToString() & "^" & files(1)))

        ' Both records lose their project link. Only the file posted with Both is deleted from
        ' disk.
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM document_project WHERE project_id=@p0", id)))
        Assert.True(File.Exists(files(0)))
        Assert.False(File.Exists(files(1)))
        ' The first file is removed here because the page leaves it.
        File.Delete(files(0))
    End Sub

    <Fact>
    Public Sub SlipsTabSumsTimeByEmployeeAndListsTheSlipsOfOne()
        Dim id = NewProject(Unique("SL"))
        ' slip makes the employee a member and adds one complete time slip whose total is hours ×
        ' 100, so 3 hours give 300 and 5 give 500.
        Dim slip = Sub(employee As Guid, hours As Integer, description As String)
                       Exec("INSERT INTO project_member (project_member_id, project_id, user_id, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 1, 1)", Guid.NewGuid(), id, employee)
                       Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, hours, total, slip_type_id, completion_image, description, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, 1, 'Complete', @p5, 1)",
                            Guid.NewGuid(), id, employee, hours, hours * 100, description)
                   End Sub
        Dim ann = NewEmployee("Ann " & id.ToString("N"), 100D)
        slip(ann, 3, "Drafting plans")
        slip(NewEmployee("Bob " & id.ToString("N"), 100D), 5, "Site visit")
        Dim user = OpenProject(id)

        ' Only the gridEmployee table is searched. Singleline lets . cross line breaks.
        Dim employees = Regex.Match(user.Get("/Project/ProjectSlips.aspx"), "id=""gridEmployee"".*?</table>", RegexOptions.Singleline).Value
        ' The employee's row: name link, user id, hours 3 and total 300.
        Assert.Matches(">Ann " & id.ToString("N") & "</a>.*?<td>" & ann.ToString() & "</td><td><span[^>]*>3</span></td><td><span[^>]*>300</span>", employees)

        ' uid and stype=T list one employee's time slips, so the other employee's slip must be
        ' absent.
        Dim slips = user.Get("/Project/ProjectSlipsFilters.aspx?uid=" & ann.ToString() & "&stype=T")
        Assert.Contains("Drafting plans", slips)
        Assert.DoesNotContain("Site visit", slips)
    End Sub

    <Fact>
    Public Sub SlipsListFiltersExpenseSlipsByBasicAndAdditionalServices()
        Dim id = NewProject(Unique("SX"))
        ' Each expense slip, of slip type 2 with total 10, hangs on its own job code. flag_cap is
        ' 1 for basic and 0 for additional.
        Dim slip = Sub(basic As Integer, description As String)
                       Dim jobCode = Guid.NewGuid()
                       Exec("INSERT INTO project_job_code (project_job_code_id, project_id, flag_cap, ol_client_id) VALUES (@p0, @p1, @p2, 1)", jobCode, id, basic)
                       Exec("INSERT INTO time_expense (time_expense_id, project_id, job_code_id, total, slip_type_id, description, ol_client_id) VALUES (@p0, @p1, @p2, 10, 2, @p3, 1)",
                            Guid.NewGuid(), id, jobCode, description)
                   End Sub
        slip(1, "Basic mileage")
        slip(0, "Extra printing")
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectSlipsFilters.aspx?stype=E")

        ' The radio's value and its event target go together, as the radio's automatic postback
        ' sends them.
        user.Post(Fields("view", "radAdditional", "__EVENTTARGET", "radAdditional"))
        Assert.Contains("Extra printing", user.Html)
        Assert.DoesNotContain("Basic mileage", user.Html)
        user.Post(Fields("view", "radBasic", "__EVENTTARGET", "radBasic"))
        Assert.Contains("Basic mileage", user.Html)
        Assert.DoesNotContain("Extra printing", user.Html)
    End Sub

    <Fact>
    Public Sub SlipsListFiltersTheUnapprovedSlipsOfAnEmployee()
        Dim id = NewProject(Unique("SF")), ann = NewEmployee("Ann " & Unique("SF"), 100D)
        For Each slip In {"complete", "approved"}
            ' Two time slips that differ only in completion_image and description.
            Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, hours, total, slip_type_id, completion_image, description, ol_client_id) VALUES (@p0, @p1, @p2, 1, 100, 1, @p3, @p4, 1)",
                 Guid.NewGuid(), id, ann, "../AO_Images/slip_" & slip & ".png", "Slip " & slip)
        Next
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectSlipsFilters.aspx?uid=" & ann.ToString() & "&stype=T")

        ' opened without requiresApproval, as the slips tab opens it
        user.Post(Fields("ddlStatus", "UnApproved", "__EVENTTARGET", "ddlStatus"))
        ' The UnApproved filter keeps the complete slip and drops the approved one.
        Assert.Contains("Slip complete", user.Html)
        Assert.DoesNotContain("Slip approved", user.Html)
    End Sub

    <Fact>
    Public Sub SlipsTabSetsAndClearsSlipApproval()
        Dim id = NewProject(Unique("SA"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectSlips.aspx")
        Dim approval = Function() CInt(Exec("SELECT flag_slip_approval FROM project WHERE project_id=@p0", id))

        ' The check box ticked stores 1 and reports the update.
        user.Post(Fields("chkSlipRequireApproval", "on"))
        Assert.Equal(1, approval())
        Assert.Contains("Time/Expense updated successfully.", user.Html)
        ' An empty post is how the unticked box arrives, so the flag goes back to 0.
        user.Post(Fields())
        Assert.Equal(0, approval())
    End Sub

    <Fact>
    Public Sub SummaryTabListsAJobCodeWithOnlyReimbursableExpenses()
        Dim id = NewProject(Unique("SJ"))
        Dim jobCode = Guid.NewGuid()
        Exec("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, flag_cap, ol_client_id, sort_order) VALUES (@p0, @p1, 'Printing', 0, 1, 1)", jobCode, id)
        ' A job code whose only slip is a reimbursable expense with no hours; the summary must
        ' still list it.
        Exec("INSERT INTO time_expense (time_expense_id, project_id, job_code_id, hours, total, slip_type_id, flag_reimbursable, completion_image, ol_client_id) VALUES (@p0, @p1, @p2, 0, 50, 2, 1, 'Complete', 1)", Guid.NewGuid(), id, jobCode)
        Dim user = OpenProject(id)

        Assert.Contains("Printing", user.Get("/Billing/ProjectSummary.aspx"))
    End Sub

    <Fact>
    Public Sub EachTabOpensForTheProject()
        Dim number = Unique("PE")
        Dim user = OpenProject(NewProject(number))

        For Each tabName In {"ProjectDetails", "ProjectGeneral", "ProjectDocuments", "ProjectLogs", "ProjectEvents", "ProjectSlips", "ProjectCheckLists"}
            ' _setTab makes the record view show that tab's page. Each page must then load as a
            ' form without an error page.
            Assert.Contains("show_Page('" & tabName & ".aspx'", user.Get("/Project/ProjectDetailView.aspx?_setTab=" & tabName))
            Dim page = user.Get("/Project/" & tabName & ".aspx")
            Assert.DoesNotContain("Error 500", page)
            Assert.Contains("<form", page)
        Next
        Assert.Contains("value=""" & number & """", user.Get("/Project/ProjectDetails.aspx"))
    End Sub

    <Fact>
    Public Sub DuplicateNumberCheckAnswersThroughProjectAjax()
        Dim number = Unique("PA")
        Dim user = OpenProject(NewProject(number))
        ' ask posts a number and a name for the duplicate check. It is called only after the Get
        ' below, so it posts to the handler opened there.
        Dim ask = Function(n As String) user.Post(New Dictionary(Of String, String) From {{"pnum", n}, {"pname", "x"}})

        user.Get("/Project/ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate")
        ' The project's own number is reported as existing, while a fresh one is not.
        Assert.Contains("already exists", ask(number))
        Assert.DoesNotContain("already exists", ask(Unique("PN")))
    End Sub

    <Fact>
    Public Sub DuplicateMakesACopyThatOpensUnderTheNewNumber()
        Dim number = Unique("PX"), copy = Unique("PY")
        Dim user = OpenProject(NewProject(number))

        ' The new number travels in __EVENTARGUMENT with lnkCreateDuplicateProject.
        user.Post(Fields("__EVENTTARGET", "lnkCreateDuplicateProject", "__EVENTARGUMENT", copy))

        Dim copyId = Exec("SELECT project_id FROM project WHERE project_number=@p0", copy)
        Assert.NotNull(copyId)
        ' The copy's record view opens with the new number in its header.
        Assert.Contains(copy & ":", user.Get("/Project/ProjectDetailView.aspx?pid=" & copyId.ToString()))
    End Sub

    <Fact>
    Public Sub DuplicateUnderTheNextNumberOfLettersAndDigitsMovesThatNumberOn()
        ' Six digits between 100000 and 899999, so adding 1 stays six digits. For example,
        ' PZ899999 moves to PZ900000.
        Dim digits = New Random().Next(100000, 900000), user = OpenProject(NewProject(Unique("PX")))
        ' The shared preference is saved so that Finally can restore it for other tests.
        Dim before = Exec("SELECT project_number FROM preferences WHERE ol_client_id=1")
        Exec("UPDATE preferences SET project_number=@p0 WHERE ol_client_id=1", "PZ" & digits)
        Try
            user.Post(Fields("__EVENTTARGET", "lnkCreateDuplicateProject", "__EVENTARGUMENT", "PZ" & digits))

            ' Duplicating under exactly the preference's next number moves it on by one.
            Assert.Equal("PZ" & (digits + 1), Exec("SELECT project_number FROM preferences WHERE ol_client_id=1"))
            ' After the duplicate, the session ends up on the record view for the Project page.
            Assert.EndsWith("/Project/ProjectDetailView.aspx?page=Project", user.Url.PathAndQuery)
        Finally
            Exec("UPDATE preferences SET project_number=@p0 WHERE ol_client_id=1", before)
        End Try
    End Sub

    <Fact>
    Public Sub PreviousAndNextFollowTheProjectList()
        Dim number = Unique("PL")
        Dim first = NewProject(number & "-1"), second = NewProject(number & "-2")
        Dim user = OpenProject(first)

        ' lnklist is posted first, so the project list is set before the second project is opened.
        user.Post(Fields("__EVENTTARGET", "lnklist"))
        user.Get("/Project/ProjectDetailView.aspx?pid=" & second.ToString())

        Assert.Equal(second.ToString(), Find(user.Html, "id=""hdncurrentID""[^>]*value=""([^""]*)"""))
        ' hdnIDcollection holds the listed ids joined by "|.". The first project must come right
        ' before the second.
        Dim ids = Find(user.Html, "id=""hdnIDcollection""[^>]*value=""([^""]*)""").Split({"|."}, StringSplitOptions.None)
        Assert.Equal(first.ToString(), ids(Array.IndexOf(ids, second.ToString()) - 1))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheProject()
        Dim id = NewProject(Unique("PR"))
        Dim user = OpenProject(id)

        ' lnk_deleteProject removes the project row.
        user.Post(Fields("__EVENTTARGET", "lnk_deleteProject"))

        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM project WHERE project_id=@p0", id)))
    End Sub

    <Fact>
    Public Sub GeneralTabMovesAContactAddsAListedMilestoneAndSetsItsStatus()
        Dim id = NewProject(Unique("GC"))
        Dim first = Guid.NewGuid(), second = Guid.NewGuid()
        For Each c In {first, second}
            ' Two project contacts with sort orders 1 and 2.
            Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, sort_order, is_active, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1, 1)", c, id, NewContact(Unique("PC")), If(c = first, 1, 2))
        Next
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")

        ' Move on the first contact marks it (fp_MoveContact: sort order^id); Move on the second posts the swap
        Dim moves = Regex.Matches(user.Html, "__doPostBack\(&#39;(gridInfoprjcontacts\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Move<")
        ' hdnContactSortOrderFirst holds "1^id", marking the first contact. Posting the second
        ' row's Move swaps the two sort orders.
        user.Post(Fields("hdnContactSortOrderFirst", "1^" & first.ToString(), "__EVENTTARGET", moves(1).Groups(1).Value))
        Assert.Equal(2, CInt(Exec("SELECT sort_order FROM project_contact WHERE project_contact_id=@p0", first)))
        Assert.Equal(1, CInt(Exec("SELECT sort_order FROM project_contact WHERE project_contact_id=@p0", second)))

        ' Add with a milestone chosen in the list (fp_AddMilestone fills its name and id)
        Dim listed = Regex.Match(user.Html, "<option value=""([0-9a-f-]{36})"">([^<]+)</option>")
        ' The first option with a GUID value is taken as a listed milestone. Its name and id are
        ' posted as fp_AddMilestone fills them.
        user.Post(Fields("hdnddlMilestoneName", listed.Groups(2).Value, "hdnMilestoneId", listed.Groups(1).Value), button:="btnAddMilestones")
        ' The event is stored with the listed milestone's id in pref_milestone_id.
        Assert.Equal(listed.Groups(2).Value, Exec("SELECT name FROM event WHERE project_id=@p0 AND pref_milestone_id=@p1", id, New Guid(listed.Groups(1).Value)))

        ' a click on its status box (Eventstatus) shows Achieved; the row's Update saves it
        Dim row = Find(user.Html, "name=""(gridInfoprjMilestone\$ctl\d+)\$txtEventStatus""")
        ' The Update target is searched within the status box's row, so Regex.Escape protects the
        ' $ in the row name.
        Dim update = Find(user.Html, "__doPostBack\(&#39;(" & Regex.Escape(row) & "\$ctl\d+)&#39;,&#39;&#39;\)"">Update<")
        user.Post(Fields(row & "$txtEventStatus", "Achieved", "__EVENTTARGET", update))
        ' Achieved is stored as flag_progress_done 1.
        Assert.Equal(1, CInt(Exec("SELECT flag_progress_done FROM event WHERE project_id=@p0 AND name=@p1", id, listed.Groups(2).Value)))
    End Sub

    <Fact>
    Public Sub AwardAndPublicationWindowsAddAndEditTheProjectsRecords()
        Dim id = NewProject(Unique("AW"))
        Dim user = OpenProject(id)
        ' Two anonymous-typed entries drive the same add, edit and list steps for awards and
        ' publications.
        For Each w In {New With {.Page = "ProjectAwardDetailView", .Table = "project_award", .Name = "txtName", .Column = "name", .Year = "txtAwardYear", .Post = "Award"},
                       New With {.Page = "ProjectPublicationDetailView", .Table = "project_publication", .Name = "txtPublicationName", .Column = "publication_name", .Year = "txtPublicationYear", .Post = "Publication"}}
            user.Get("/Project/" & w.Page & ".aspx")
            user.Post(Fields(w.Name, "Civic prize", w.Year, "2025", "chkFlagUse", "on"), button:="btnSave")
            ' Saving calls _RefreshParent with the entry's name, which is also the postback the
            ' tab answers to below.
            Assert.Contains("_RefreshParent('" & w.Post & "')", user.Html)
            ' The record is found with its name and flag_use 1.
            Dim recordId = Exec("SELECT " & w.Table & "_id FROM " & w.Table & " WHERE project_id=@p0 AND " & w.Column & "='Civic prize' AND flag_use=1", id)

            ' lnkEdit opens the window with the record's id; its save changes that record
            user.Get("/Project/" & w.Page & ".aspx?id=" & recordId.ToString())
            ' The edit window shows the stored name.
            Assert.Contains("value=""Civic prize""", user.Html)
            ' Saving with the id changes that record rather than adding another.
            user.Post(Fields(w.Name, "Civic gold prize", w.Year, "2026", "chkFlagUse", "on"), button:="btnSave")
            Assert.Equal("Civic gold prize", Exec("SELECT " & w.Column & " FROM " & w.Table & " WHERE " & w.Table & "_id=@p0", recordId))

            ' the tab, posted back as the window's script posts it, lists it
            user.Get("/Project/ProjectGeneral.aspx")
            ' Posting the entry's name as __EVENTTARGET refreshes the tab's list, which must show
            ' the new name.
            Assert.Contains("Civic gold prize", user.Post(Fields("__EVENTTARGET", w.Post)))
        Next
    End Sub

    <Fact>
    Public Sub DocumentsTabTitleOpensTheDocumentsFile()
        Dim id = NewProject(Unique("DO"))
        Dim user = OpenProject(id)
        ' The project's root folder is made on disk and a text file is written in it.
        Dim folder = Find(user.Get("/Project/ProjectDocuments.aspx"), "id=""hdnDocPath""[^>]*value=""([^^""]*)\^")
        Directory.CreateDirectory(folder)
        Dim docPath = Path.Combine(folder, Unique("minutes") & ".txt")
        File.WriteAllText(docPath, "site meeting minutes")

        ' OpenDoc with the file's path in hdnStoreDocPath answers with the file's content.
        Assert.Equal("site meeting minutes", user.Post(Fields("__EVENTTARGET", "OpenDoc", "hdnStoreDocPath", docPath)))
    End Sub

    <Fact>
    Public Sub DocumentInfoTurnsTheThumbnailLeftAndRight()
        ' System.Drawing late bound: the tests' project does not reference it
        Dim drawing = Reflection.Assembly.Load("System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
        ' Types are fetched from the late-loaded assembly and used through Object, so the calls
        ' below are bound at run time.
        Dim bitmap = drawing.GetType("System.Drawing.Bitmap"), color = drawing.GetType("System.Drawing.Color")
        ' Red and White are read as static properties with no instance.
        Dim red As Object = color.GetProperty("Red").GetValue(Nothing), white As Object = color.GetProperty("White").GetValue(Nothing)
        ' a picture 3 wide and 2 high, white but for its red top left pixel
        Dim picture As Object = Activator.CreateInstance(bitmap, 3, 2)
        ' Every pixel is white except (0, 0), which is red.
        For x = 0 To 2
            For y = 0 To 1
                picture.SetPixel(x, y, If(x = 0 AndAlso y = 0, red, white))
            Next
        Next
        Dim file = Path.Combine(Path.GetTempPath(), Unique("turn") & ".png")
        ' The file is written as PNG, with the format read from ImageFormat.Png by reflection.
        picture.Save(file, drawing.GetType("System.Drawing.Imaging.ImageFormat").GetProperty("Png").GetValue(Nothing))
        picture.Dispose()
        Dim docId = Guid.NewGuid()
        ' An Image document pointing at the temporary file.
        Exec("INSERT INTO document (document_id, title, file_name, file_unc_path, clc_file_type, is_folder, ol_client_id) VALUES (@p0, 'turn', 'turn', @p1, 'Image', 0, 1)", docId, file)
        Dim user As New WebUser()
        user.LogIn()
        ' The info view is opened by the document's id.
        user.Get("/Project/ProjectDocumentInfoView.aspx?docId=" & docId.ToString())
        ' where the red pixel lies in the thumbnail the button makes
        Dim redAt = Function(button As String) As String
                        ' Pressing the button makes a new thumbnail. Its src is read from
                        ' imgLoadDoc and fetched relative to the current page.
                        user.Post(Fields(), button:=button)
                        Dim src = Find(user.Html, "<img id=""imgLoadDoc"" src=""([^""]+)""")
                        Dim bytes = user.Client.GetAsync(New Uri(user.Url, src.Replace("\", "/"))).Result.Content.ReadAsByteArrayAsync().Result
                        ' The thumbnail is scanned column by column for a pixel exactly the red
                        ' one; the result is "x,y", or empty if none is found.
                        Dim thumb As Object = Activator.CreateInstance(bitmap, New MemoryStream(bytes))
                        For x = 0 To thumb.Width - 1
                            For y = 0 To thumb.Height - 1
                                If thumb.GetPixel(x, y).ToArgb() = red.ToArgb() Then Return x & "," & y
                            Next
                        Next
                        Return ""
                    End Function

        ' turned left the top left corner goes to the bottom left, turned right to the top right
        Assert.Equal("0,2", redAt("btnRotateLeft"))
        ' The picture is 3 wide and 2 high, so a turn makes it 2 wide and 3 high, and 1,0 is its
        ' top right. Since two opposite turns would bring the red pixel back to 0,0, this
        ' expectation means the right turn starts from the unturned picture.
        Assert.Equal("1,0", redAt("btnRotateRight"))
        ' IO.File is written in full because file names a local string here.
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub AFileChosenInALogWindowIsAttachedToItsRecordAndListed()
        Dim id = NewProject(Unique("LA"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectLogs.aspx")
        ' a new note or submittal window makes its record; a new drawing's or RFI's frame makes it and names it
        user.Get("/Project/ProjectNotesDetailview.aspx?Page=Project&LogPage=Project")
        ' Each new-record window is opened once, so the note and the submittal exist before their
        ' ids are read.
        user.Get("/Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & id.ToString())
        user.Get("/Project/ProjectDrawingDetailView.aspx?Page=Project&LogPage=Project")
        ' The drawing's and the RFI's ids come from the redirect their frames answer with.
        Dim drawing = Find(user.Get("/Project/ProjectDrawingDetail.aspx?Project_ID=" & id.ToString() & "&drawingID=&LogPage=Project&createUserID="), "drawingID=([0-9a-f-]{36})'")
        user.Get("/Project/ProjectRFIDetailView.aspx?Page=Project&LogPage=Project")
        Dim rfi = Find(user.Get("/Project/ProjectRFIDetail.aspx?Project_ID=" & id.ToString() & "&RFI_ID=&LogPage=Project"), "RFI_ID=([0-9a-f-]{36})'")
        ' The note and submittal ids are read through their project links.
        Dim note = Exec("SELECT note_id FROM note_project WHERE project_id=@p0", id).ToString()
        Dim submittal = Exec("SELECT submittal_id FROM submittal_project WHERE project_id=@p0", id).ToString()

        ' The four record windows, each opened by its record's id.
        For Each window In {"ProjectNotesDetailview.aspx?Page=Project&LogPage=Project&noteID=" & note,
                            "ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&submittalID=" & submittal,
                            "ProjectDrawingDetail.aspx?Project_ID=" & id.ToString() & "&drawingID=" & drawing & "&LogPage=Project&createUserID=",
                            "ProjectRFIDetail.aspx?Project_ID=" & id.ToString() & "&RFI_ID=" & rfi & "&LogPage=Project"}
            ' the file box's change posts Attach_Document with the file
            Assert.Contains("onchange=""fp_PostBack(&#39;Attach_Document&#39;)""", user.Get("/Project/" & window))
            ' A fresh name per window, so each file's document row can be found by title.
            Dim name = Unique("memo") & ".txt"
            ' The upload's answer must list the file's name.
            Assert.Contains(name, user.PostFile(Fields("__EVENTTARGET", "Attach_Document", "__EVENTARGUMENT", ""), "fileUploaddocument", name, Text.Encoding.UTF8.GetBytes("minutes")))
            ' The saved file, found through its document's project link, must hold the uploaded
            ' text.
            Assert.Equal("minutes", File.ReadAllText(CStr(Exec("SELECT D.file_unc_path FROM document D INNER JOIN document_project DP ON DP.document_id = D.document_id WHERE DP.project_id=@p0 AND D.title=@p1", id, name)).Replace("\", "/")))
            ' Reopening the window must still list the file.
            Assert.Contains(name, user.Get("/Project/" & window))
        Next
    End Sub

End Class

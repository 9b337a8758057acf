''' <summary>
''' 001's project record (Project/ProjectDetailView.aspx) and its tabs, run as Admin on a project
''' and client that each test puts in the database (no page of the program creates a project).
''' </summary>
Public Class ProjectTests

    Private Shared Function Exec(sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(Stack.ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A client and an active billable project of it; returns the project id.</summary>
    Private Shared Function NewProject(number As String) As Guid
        Dim contactId = Guid.NewGuid(), projectId = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", contactId, "Client " & number)
        Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id, flag_billable, project_type_display, clc_category) " &
             "VALUES (@p0, @p1, @p2, @p3, 'Active', 1, 1, 'Billable', 'Billable')", projectId, number, "Project " & number, contactId)
        Return projectId
    End Function

    ''' <summary>Logs in and opens the project record, which makes it the session's project.</summary>
    Private Shared Function OpenProject(projectId As Guid) As WebUser
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Project/ProjectDetailView.aspx?pid=" & projectId.ToString())
        Return user
    End Function

    Private Shared Function Unique(prefix As String) As String
        Return prefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub DetailsTabSavesNameStatusAndAddress()
        Dim number = Unique("PD")
        Dim id = NewProject(number)
        Dim user = OpenProject(id)
        Assert.Contains(number & ":Project " & number, user.Html)

        Assert.Contains("value=""" & number & """", user.Get("/Project/ProjectDetails.aspx"))
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkSave"}, {"txtPrjNo", number}, {"txtPrjName", "Renamed"},
                  {"txtDepartment", "Design"}, {"ddPrjStatus", "Awarded"}, {"ptype", "radBillable"}, {"txtCity", "Bern"}})

        Assert.Contains("Project detail updated successfully.", user.Html)
        Assert.Equal("Renamed", Exec("SELECT project_name FROM project WHERE project_id=@p0", id))
        Assert.Equal("Awarded", Exec("SELECT status FROM project WHERE project_id=@p0", id))
        Assert.Equal("Bern", Exec("SELECT project_city FROM project_address WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub DetailsTabAddsAPhaseAndAJobCode()
        Dim number = Unique("PP")
        Dim id = NewProject(number)
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectDetails.aspx")
        Dim keep As New Dictionary(Of String, String) From {{"txtPrjNo", number}, {"txtPrjName", "Project " & number}}

        user.Post(New Dictionary(Of String, String)(keep) From {{"__EVENTTARGET", "linkAddMainphase"}})
        Assert.Contains("Edit Description", user.Html)
        user.Post(New Dictionary(Of String, String)(keep) From {{"__EVENTTARGET", "lnkbtnSavePhases"}, {"txtPhaseDetails", "Schematic Design"}})
        user.Post(New Dictionary(Of String, String)(keep) From {{"__EVENTTARGET", "linkAddMainJobcode"}})
        user.Post(New Dictionary(Of String, String)(keep) From {{"__EVENTTARGET", "lnkbtnSaveJobcodes"}, {"txtJobCodeDetails", "Drafting"}, {"txtBillRate", "100"}})

        Assert.Equal("Schematic Design", Exec("SELECT phase_name FROM project_phase WHERE project_id=@p0", id))
        Assert.Equal("Drafting", Exec("SELECT job_code_name FROM project_job_code WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub GeneralTabSavesTheMiscData()
        Dim id = NewProject(Unique("PG"))
        Dim user = OpenProject(id)
        user.Get("/Project/ProjectGeneral.aspx")

        user.Post(New Dictionary(Of String, String) From {{"txtDiscShort", "Short text"}, {"txtNotes", "Secret note"}}, imageButton:="imgbtnSaveData")

        Assert.Contains("New record created successfully.", user.Html)
        Assert.Equal("Short text", Exec("SELECT description_short FROM project_misc WHERE project_id=@p0", id))
    End Sub

    <Fact>
    Public Sub DuplicateNumberCheckAnswersThroughProjectAjax()
        Dim number = Unique("PA")
        Dim user = OpenProject(NewProject(number))
        Dim ask = Function(n As String) user.Post(New Dictionary(Of String, String) From {{"pnum", n}, {"pname", "x"}})

        user.Get("/Project/ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate")
        Assert.Contains("already exists", ask(number))
        Assert.DoesNotContain("already exists", ask(Unique("PN")))
    End Sub

    <Fact>
    Public Sub DuplicateMakesACopyUnderTheNewNumber()
        Dim number = Unique("PX"), copy = Unique("PY")
        Dim user = OpenProject(NewProject(number))

        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkCreateDuplicateProject"}, {"__EVENTARGUMENT", copy}})

        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM project WHERE project_number=@p0", copy)))
    End Sub

End Class

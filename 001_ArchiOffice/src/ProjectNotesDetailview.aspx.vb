Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JSON = Jayrock.Json.Conversion

''' <summary>
''' Code-behind for the note detail popup. On first load it checks the session and applies the
''' user's Notes rights to hidden fields and controls. It works out the project, then either creates
''' a placeholder note row or loads an existing one, and fills the dropdowns and grids. Later
''' postbacks save the note, link or unlink contacts and documents, filter the grid, delete the note
''' or print it. Project and note ids are carried in ViewState("Project_ID") and
''' ViewState("noteID"), and nearly every other method depends on them being set here first.
''' </summary>
Public Class ProjectNotesDetailview_aspx
    Inherits System.Web.UI.Page

#Region "Procedures"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") holds the session's own SessionID only while the login is live. On a
        ' mismatch the page writes the expiry message and Response.End stops the request, so none
        ' of the code below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        hdnAOMode.Value = Session("Mode")

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            Session("_currwindowLog") = "pnlNotes"

            If Not IsPostBack Then

                ' The project shown in the header is cleared from Session unless the popup was
                ' opened from a project page. Both the "Page" and the "LogPage" query values are
                ' checked, and the clearing happens only when neither equals "Project".
                If Request.QueryString("Page") <> "Project" And Request.QueryString("LogPage") <> "Project" Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If

                ' The rights array is cached in Session("NotesSec") because later handlers
                ' (LnkDel_Click, the grid ItemDataBound handlers, lnkbtnviewproject_Click) index
                ' into it without reloading. A value of 0 at an index means the right is not
                ' granted.
                Session("NotesSec") = Security.gf_getSecurity(Security.SecModules.Notes)
                If Session("NotesSec")(Security.SecModules.AssignNoteContact) = 0 Then
                    hdnAssignNotesContact.Value = "false"
                Else
                    hdnAssignNotesContact.Value = "true"
                End If

                If Session("NotesSec")(Security.SecModules.AssignNoteDoc) = 0 Then
                    hdnAssignNotesDocument.Value = "false"
                Else
                    hdnAssignNotesDocument.Value = "true"
                End If

                ' hdnDelNotes is "false" only when the DeleteNote right is 0 and the current user
                ' is the creator passed in the createUserID query value; every other combination
                ' gives "true". The next block does the same for DeleteAllNote, but for notes
                ' created by someone else.
                If Session("NotesSec")(Security.SecModules.DeleteNote) = 0 And Session("gs_user_id") = Request.QueryString("createUserID") Then
                    hdnDelNotes.Value = "false"
                Else
                    hdnDelNotes.Value = "true"
                End If

                If Session("NotesSec")(Security.SecModules.DeleteAllNote) = 0 And Not Session("gs_user_id") = Request.QueryString("createUserID") Then
                    hdnDelNotesall.Value = "false"
                Else
                    hdnDelNotesall.Value = "true"
                End If

                ' When EditNote is 0 for the note's own creator, the comment, date, time and note
                ' type inputs are disabled and hdnEditSecurity is set to "true" for the client
                ' script.
                If Session("NotesSec")(Security.SecModules.EditNote) = 0 And Session("gs_user_id") = Request.QueryString("createUserID") Then
                    hdnEditSecurity.Value = "true"
                    txtComments.Enabled = False
                    txtCreatedDate.Enabled = False
                    txtCreateTime.Enabled = False
                    ddlNoteType.Enabled = False
                End If


                ' A Project_ID in the query string wins over Session("pid"). It is passed through
                ' fp_SqlText because the value is later spliced into SQL text by fp_FillGridNotes,
                ' fp_SaveData and the other queries.
                If Not Request.QueryString("Project_ID") Is Nothing AndAlso Request.QueryString("Project_ID").Trim() <> "" Then
                    ViewState("Project_ID") = fp_SqlText(Request.QueryString("Project_ID"))
                Else
                    ViewState("Project_ID") = Session("pid")
                End If
                If Request.QueryString("page") = "contact" Then
                    ViewState("Parent_Page") = Request.QueryString("page")
                End If


                'set note id default values to controls for new note insertion
                If Request.QueryString("noteID") = Nothing Then
                    ' With no noteID in the query string, a note row is inserted at once and its
                    ' id is stored in ViewState("noteID"). This lets contacts and documents be
                    ' linked before the user presses Done. The default date is the client date
                    ' from Session when present, otherwise the server date, and the default time
                    ' is the current time of day formatted as "hh:mm tt".
                    fp_create_New_Record()
                    If Session("ClientDate") IsNot Nothing Then
                        txtCreatedDate.Text = Session("ClientDate").Date
                    Else
                        txtCreatedDate.Text = Date.Now.Date
                    End If
                    txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                Else
                    ViewState("noteID") = fp_SqlText(Request.QueryString("noteID"))
                End If

                ' The order matters here. fp_fillCombo must bind ddlNoteType before fpfilldata
                ' writes into it. fp_Fill_Project_Contact_Dropdownlist and the two assigned-item
                ' grids all read ViewState("noteID"), which is set just above.
                fp_fillCombo()
                fp_Fill_Project_Contact_Dropdownlist()
                fpfilldata()
                fp_FillGridNotes()
                fp_fillAssignedContacts()
                fp_fillAssignedDocuments()


                ' When the note is being moved from another project, Session("pid") takes the old
                ' id. The header is filled from the newProjectId query value by the parameterless
                ' overload. If ViewState holds a Project_ID, the next call overwrites that header
                ' text.
                If Request.QueryString("oldProjectId") <> Nothing Then
                    Session("pid") = fp_SqlText(Request.QueryString("oldProjectId"))
                    fp_fillAssignedProject()
                End If

                If ViewState("Project_ID") <> Nothing Then
                    fp_fillAssignedProject(ViewState("Project_ID"))
                End If

            End If

            ' Runs on every request, including postbacks, so the date-range control always posts
            ' back when its value changes.
            drNotes.PostBackRequired = True

            ' The form field named by postEventSourceID carries a client script name. For the
            ' three assignment scripts, the note is saved first so it has a stored id, and
            ' fp_SaveData then re-registers the script with that id. Any other value simply
            ' refreshes the notes grid.
            If Me.Page.IsPostBack = True AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                Dim postEventSourceID1 As Object = Request.Form(postEventSourceID).Trim()
                If postEventSourceID1 = "fp_AssignProject()" Or postEventSourceID1 = "fp_AssignContacts()" Or
                    postEventSourceID1 = "fp_AssignDocuments()" Then
                    fp_SaveData(postEventSourceID1)
                Else
                    postEventSourceID1 = ""
                    fp_FillGridNotes()
                    'Else other postback
                End If
            End If

            ' This is a separate check on the same form field. The value "Attach_Document" uploads
            ' the posted file and links it to the current note.
            If Me.Page.IsPostBack = True AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).Trim = "Attach_Document" Then
                    fp_AttachFiles()
                End If
            End If

        Catch ex As Exception

        End Try
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL string literal. For
    ''' example, O'Brien becomes O''Brien.
    ''' </summary>
    Private Function fp_SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Fills the header with the project named by the newProjectId query value, formatted as
    ''' "number:name". If no project matches, the text box is left unchanged.
    ''' </summary>
    Private Sub fp_fillAssignedProject()
        Dim sql As String = "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlText(Request.QueryString("newProjectId")) & "';"

        Dim _dtProjectInfo As New DataTable
        _dtProjectInfo = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
        If _dtProjectInfo.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = _dtProjectInfo.Rows(0).Item("project_number") & ":" & _dtProjectInfo.Rows(0).Item("project_name")
        End If
    End Sub

    ''' <summary>
    ''' This overload takes the project id directly. The caller passes ViewState("Project_ID"),
    ''' which was already quote-escaped in Page_Load when it came from the query string.
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        Dim sql As String = "SELECT project_name,project_number FROM project WHERE project_id='" & pid & "';"

        Dim _dtProjectInfo As New DataTable
        _dtProjectInfo = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
        If _dtProjectInfo.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = _dtProjectInfo.Rows(0).Item("project_number") & ":" & _dtProjectInfo.Rows(0).Item("project_name")

        End If
    End Sub

    ''' <summary>
    ''' Binds three dropdowns: the users who created notes, the note types in use (both limited to
    ''' the current project when Session("pid") is set), and every value in value list 7 for the
    ''' note's own type.
    ''' </summary>
    Private Sub fp_fillCombo()
        Try

            Dim pid As String
            Dim sql As String
            Dim _dtNotenames As DataTable
            Dim _ddlNotedata As DataRow
            ' pid stays Nothing when Session("pid") is empty. In VB, Nothing compares equal to "",
            ' so the project filters below are then skipped and notes from all projects are
            ' listed.
            If Session("pid") <> Nothing Then
                pid = Session("pid").ToString
            End If

            sql = ""
            sql = "SELECT DISTINCT UT.clc_user_name,N.created_by_id FROM note N"
            sql = sql & " INNER JOIN user_table UT ON N.created_by_id = UT.user_id"
            sql = sql & " INNER JOIN note_project NP ON N.note_id = NP.note_id"
            sql = sql & " WHERE N.ol_client_id = 1 "
            If pid <> "" Then
                sql = sql & "AND NP.project_id = '" & pid & "' "
            End If
            sql = sql & " ORDER BY UT.clc_user_name ASC"
            _dtNotenames = New DataTable
            _dtNotenames = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
            ' A leading placeholder row with blank text is inserted at index 0. The list therefore
            ' opens with nothing chosen, and fp_FillGridNotes applies no creator filter for that
            ' choice.
            _ddlNotedata = _dtNotenames.NewRow()
            _ddlNotedata(1) = Guid.Empty
            _ddlNotedata(0) = ""
            _dtNotenames.Rows.InsertAt(_ddlNotedata, 0)
            ddlfilterCreatedBy.DataSource = _dtNotenames
            ddlfilterCreatedBy.DataTextField = "clc_user_name"
            ddlfilterCreatedBy.DataValueField = "created_by_id"
            ddlfilterCreatedBy.DataBind()
            _dtNotenames.Dispose()

            sql = ""
            sql = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM note N"
            sql = sql & " INNER JOIN value_lists_values VLV ON N.pref_note_type_id = VLV.vl_values_id"
            sql = sql & " INNER JOIN note_project NP ON N.note_id = NP.note_id"
            sql = sql & " WHERE N.ol_client_id = 1 "
            If pid <> "" Then
                sql = sql & "AND NP.project_id = '" & pid & "' "
            End If
            sql = sql & " ORDER BY VLV.description ASC"
            _dtNotenames = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
            _ddlNotedata = _dtNotenames.NewRow()
            _ddlNotedata(1) = Guid.Empty
            _ddlNotedata(0) = ""
            _dtNotenames.Rows.InsertAt(_ddlNotedata, 0)
            ddlfilterType.DataSource = _dtNotenames
            ddlfilterType.Items.Add("")
            ddlfilterType.DataTextField = "description"
            ddlfilterType.DataValueField = "vl_values_id"
            ddlfilterType.DataBind()
            _dtNotenames.Dispose()

            sql = ""
            ' The note type list shows descriptions, but the value of each item is vl_values_id.
            ' fp_SaveData parses that value as the note's pref_note_type_id and stores the item
            ' text as clc_note_type.
            sql = "SELECT description,vl_values_id FROM value_lists_values WHERE vl_id='7';"
            _dtNotenames = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
            _ddlNotedata = _dtNotenames.NewRow()
            _ddlNotedata(0) = ""
            _ddlNotedata(1) = Guid.Empty
            _dtNotenames.Rows.InsertAt(_ddlNotedata, 0)
            ddlNoteType.Items.Add("")
            ddlNoteType.DataSource = _dtNotenames
            ddlNoteType.DataTextField = "description"
            ddlNoteType.DataValueField = "vl_values_id"
            ddlNoteType.DataBind()
            _dtNotenames.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lists the contacts that can still be linked to the note. The first half takes project
    ''' contacts with their role and the second takes project members with their member role. Each
    ''' half excludes contacts already in note_contact for this note. GROUP BY with
    ''' MAX(Contact_Name) collapses a person who appears in both halves into one entry.
    ''' </summary>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        Try
            Dim _SQL As String

            Dim _Project As String = ""
            ' Appending "" turns a Nothing ViewState value into an empty string, so a single
            ' comparison covers both the missing and the blank case.
            If ViewState("Project_ID") & "" <> "" Then
                _Project = ViewState("Project_ID").ToString
            End If

            _SQL = ""
            _SQL = "SELECT ContactID,"
            _SQL = _SQL & "max(Contact_Name) as Contact_Name  from( "
            _SQL = _SQL & "SELECT DISTINCT c.contact_id AS ContactID,"
            _SQL = _SQL & "CASE WHEN pc.contact_role IS NOT NULL THEN c.contact_name + ', ' + pc.contact_role "
            _SQL = _SQL & "	ELSE c.contact_name "
            _SQL = _SQL & "END AS Contact_Name "
            _SQL = _SQL & "FROM project_contact pc LEFT JOIN contact c ON pc.contact_id = c.contact_id WHERE pc.ol_client_id = 1 AND pc.is_active = 1 AND "
            If _Project <> "" Then
                _SQL = _SQL & " pc.project_id = '" & _Project & "' AND "
            End If
            ' ViewState("noteID") must already be set. If it is missing, ToString throws and the
            ' Catch leaves ddlprojectContact unbound.
            _SQL = _SQL & "pc.contact_id NOT IN(SELECT dc.contact_id FROM note_contact dc WHERE dc.note_id = '" & ViewState("noteID").ToString() & "' AND dc.contact_id IS NOT NULL) UNION ALL "
            _SQL = _SQL & "SELECT DISTINCT c.contact_id AS ContactID,"
            _SQL = _SQL & "CASE WHEN pm.member_role IS NOT NULL THEN c.contact_name + ', ' + pm.member_role "
            _SQL = _SQL & "ELSE c.contact_name "
            _SQL = _SQL & "END AS Contact_Name "
            _SQL = _SQL & "FROM project_member pm LEFT JOIN contact c ON pm.user_id = c.user_id WHERE pm.ol_client_id = 1 AND pm.flag_active = 1 AND "
            If _Project <> "" Then
                _SQL = _SQL & "pm.project_id = '" & _Project & "' AND "
            End If
            _SQL = _SQL & "pm.user_id NOT IN ( SELECT dc.contact_id FROM note_contact dc WHERE dc.note_id = '" & ViewState("noteID").ToString() & "' AND dc.contact_id IS NOT NULL) )AS _Table GROUP BY contactID "
            ' The finished query is kept in ViewState so btnAddAllContact_Click can run exactly
            ' the same list of available contacts on a later postback.
            ViewState("_SQLContacts") = _SQL
            Dim _dtPeople As New DataTable
            Dim _ddlPeople As DataRow = _dtPeople.NewRow
            _dtPeople = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), _SQL)
            _ddlPeople = _dtPeople.NewRow
            ' In this query column 0 is ContactID and column 1 is Contact_Name, the reverse of the
            ' column order in fp_fillCombo. That is why the placeholder row sets the id in column
            ' 0 and the blank name in column 1.
            _ddlPeople(1) = ""
            _ddlPeople(0) = System.Guid.Empty
            _dtPeople.Rows.InsertAt(_ddlPeople, 0)
            ddlprojectContact.Items.Add("")
            ddlprojectContact.DataSource = _dtPeople
            ddlprojectContact.DataTextField = "Contact_Name"
            ddlprojectContact.DataValueField = "ContactID"
            ddlprojectContact.DataBind()
            _dtPeople.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    'Fill note grid
    Private Sub fp_FillGridNotes()
        ' Rebinds gridNotes from the current project, the date range in drNotes and the two filter
        ' dropdowns. It is called after every change that affects the list: saves, filter changes,
        ' clearing the filter and unrecognised postbacks.
        Try
            Dim _ProjectId As String = ""
            _ProjectId = ViewState("Project_ID")

            ' An empty Guid string, Nothing or "&nbsp;" all mean no project. In that case only
            ' notes whose note_project row has a NULL project_id are listed.
            Select Case _ProjectId
                Case System.Guid.Empty.ToString, Nothing, "&nbsp;"
                    _ProjectId = ""
            End Select

            Dim sql As String
            Dim _FromDate, _ToDate As Date
            sql = "SELECT  n.note_id,n.create_date,"
            sql = sql & "right(convert(varchar,n.create_date,100),7) as create_Time,n.created_by_id,ut.clc_user_name,"
            sql = sql & "n.clc_note_type,n.clc_contact_name,n.note_comment from note n "
            sql = sql & " INNER JOIN [user_table] ut on n.created_by_id=ut.user_id  "
            sql = sql & " INNER JOIN note_project np on n.note_id=np.note_id "
            If _ProjectId = "" Or _ProjectId = Nothing Then
                sql = sql & " WHERE  np.project_id IS NULL"
            Else
                sql = sql & " WHERE np.project_id='" & _ProjectId & "'"
            End If
            ' A blank start date falls back to a fixed early date so that no older note is
            ' excluded.
            If Not String.IsNullOrEmpty(Convert.ToString(drNotes.FromDate)) Then
                _FromDate = CDate(Convert.ToString(drNotes.FromDate).Trim())
            Else
                _FromDate = CDate("01/01/1990")
            End If

            If Not String.IsNullOrEmpty(Convert.ToString(drNotes.ToDate)) Then
                _ToDate = CDate(Convert.ToString(drNotes.ToDate).Trim())
            Else
                ' A blank end date defaults to the day after today. With BETWEEN, notes created at
                ' any time today still fall inside the range.
                _ToDate = CDate(gf_GetMeDate(DateAdd(DateInterval.Day, 1, Date.Today).ToString))
            End If
            ' Both dates are turned into strings with VB's default Date-to-String conversion and
            ' compared by SQL Server as quoted literals.
            sql = sql & " AND	" & _
            "n.create_date BETWEEN '" & _FromDate & "' AND '" & _ToDate & "' "

            If ddlfilterCreatedBy.Text <> "" _
                AndAlso ddlfilterCreatedBy.Text <> "00000000-0000-0000-0000-000000000000" Then
                sql = sql & " AND N.created_by_id = '" & ddlfilterCreatedBy.SelectedItem.Value & "'"
            End If
            ' The type filter matches on the item text, not its id. This works because fp_SaveData
            ' stores the chosen text in clc_note_type.
            If ddlfilterType.Text <> "" _
                AndAlso ddlfilterType.Text <> "00000000-0000-0000-0000-000000000000" Then
                sql = sql & " AND N.clc_note_type = '" & fp_SqlText(ddlfilterType.SelectedItem.Text) & "'"
            End If

            Dim _DataTable As New DataTable
            _DataTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
            gridNotes.DataSource = _DataTable
            gridNotes.DataBind()
            _DataTable.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    'Fill note data on form
    Private Sub fpfilldata()
        ' Fills the form from the stored note and has no effect when there is no noteID query
        ' value. The project name is formatted as "number:name" from the joined project row.
        Try
            If Request.QueryString("noteID") Is Nothing Or Request.QueryString("noteID") = "" Then
                Exit Sub
            End If
            Dim noteID As String = Request.QueryString("noteID")

            Dim pid As String = ""
            If ViewState("Project_ID") <> Nothing Then
                pid = ViewState("Project_ID").ToString
            End If

            Dim sql As String = "SELECT  n.note_id,n.create_date,"
            sql += "right(convert(varchar,n.create_date,100),7) as create_Time,n.created_by_id,ut.clc_user_name,"
            sql += "n.clc_note_type,n.clc_contact_name,n.note_comment,p.project_number +':'+ p.project_name as project_fullname  FROM note n "
            sql += " LEFT OUTER JOIN [user_table] ut on n.created_by_id=ut.user_id  "
            sql += " LEFT OUTER JOIN note_project np on n.note_id=np.note_id "
            sql += " LEFT OUTER JOIN project p on np.project_id=p.project_id "
            sql = sql & " WHERE n.note_id='" & fp_SqlText(noteID) & "'"

            ' When a project is known, the note must also be linked to it. Otherwise no row comes
            ' back, Rows(0) throws, and the Catch leaves the defaults already on the form.
            If pid <> "" Then
                sql = sql & " AND np.project_id='" & pid & "'"
            End If
            Dim dt As New DataTable
            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)
            txtCreatedDate.Text = CDate(dt.Rows(0).Item("create_date")).Date & ""
            txtCreateTime.Text = dt.Rows(0).Item("create_Time") & ""
            txtclcprojectnamefull.Text = dt.Rows(0).Item("project_fullname") & ""
            txtComments.Text = dt.Rows(0).Item("note_comment") & ""

            ' This assigns the stored type name to the Text of the item that is currently
            ' selected. It does not search the list for a matching item.
            ddlNoteType.SelectedItem.Text = dt.Rows(0).Item("clc_note_type") & ""


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the note without a follow-up script, then closes the popup. It asks the opener to
    ''' refresh its Notes view inside a try/catch, so a closed or different opener causes no script
    ''' error.
    ''' </summary>
    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles donBtn.Click
        fp_SaveData("")
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Notes');}catch(e){}", True)
    End Sub


    'Save the current project note.
    Private Sub fp_SaveData(Optional ByVal procName As String = "")
        ' Builds a note from the form and either inserts it or updates it. In the normal flow
        ' Page_Load has already put an id into ViewState("noteID"), either from the query string
        ' or from fp_create_New_Record, so the update branch runs. A bad Guid anywhere throws and
        ' the Catch abandons the whole save.
        Try
            Dim _ProjectId As String = ""
            _ProjectId = ViewState("Project_ID")

            Dim _note As New note
            Dim _note_contact As note_contact
            Dim _note_project As note_project
            Dim _noteId As String = ""
            Dim _Projectname As String = ""
            Dim _ProjectNumber As String = ""
            Dim _ProjectNameFull As String = ""
            Dim _sql As String = ""


            If _ProjectId & "" <> "" Then
                _note.clc_project_id = Guid.Parse(_ProjectId)
            End If

            If ViewState("noteID") <> Nothing Then
                _note.note_id = Guid.Parse(ViewState("noteID").ToString)
            Else
                _note.note_id = Guid.NewGuid
            End If

            ' With a date but no time, Project.gf_getCompleteDate works out the full create date
            ' from the note table, the note_id key column, this note's id and the date text.
            If txtCreateTime.Text = "" And txtCreatedDate.Text <> "" Then
                _note.create_date = Project.gf_getCompleteDate("create_date", "note", "note_id", _note.note_id.ToString(), txtCreatedDate.Text.Trim())
            ElseIf txtCreatedDate.Text <> "" Then
                Dim dt As Object
                If Session("ClientDate") IsNot Nothing Then
                    dt = Session("ClientDate").Date
                Else
                    dt = DateTime.Now.Date
                End If
                ' The date text and time text are joined with a space, for example the date
                ' followed by "02:15 PM", and parsed into one DateTime.
                Dim dr As String = txtCreatedDate.Text.Trim() & " " & txtCreateTime.Text
                DateTime.TryParse(dr, dt)
                _note.create_date = dt
            End If

            _note.pref_note_type_id = Guid.Parse(ddlNoteType.SelectedItem.Value)
            _note.note_comment = txtComments.Text.Trim()
            _note.ol_client_id = 1
            _note.modify_date = AOCulture.gf_ConvertToSystemDate(Date.Now())
            _note.modified_by_id = Guid.Parse(Session("gs_user_id"))

            ' The denormalised clc_project_* fields are copied from the project row. The full name
            ' here uses a space separator, whereas fp_fillAssignedProject shows "number:name".
            If ViewState("Project_ID") & "" <> "" Then
                _sql = "SELECT project_name,project_number FROM project WHERE project_id='" & _
                       ViewState("Project_ID").ToString & "' "
                Dim _dtProjectInfo As New DataTable
                _dtProjectInfo = gf_GetDataTable2(Session("cnGlobal"), _sql)

                If _dtProjectInfo.Rows.Count > 0 Then
                    _note.clc_project_name = _dtProjectInfo.Rows(0).Item("project_name").ToString
                    _note.clc_project_number = _dtProjectInfo.Rows(0).Item("project_number").ToString
                    _note.clc_project_id = Guid.Parse(ViewState("Project_ID").ToString)
                    _note.clc_project_name_full = _note.clc_project_number & " " & _note.clc_project_name
                End If
            End If

            _note.clc_note_type = ddlNoteType.SelectedItem.Text

            ' The contact and project link objects are written only on the insert path. The update
            ' paths below change only the note row.
            _note_contact = New note_contact
            _note_contact.note_contact_id = Guid.NewGuid
            If ViewState("noteID") IsNot Nothing Then
                _note_contact.note_id = Guid.Parse(ViewState("noteID").ToString)
            End If
            _note_contact.ol_client_id = Session("gs_ol_client")

            _note_project = New note_project
            _note_project.note_project_id = Guid.NewGuid
            _note_project.note_id = _note.note_id

            If ViewState("Project_ID") & "" <> "" Then
                _note_project.project_id = Guid.Parse(_ProjectId)
            End If
            _note_project.ol_client_id = Session("gs_ol_client")

            ' Chooses between three paths. With no id in ViewState and none in the query string,
            ' the note is inserted together with its contact and project links. A query-string id
            ' or a ViewState id causes Update_note on that id.
            If ViewState("noteID") Is Nothing Then
                If Request.QueryString("noteID") Is Nothing Or Request.QueryString("noteID") = "" Then
                    _note.Insert_note()
                    _note_contact.Insert_note_contact()
                    _note_project.Insert_note_project()
                Else
                    _note.note_id = Guid.Parse(Request.QueryString("noteID"))
                    _note.Update_note(_note.note_id)
                End If

            Else
                _note.note_id = Guid.Parse(ViewState("noteID").ToString)
                _note.Update_note(_note.note_id)
            End If

            fp_FillGridNotes()
            Session("_currwindowLog") = "pnlNotes"

            ' Passes the saved note's id to the client script. For example, "fp_AssignContacts()"
            ' is registered as "fp_AssignContacts('<note id>')".
            If procName <> "" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "callProcedures", procName.Replace("()", "('" & _note.note_id.ToString & "')"), True)
            End If

        Catch ex As Exception

        End Try
    End Sub
    'Create new record when add new pop up is open
    Private Sub fp_create_New_Record()
        Try
            clear_ctrls()

            Dim _ProjectId As String = ""
            Dim _ProjectNumber As String = ""
            Dim _Projectname As String = ""
            _ProjectId = ViewState("Project_ID")

            Dim _sql As String
            Dim _dtProjectInfo As DataTable

            If _ProjectId <> "" Then
                _sql = "SELECT project_name,project_number FROM project WHERE project_id='" & _
                   _ProjectId & "' "
                _dtProjectInfo = New DataTable
                _dtProjectInfo = gf_GetDataTable2(Session("cnGlobal"), _sql)
                If _dtProjectInfo.Rows.Count > 0 Then
                    _Projectname = _dtProjectInfo.Rows(0).Item("project_name").ToString
                    _ProjectNumber = _dtProjectInfo.Rows(0).Item("project_number").ToString
                    txtclcprojectnamefull.Text = _ProjectNumber & " " & _Projectname
                    ViewState("Project_Number") = _ProjectNumber
                    ViewState("Project_Name") = _Projectname
                End If
            End If


            Dim _note As New note

            ' When the popup was opened from a contact page, no project details are copied onto
            ' the note. Otherwise Session("pid"), when present, replaces the project id read from
            ' ViewState.
            If ViewState("Parent_Page") <> "contact" Then
                If Session("pid") <> Nothing Then
                    _ProjectId = Session("pid").ToString
                End If
                If _ProjectId & "" <> "" Then
                    _note.clc_project_id = Guid.Parse(_ProjectId)
                    _note.clc_project_name = _Projectname
                    _note.clc_project_number = _ProjectNumber
                    _note.clc_project_id = Guid.Parse(_ProjectId)
                    _note.clc_project_name_full = _ProjectNumber & " " & _Projectname
                End If
            End If

            _note.note_id = Guid.NewGuid
            _note.create_date = Date.Now
            _note.created_by_id = Guid.Parse(Session("gs_user_id"))
            _note.ol_client_id = 1
            _note.modify_date = AOCulture.gf_ConvertToSystemDate(Date.Now())
            _note.modified_by_id = Guid.Parse(Session("gs_user_id"))

            Dim _note_contact As New note_contact
            _note_contact.note_contact_id = Guid.NewGuid
            _note_contact.note_id = _note.note_id



            ' The linked contact comes from Session("ContactId") when set. Otherwise it is the
            ' project's own contact_id. If that lookup returns an empty string, the note_contact
            ' row is inserted without a contact id.
            If Session("ContactId") <> Nothing Then
                _note_contact.contact_id = Guid.Parse(Session("ContactId"))
                _sql = "SELECT contact_name FROM contact WHERE contact_id='" & _note_contact.contact_id.ToString & "'"

                _note.clc_contact_name = gf_ExecuteQueryScalar(_sql, Session("cnGlobal"))
            Else
                _sql = "SELECT contact_id FROM project WHERE project_id='" & _ProjectId & "'"
                _sql = gf_ExecuteQueryScalar(_sql, Session("cnGlobal"))
                If _sql <> "" Then
                    _note_contact.contact_id = Guid.Parse(_sql)
                    _sql = "SELECT contact_name FROM contact WHERE contact_id='" & _note_contact.contact_id.ToString & "'"

                    _note.clc_contact_name = gf_ExecuteQueryScalar(_sql, Session("cnGlobal"))
                End If
            End If

            _note_contact.ol_client_id = 1
            ' The order of inserts is the contact link first, then the note, then the project
            ' link, all sharing the same new note id.
            _note_contact.Insert_note_contact()
            _note_contact = Nothing

            Dim _note_project As New note_project
            _note_project.note_project_id = Guid.NewGuid
            _note_project.note_id = _note.note_id
            If _ProjectId & "" <> "" Then
                _note_project.project_id = Guid.Parse(_ProjectId)
            End If
            _note_project.ol_client_id = Session("gs_ol_client")

            _note.Insert_note()
            _note_project.Insert_note_project()

            ' Later postbacks read this id. fp_SaveData takes the update branch, and the contact
            ' and document handlers link their items to this note.
            ViewState("noteID") = _note.note_id
            fp_FillGridNotes()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both filter dropdowns share this handler, and any change simply rebinds the grid with the
    ''' current filters.
    ''' </summary>
    Protected Sub ddlfilterType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlfilterType.SelectedIndexChanged, ddlfilterCreatedBy.SelectedIndexChanged
        Try
            fp_FillGridNotes()
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddContact.Click

        Try
            Dim _SQL As String
            Dim _note_contact As New note_contact
            Dim _note As New note
            _SQL = ""
            ' The count guards against linking the same contact to the note twice. Only when it is
            ' zero is a note_contact row inserted, the grid and dropdown refreshed, and the note's
            ' clc_contact_name set to the chosen contact's name.
            _SQL = "SELECT 	COUNT(n.note_id) FROM  note_contact n " &
                    "WHERE n.ol_client_id = 1 " &
                    "AND n.note_id = '" & ViewState("noteID").ToString() & "' " &
                    "AND n.contact_id = '" & fp_SqlText(hdn_contact.Value) & "'"

            If CInt(gf_ExecuteQueryScalar(_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))) = 0 Then
                _note_contact.note_contact_id = Guid.NewGuid
                _note_contact.contact_id = Guid.Parse(hdn_contact.Value)
                _note_contact.ol_client_id = 1
                _note_contact.note_id = Guid.Parse(ViewState("noteID").ToString)
                _note_contact.Insert_note_contact()
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
                _note.note_id = _note_contact.note_id
                _note.clc_contact_name = hdnContactName.Value
                _note.Update_note(_note_contact.note_id)
            End If

            ' After the insert, a note with more than one linked contact has its display contact
            ' name replaced with "Multiple".
            If CInt(gf_ExecuteQueryScalar("SELECT 	COUNT(n.note_id) FROM  note_contact n " &
                    "WHERE n.ol_client_id = 1 " &
                    "AND n.note_id = '" & ViewState("noteID").ToString() & "'", System.Web.HttpContext.Current.Session("cnGlobal"))) > 1 Then
                _note.note_id = _note_contact.note_id
                _note.clc_contact_name = "Multiple"
                _note.Update_note(_note_contact.note_id)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Links every contact that is still available to the note. It reruns the query that
    ''' fp_Fill_Project_Contact_Dropdownlist saved in ViewState("_SQLContacts") and checks each
    ''' contact id against note_contact before inserting. The same note_contact object is reused,
    ''' with a fresh id for each insert.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddAllContact.Click
        Try
            Dim _ProjectId As String
            If ViewState("Project_ID") <> Nothing Then
                _ProjectId = ViewState("Project_ID")
            Else
                _ProjectId = Session("pid").ToString
            End If

            Dim _note_contact As New note_contact

            Dim _SQL As String
            _SQL = ""
            _SQL = ViewState("_SQLContacts")

            'Fill project contact names in grid
            Dim _dtAvailContacts As New DataTable

            _dtAvailContacts = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), _SQL)
            If (Not _dtAvailContacts Is Nothing) Or _
                (_dtAvailContacts.Rows.Count > 0) Then
                For _row As Integer = 0 To _dtAvailContacts.Rows.Count - 1
                    _SQL = ""
                    _SQL = "SELECT COUNT(note_id) FROM note_contact WHERE note_id='" & _
                            ViewState("noteID").ToString() & "' AND contact_id='" & _
                            _dtAvailContacts.Rows(_row)("contactid").ToString & "';"
                    _SQL = gf_ExecuteQueryScalar(_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                    ' An empty scalar result is treated as "not linked yet" as well as a zero
                    ' count, so CInt is never applied to an empty string here.
                    If _SQL = "" OrElse CInt(_SQL) <= 0 Then
                        _note_contact.note_contact_id = Guid.NewGuid
                        If _dtAvailContacts.Rows(_row)("contactid").ToString <> "" Then
                            _note_contact.contact_id = _dtAvailContacts.Rows(_row)("contactid")
                        End If
                        _note_contact.note_id = Guid.Parse(ViewState("noteID").ToString)
                        _note_contact.ol_client_id = 1
                        _note_contact.Insert_note_contact()
                    End If
                Next
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
            End If

            Dim _note As New note

            ' Once the loop is done, the note's display contact becomes "Multiple" if it now has
            ' more than one link.
            _SQL = "SELECT 	COUNT(n.note_id) FROM  note_contact n " &
                "WHERE n.ol_client_id = 1 " &
                "AND n.note_id = '" & ViewState("noteID").ToString() & "'"
            _SQL = gf_ExecuteQueryScalar(_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
            If CInt(_SQL) > 1 Then
                _note.clc_contact_name = "Multiple"
                _note.Update_note(_note_contact.note_id)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binds gridContact for the current note. The first cell of each row carries note_contact_id,
    ''' which gridContact_DeleteCommand parses to remove the link.
    ''' </summary>
    Private Sub fp_fillAssignedContacts()
        'fill note assigned contacts
        Dim sql As String = ""
        If ViewState("noteID") IsNot Nothing Then
            sql = "SELECT nc.note_contact_id,c.contact_name,c.company_name FROM note_contact nc INNER JOIN contact c on nc.contact_id=c.contact_id Where nc.note_id='" & ViewState("noteID").ToString() & "';"
            Dim _dtAssignedCont As New DataTable
            _dtAssignedCont = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)


            If Not _dtAssignedCont Is Nothing Or _
                            _dtAssignedCont.Rows.Count > 0 Then
                gridContact.DataSource = _dtAssignedCont
                gridContact.DataBind()
            End If
        End If
    End Sub

    'fill note assigned documents
    Private Sub fp_fillAssignedDocuments()
        Dim sql As String = ""
        If ViewState("noteID") IsNot Nothing Then
            ' A document with no file type icon gets a default image path. Only active documents
            ' that are not folders are listed. The cell positions read by gridDocs_ItemDataBound
            ' and gridDocs_DeleteCommand must stay in step with this grid's column order.
            sql = "SELECT nd.note_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            sql = sql & "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            sql = sql & "FROM document d "
            sql = sql & "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            sql = sql & "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            sql = sql & "LEFT JOIN note_document nd  ON  d.document_id= nd.document_id "
            sql = sql & "WHERE  nd.note_id = '" & Convert.ToString(ViewState("noteID")) & "' "
            sql = sql & "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"

            Dim _dtAssignedDocs As New DataTable

            _dtAssignedDocs = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sql)

            If Not _dtAssignedDocs Is Nothing Or _
                            _dtAssignedDocs.Rows.Count > 0 Then
                gridDocs.DataSource = _dtAssignedDocs
                gridDocs.DataBind()
            End If
        End If
    End Sub

    'Delete Note Contact from grid
    Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContact.DeleteCommand
        Try
            ' Removes a single contact link, then recomputes the note's stored contact name from
            ' the links that remain.
            Dim _note_contactId As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim _note_contact As New note_contact
            _note_contact.Delete_note_contact(_note_contactId)

            Dim _SQL As String = "SELECT 	COUNT(n.note_id) FROM  note_contact n " &
                   "WHERE n.ol_client_id = 1 " &
                   "AND n.note_id = '" & ViewState("noteID").ToString() & "'"
            _SQL = gf_ExecuteQueryScalar(_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))


            ' With more than one remaining link the name is "Multiple". Otherwise it is the name
            ' of the single remaining contact, or an empty string when none remain and the scalar
            ' returns Nothing.
            If CInt(_SQL) > 1 Then
                _SQL = "Update Note Set clc_contact_name='Multiple' WHERE note_id = '" & ViewState("noteID").ToString() & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), _SQL)
            Else
                _SQL = "Select Contact_name  from note_contact NC INNER JOIN Contact C  ON NC.Contact_id=C.Contact_ID WHERE NC.note_id = '" & ViewState("noteID").ToString() & "'"
                Dim _contact As String = gf_ExecuteQueryScalar(_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                If _contact Is Nothing Then
                    _contact = ""
                End If
                _SQL = "Update Note Set clc_contact_name='" & fp_SqlText(_contact) & "' WHERE note_id = '" & ViewState("noteID").ToString() & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), _SQL)

            End If
            fp_fillAssignedContacts()
            fp_Fill_Project_Contact_Dropdownlist()
        Catch ex As Exception

        End Try
    End Sub

    'Delete Note
    Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkDel.Click
        Try
            Dim _note As New note
            Dim _note_project As New note_project
            Dim _note_contact As New note_contact
            Dim args As New System.EventArgs
            ' The creator is read with a parameterised query. The comparison ignores case because
            ' both sides are Guid strings whose letter case can differ.
            Dim _noteID As Guid = Guid.Parse(ViewState("noteID").ToString())
            Dim cmdOwner As New System.Data.SqlClient.SqlCommand("SELECT created_by_id FROM note WHERE note_id = @note_id", HttpContext.Current.Session("cnGlobal"))
            cmdOwner.Parameters.AddWithValue("@note_id", _noteID)
            Dim isOwn As Boolean = String.Equals(Convert.ToString(cmdOwner.ExecuteScalar()), Convert.ToString(Session("gs_user_id")), StringComparison.OrdinalIgnoreCase)
            ' The delete stops when the user owns the note but lacks DeleteNote, or does not own
            ' it and lacks DeleteAllNote. This repeats on the server the choice that Page_Load
            ' exposed through hdnDelNotes and hdnDelNotesall.
            If (isOwn And Session("NotesSec")(Security.SecModules.DeleteNote) = 0) Or (Not isOwn And Session("NotesSec")(Security.SecModules.DeleteAllNote) = 0) Then Exit Sub

            'Delete records from notes table
            _note.Delete_note(_noteID)

            'Delete records from note_projet table
            _note_project.Delete_note_project(_noteID, "")

            'Delete records from note_contac table
            _note_contact.Delete_note_contact(_noteID)

            ' Closes the popup and clicks the opener's logs tab so its list reloads without the
            ' deleted note.
            ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "window.close(); window.opener.parent.$('#logsTab').click();", True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Has an empty body. fp_create_New_Record calls it before building the new record.
    ''' </summary>
    Private Sub clear_ctrls()
    End Sub

    'Hyperlink of project name on form
    Protected Sub lnlkAssingProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnlkAssingProject.Click
        ' The project hyperlink saves and closes exactly as the Done button does.
        donBtn_Click(Nothing, Nothing)
    End Sub

    'Clear filter button
    Protected Sub clr_filter_Click(sender As Object, e As ImageClickEventArgs) Handles clr_filter.Click
        ' Clearing both ends of the range makes fp_FillGridNotes fall back to its default start
        ' and end dates.
        drNotes.FromDate = Nothing
        drNotes.ToDate = Nothing
        fp_FillGridNotes()

    End Sub

    Protected Sub lnkbtnviewproject_Click(sender As Object, e As EventArgs) Handles lnkbtnviewproject.Click
        If Session("NotesSec")(Security.SecModules.AssignNoteDoc) = 0 Then
            hdnAssignNotesDocument.Value = "false"
        End If
        ' When no project is in ViewState, it is looked up from the note's note_project row. The
        ' opener is redirected only if a non-blank project id is found.
        If ViewState("Project_ID") Is Nothing OrElse ViewState("Project_ID") = "" Then
            ViewState("Project_ID") = gf_ExecuteQueryScalar("SELECT Project_Id from Note_Project WHERE Note_Id='" & fp_SqlText(Request.QueryString("NoteID")) & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
        End If

        If ViewState("Project_ID") IsNot Nothing AndAlso Not ViewState("Project_ID").ToString().Trim() = "" Then
            Dim str As String = "window.close(); window.opener.parent.location = '../Project/ProjectDetailView.aspx?"
            str += "pid=" & HttpUtility.JavaScriptStringEncode(ViewState("Project_ID").ToString) & "&Page=Project';"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", str, True)
        End If
    End Sub

    Protected Sub gridContact_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridContact.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            ' Without the DeleteNoteContact right, the delete button shows the security message
            ' and returns false so no postback happens. With the right, it asks for confirmation
            ' first.
            If Session("NotesSec")(Security.SecModules.DeleteNoteContact) = 0 Then
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Note Contacts','Notes');return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the calling page to the client in hdnModule. When the popup was opened from the notes
    ''' list, it also adds the list form as requestFrom so navigation can return there.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If Request.QueryString("FromList") IsNot Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/NotesList.aspx"
        Else
            If Request.QueryString("LogPage") IsNot Nothing Then
                hdnModule.Value = "?page=" & Request.QueryString("LogPage")
            End If
        End If
    End Sub

    Private Sub gridDocs_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
        Try
            ' Cell 1 holds note_document_id. Only the link between note and document is deleted
            ' here, not the document itself.
            Dim _note_docId As Guid = Guid.Parse(e.Item.Cells(1).Text)
            Dim _note_doc As New note_document
            _note_doc.Delete_note_document(_note_docId)
            fp_fillAssignedDocuments()

        Catch ex As Exception

        End Try
    End Sub
    Private Sub gridDocs_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridDocs.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim docID As String = e.Item.Cells(0).Text
            Dim DocPath As String = e.Item.Cells(2).Text


            ' Cell 7 holds the file type. Email documents open the email info page, and every
            ' other type opens the project document view with its path URL-encoded. The LogPage
            ' value is URL-encoded and then escaped for the JavaScript string.
            If e.Item.Cells(7).Text.ToUpper = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.location='../DocumentManagement/EmailInfo.aspx?Id=" & _
                                                                              docID & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & "&cancel=" & Request.QueryString("cancel") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=920,left=80,top=109.5';")
            Else
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & _
                                                              docID & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & "&cancel=" & Request.QueryString("cancel") & "&docPath=" & HttpUtility.UrlEncode(DocPath) & "','newwin','toolbar=no,menubar=no," & _
                                                              "scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
            End If

            ' This applies the same pattern as the contact grid. Without DeleteAssignedDoc the
            ' button shows a security message and cancels, otherwise it asks for confirmation.
            If Session("NotesSec")(Security.SecModules.DeleteAssignedDoc) = 0 Then
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript:ShowSecurityMessage('Delete Note Documents','Notes');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If
        End If
    End Sub

    Private Sub lnkPrintNote_Click(sender As Object, e As EventArgs) Handles lnkPrintNote.Click
        Try
            Dim rptName As String = "Note Detail"
            Dim noteID As String = ""
            Dim parsedNoteID As Guid
            ' The note id goes into the report filter and selection formula only when it parses as
            ' a Guid. Otherwise both filters compare against an empty string.
            If Guid.TryParse(Request.QueryString("noteID"), parsedNoteID) Then
                noteID = Request.QueryString("noteID").Trim()
            End If
            Dim rptFilter As String = " {Report_DataTable.NOTEID} = """ & noteID & """"
            Dim sessionName As String = "ReportDocument_" & rptName
            Dim rptSelectionFormula As String = "NOTEID = '" & noteID & "'"

            ' An empty return from report.PrintReport is treated as success. The report centre
            ' window is opened only if the report document was placed in Session under
            ' "ReportDocument_Note Detail".
            If report.PrintReport(rptName, 0, rptFilter, Nothing, Nothing, Nothing, False, rptSelectionFormula, "") = String.Empty Then
                If Session(sessionName) IsNot Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), _
                     "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&" & "SessionName=" & Server.UrlEncode(sessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the uploaded file into an "Attached Docs" folder and creates a document row for it. It
    ''' then links the document to the project or contact and to the current note. The project in
    ''' Session("pid") takes priority over Session("ContactId").
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim _strFolderPath As String

        If Not String.IsNullOrEmpty(Session("pid")) Then
            _strFolderPath = Document.DocumentPath(Session("pid"), DocumentType.Project) & "Attached Docs/"
        ElseIf Not String.IsNullOrEmpty(Session("ContactId")) Then
            _strFolderPath = Document.DocumentPath(Session("ContactId"), DocumentType.Contact) & Session("ContactId") & "/Attached Docs/"
        End If

        ' If neither Session value is set, the path is still Nothing, this Replace throws, and the
        ' Catch in Page_Load ends the attach.
        _strFolderPath = _strFolderPath.Replace("/", "\")

        If Not System.IO.Directory.Exists(_strFolderPath) Then
            System.IO.Directory.CreateDirectory(_strFolderPath)

        End If
        Dim dirInfo As New System.IO.DirectoryInfo(_strFolderPath)
        Try
            ' A failure to set folder permissions is ignored and the upload goes ahead.
            gp_ApplyFolderPermission(dirInfo)
        Catch ex As Exception

        End Try

        ' The file is saved under the client's own file name in the chosen folder. The posted
        ' stream is disposed afterwards so the file is not held open.
        If Not fileUploaddocument.HasFile AndAlso fileUploaddocument.FileName.ToString = "" Then
            Alert.Show("Please select a file.")
        Else
            fileUploaddocument.SaveAs(_strFolderPath & fileUploaddocument.FileName)
            fileUploaddocument.PostedFile.InputStream.Dispose() 'release hold
            gp_ApplyFolderFilePermission(_strFolderPath & fileUploaddocument.FileName)

            Try
                Dim _Pid As String = ""
                Dim _ContactId As String = ""


                If Session("pid") <> Nothing Then
                    _Pid = Session("pid")
                ElseIf Session("ContactId") <> Nothing Then
                    _ContactId = Session("ContactId")
                End If

                Dim _doc As New Document
                With _doc
                    .document_id = System.Guid.NewGuid
                    .file_name = fileUploaddocument.FileName.ToString
                    .create_date = System.DateTime.Now
                    Try
                        ' The modify and document dates come from the saved file's last write
                        ' time, converted to system time. If that cannot be read, the current time
                        ' is used instead.
                        .modify_date = AOCulture.gf_ConvertToSystemDate(System.IO.File.GetLastWriteTime(_strFolderPath & fileUploaddocument.FileName))
                    Catch
                        .modify_date = Date.Now
                    End Try

                    .title = fileUploaddocument.FileName.ToString
                    Try
                        .document_date = AOCulture.gf_ConvertToSystemDate(System.IO.File.GetLastWriteTime(_strFolderPath & fileUploaddocument.FileName))
                    Catch
                        .document_date = Date.Now
                    End Try

                    Dim strfileUNCPath As String = _strFolderPath & fileUploaddocument.FileName

                    If Not String.IsNullOrEmpty(_Pid) Then
                        .clc_project_id = Guid.Parse(_Pid)
                        .clc_project_number = Session("pnum")
                        .clc_project_name = Session("pname")

                    End If

                    .ol_client_id = 1

                    .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                    .last_viewed_date = Date.Now
                    .created_by_id = Guid.Parse(Session("gs_user_id"))
                    .modified_by_id = Guid.Parse(Session("gs_user_id"))

                    .document_status = "Active"
                    .doc_path = strfileUNCPath.Replace("/", "\")
                    .file_name = fileUploaddocument.FileName.ToString
                    .file_unc_path = strfileUNCPath.Replace("/", "\")

                    .is_link = False

                    Dim fInfo As IO.FileInfo = New IO.FileInfo(.file_name)
                    ' The extension, without its leading dot, selects the document type. A known
                    ' type copies its type name and icon from pref_document_type. An unknown type
                    ' leaves the type id as an empty Guid.
                    Dim _docTypeId As String = pref_document_type.gf_GetDocType(fInfo.Extension.TrimStart("."c), False)

                    If _docTypeId <> "" Then
                        .clc_file_type_id = Guid.Parse(_docTypeId)
                        Dim _sql As String
                        _sql = "SELECT ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"


                        Dim _dt As New DataTable
                        _dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), _sql)
                        If Not _dt Is Nothing Then
                            ' If the lookup returns no rows, Rows(0) throws before
                            ' Insert_document, and the inner Catch ends the attach without writing
                            ' any rows.
                            .clc_file_type = _dt.Rows(0).Item("ext_type")
                            .clc_file_type_icon = _dt.Rows(0).Item("clc_image_scaled")
                        End If
                    Else
                        .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                    End If

                    .clc_file_ext = System.IO.Path.GetExtension(_strFolderPath & fileUploaddocument.FileName)

                    .is_folder = 0
                    .Insert_document()
                End With

                'Insert document in project
                Dim _Doc_Project As document_project
                Dim _Doc_Contact As document_contact

                ' The document is linked to the project when one is set, otherwise to the contact.
                ' It is linked to both only if it also reaches the note link below.
                If _Pid <> "" Then
                    _Doc_Project = New document_project
                    _Doc_Project.document_project_id = System.Guid.NewGuid
                    _Doc_Project.document_id = _doc.document_id
                    _Doc_Project.project_id = Guid.Parse(_Pid)
                    _Doc_Project.ol_client_id = _doc.ol_client_id
                    _Doc_Project.Insert_document_project()
                ElseIf _ContactId <> "" Then
                    _Doc_Contact = New document_contact
                    _Doc_Contact.document_contact_id = System.Guid.NewGuid
                    _Doc_Contact.document_id = _doc.document_id
                    _Doc_Contact.contact_id = Guid.Parse(_ContactId)
                    _Doc_Contact.ol_client_id = _doc.ol_client_id
                    _Doc_Contact.Insert_document_contact()
                End If

                Dim _note_document As New note_document
                _note_document.document_id = _doc.document_id
                ' Links the new document to the note held in ViewState("noteID"), then refreshes
                ' gridDocs so the attachment appears.
                _note_document.note_id = Guid.Parse(Convert.ToString(ViewState("noteID")))
                _note_document.note_document_id = Guid.NewGuid()
                _note_document.Insert_note_document()

                fp_fillAssignedDocuments()

            Catch ex As Exception

            End Try
        End If


    End Sub
#End Region

End Class

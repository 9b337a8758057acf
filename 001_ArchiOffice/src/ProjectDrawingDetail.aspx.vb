Imports AO.Business
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

Partial Public Class ProjectDrawingDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set to True only by the catch block of fp_Update_Existing_Record. donBtn_Click reads it
    ''' after saving and, when it is True, skips the script that closes the window, so the error
    ''' alert stays visible. ASP.NET builds a new page object for every request, so the flag starts
    ''' False each time and only reflects a save made in the current request.
    ''' </summary>
    Private mb_UpdateFailed As Boolean

#Region "Page Load"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Page load event
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session must hold its own SessionID under "ID". When the two differ, the page writes
        ' gs_SessionExpireMessageRoot and calls Response.End, so none of the loading below runs
        ' for that request.
        If Session("ID") <> Session.SessionID Then
            MyBase.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Mode, product flavour and product mode are copied into hidden fields on every request,
        ' postbacks included, so the browser side of the page can read them.
        hdnAOMode.Value = Session("Mode")
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            'Get Security
            Session("_currwindowLog") = "pnlDrawing"
            ' Everything in this block runs only on the first GET. On postbacks the controls and
            ' ViewState keep what was filled here, and only the posted-event handling further down
            ' runs.
            If Not IsPostBack Then
                'Assign Security
                If (Session("DrawingSec")(0) = "0") Then
                    ' Session("DrawingSec") is read as a string of permission flags by position.
                    ' Position 0 governs assigning contacts and position 1 assigning documents;
                    ' "0" means not allowed and any other character means allowed. Later code uses
                    ' positions 5, 6, 7 and 8 the same way. The results reach the browser through
                    ' hidden fields.
                    hdnAssignDrawingContact.Value = "false"
                Else
                    hdnAssignDrawingContact.Value = "true"
                End If
                If (Session("DrawingSec")(1) = "0") Then
                    hdnAssignDrawingDocuments.Value = "false"
                Else
                    hdnAssignDrawingDocuments.Value = "true"
                End If

                'Get the Project ID & Set in View State
                'If Project ID Is not assigned From Project Detail Screen
                'Then Project Id Is Nothing
                If Request.QueryString("Project_ID") <> Nothing Then
                    ' Appending "" turns a missing value into an empty string, so after this block
                    ' Project_ID in ViewState is a string and never Nothing.
                    ' fp_Fill_Project_Contact_Dropdownlist, fp_Create_New_Record,
                    ' btnAddAllContact_Click and lnkbtnviewproject_Click call ToString on it
                    ' without a null check and rely on that. The query string wins over
                    ' Session("pid").
                    Me.ViewState("Project_ID") = Request.QueryString("Project_ID") & ""
                Else
                    Me.ViewState("Project_ID") = Session("pid") & ""
                End If
                ' In Visual Basic a string compared with Nothing is treated as empty, so this is
                ' true only when new_pid holds text, and it then overrides both sources above. The
                ' overload of fp_fillAssignedProject without arguments empties new_pid after it
                ' has looked up a non-empty project id.
                If (Session("new_pid") & "") <> Nothing Then
                    Me.ViewState("Project_ID") = Session("new_pid") & ""
                End If
                'Fill Pre Requsite Drop-Down's
                fp_fillCombo()
                'If Drawing ID came Populate the Data
                If Request.QueryString("drawingID") <> Nothing Then
                    ' Edit path: the drawing id comes from the query string. fp_fillDrawingData
                    ' runs before fp_fillAssignedProject, so the project text box first gets the
                    ' name stored on the drawing and is then replaced by the current project
                    ' lookup when that project row exists. DrawingID must be in ViewState before
                    ' the contact and document fills, because they build their queries from it.
                    Me.ViewState("DrawingID") = Request.QueryString("drawingID")
                    'Fill Drawing Data
                    fp_fillDrawingData()
                    fp_fillAssignedProject()
                    fp_Fill_Project_Contact_Dropdownlist()
                    fp_fillAssignedContacts()
                    fp_fillAssignedDocuments()
                Else
                    ' New-drawing path: the defaults come from Session("ClientDate") when it is
                    ' present, otherwise from the server clock. Taking .Date leaves the time at
                    ' midnight, and Visual Basic's date-to-string conversion omits a midnight
                    ' time, so the box shows only the date.
                    If Session("ClientDate") IsNot Nothing Then
                        txtCreatedDate.Text = Session("ClientDate").Date
                    Else
                        txtCreatedDate.Text = Now.Date
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        ' The "hh:mm tt" pattern gives a 12-hour clock with a designator. For
                        ' example, 14:05 becomes "02:05 PM".
                        txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                    Else
                        txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                    End If

                    If Session("ClientDate") IsNot Nothing Then
                        txtDateIssued.Text = Session("ClientDate").Date
                    Else
                        txtDateIssued.Text = Now.Date
                    End If

                    'Include the Project name and project number into Full Project Name
                    txtclcprojectnamefull.Text = Session("pnum") & ":" & " " & Session("pname")

                    ' With no project in session, pnum and pname are empty and the concatenation
                    ' yields ": ". That trims to ":", so the box is cleared instead of showing a
                    ' lone colon.
                    If txtclcprojectnamefull.Text.Trim() = ":" Then
                        txtclcprojectnamefull.Text = ""
                    End If

                    'Create A New Record
                    fp_Create_New_Record()
                    ' fp_Create_New_Record has just inserted the drawing and put its new id in
                    ' DrawingID, so the contact grid now shows the links of the new drawing. It
                    ' has also registered a script that sends the parent window to the drawing's
                    ' view page with that id.
                    fp_fillAssignedContacts()
                    fp_Fill_Project_Contact_Dropdownlist()

                    'Fill Drawing Data
                    fp_fillDrawingData()
                    fp_fillAssignedContacts()
                End If

                'Fill Pre Requsite Drop-Down's
                fp_Fill_Project_Contact_Dropdownlist()
                ' The documents grid is bound on both paths, after DrawingID has been set either
                ' from the query string or by the new record.
                fp_fillAssignedDocuments()
                If Me.ViewState("Project_ID").ToString().ToUpper() = "" Then
                    fp_fillAssignedProject(Me.ViewState("Project_ID"))
                End If

                'Validate Edit Security
                If Not String.IsNullOrEmpty(Request.QueryString("drawingID")) Then
                    ' Edit locking is checked only when the page was opened for an existing
                    ' drawing through drawingID in the query string. A freshly created drawing
                    ' stays editable.
                    fp_ValidateEditSecurity()
                End If

            End If
            ' On postbacks the date boxes hold text in the user's display format, which
            ' Page_PreRender put there. The format is stripped here before any handler reads the
            ' boxes, and Page_PreRender puts it back before rendering.
            If Page.IsPostBack Then
                'Remove formatting to allow processing.
                gf_RemoveFormat(Format.AODate, txtCreatedDate, txtDateIssued, txtLatestRevision)
            End If
            'When assigning Project
            If Page.IsPostBack Then
                ' The form field named by postEventSourceID carries the name of a client function.
                ' For the three accepted names, the drawing is saved first.
                ' fp_Update_Existing_Record then registers the same name as a startup script, but
                ' only after Update_drawing returns, so the client function runs only when the
                ' server save succeeded. Any other value is ignored here.
                If Not IsNothing(Request.Form.Item(postEventSourceID)) Then
                    Dim str = Request.Form.Item(postEventSourceID).Trim()
                    If (str = "fp_AssignProject()") Or (str = "fp_AssignContacts()") Or (str = "fp_AssignDocuments()") Then
                        'Update The Information When The Project Is Selected
                        fp_Update_Existing_Record(str)
                    Else
                        str = ""
                    End If
                End If
            End If
            'Attach Document 
            If Page.IsPostBack Then
                If Not IsNothing(Request.Form.Item(postEventSourceID)) Then
                    ' This check is separate from the one above. A postback naming
                    ' "Attach_Document" takes the upload path in fp_AttachFiles and does not save
                    ' the form fields in that request.
                    If Request.Form.Item(postEventSourceID).Trim() = "Attach_Document" Then
                        'Attach The Document
                        fp_AttachFiles()
                    End If
                End If
            End If
            gf_AddDateFormatInfo(Me)
        Catch ex As Exception
        End Try
        ' Runs after the Try, so the date format information is still added when something inside
        ' the Try throws and the empty catch swallows it.
        gf_AddDateFormatInfo(Me)
    End Sub

    ''' <summary>
    ''' Locks the form when the user may not edit this drawing. Position 7 of DrawingSec applies
    ''' when the current user is the creator given by createUserID in the query string; position 8
    ''' applies when the user is someone else. A 0 in the position that applies disables every input
    ''' and sets hdnEditSecurity to "true". Example: the user id equals createUserID and position 7
    ''' is 0, so the form locks whatever position 8 holds.
    ''' </summary>
    Sub fp_ValidateEditSecurity()
        If (Session("DrawingSec")(7) = 0 And Session("gs_user_id") = Request.QueryString("createUserID") & "") _
            Or (Session("DrawingSec")(8) = 0 And Not (Session("gs_user_id") = Request.QueryString("createUserID") & "")) Then
            hdnEditSecurity.Value = "true"
            txtCreatedDate.Enabled = False
            txtCreateTime.Enabled = False
            txtDateIssued.Enabled = False
            txtDrawingNo.Enabled = False
            txtDrawingTitle.Enabled = False
            txtLatestRevision.Enabled = False
            ddlStatus.Enabled = False
            txtComments.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Passes the path held in hdnStoreDocPath to Document.gf_DownloadFile. Any error is dropped
    ''' silently.
    ''' </summary>
    Private Sub downLoadFile()
        Try

            Dim path As String
            path = hdnStoreDocPath.Value
            Document.gf_DownloadFile(Me, path, "")
        Catch ex As Exception
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Escape a value for use inside a quoted SQL literal
    ''' </summary>
    Private Function fp_SqlText(ByVal value As String) As String
        ' Doubles every single quote so the value can sit between quotes in a SQL literal, and
        ' turns Nothing into "" by appending it. Example: A'B becomes A''B. The query builders in
        ' this page pass session, ViewState and posted values through it before splicing them into
        ' their SQL text.
        Return (value & "").Replace("'", "''")
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fill Assigned Project
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub fp_fillAssignedProject()
        ' Reads the project id from ViewState, looks up that project and shows it as "number:name"
        ' with no space. The text is also saved as FullProjectName, which fp_fillDrawingData
        ' prefers over the name stored on the drawing. An empty id leaves everything untouched,
        ' new_pid included.
        Dim strprojectid As String = ""

        ' A ViewState value of "" compares equal to Nothing here, so an empty id and a missing id
        ' both take the Else branch.
        If Not Me.ViewState("Project_ID") = Nothing Then
            strprojectid = Me.ViewState("Project_ID")
        Else
            strprojectid = ""
        End If
        strprojectid = strprojectid.Trim
        If strprojectid <> "" Then
            Dim strSQLString As String
            Dim dtAssignedProject As New DataTable

            strSQLString = "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlText(strprojectid) & "';"

            dtAssignedProject = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)

            If dtAssignedProject.Rows.Count > 0 Then
                txtclcprojectnamefull.Text = dtAssignedProject.Rows(0)("project_number") & ":" & dtAssignedProject.Rows(0)("project_name")
                Me.ViewState("FullProjectName") = txtclcprojectnamefull.Text.Trim
            Else
                ' When no project matches, FullProjectName is cleared, so fp_fillDrawingData falls
                ' back to clc_project_name_full from the drawing row.
                Me.ViewState("FullProjectName") = Nothing
            End If
            'Preferebly Set the new pid to "". This way in the method gf_getCompletedate, when it picks ups the new pid, it is not required to query
            'the database to work out the complete create date or date issued etc.
            Session("new_pid") = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Performs the same lookup as the overload above, but for a given id and without clearing
    ''' Session("new_pid").
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        If pid <> "" Then
            Dim strSQLString As String
            Dim dtAssignedProject As New DataTable

            strSQLString = "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlText(pid) & "';"

            dtAssignedProject = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)

            If dtAssignedProject.Rows.Count > 0 Then
                txtclcprojectnamefull.Text = dtAssignedProject.Rows(0)("project_number") & ":" & dtAssignedProject.Rows(0)("project_name")
                Me.ViewState("FullProjectName") = txtclcprojectnamefull.Text.Trim
            Else
                Me.ViewState("FullProjectName") = Nothing
            End If
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create New Record
    ''' </summary>
    Private Sub fp_Create_New_Record()
        ' Creates a drawing and its two link rows in order: the drawing first, then
        ' drawing_project and drawing_contact, both pointing to the new drawing_id. It then stores
        ' the id in ViewState and in Session("Recall") and registers a script that moves the
        ' parent window to the drawing's view page. An exception at any step shows an alert. Rows
        ' inserted by earlier steps are not removed here.
        Try
            ' A Recall value is moved into ViewState and cleared from the session, so each stored
            ' value is consumed once.
            If Session("Recall") <> Nothing Then
                Me.ViewState("DrawingID") = Session("Recall")
                Session("Recall") = Nothing
            End If
            Dim ProjectID As String = ""
            Dim clsDrawing As New drawing
            Dim clsDrawingProject As New drawing_project
            Dim clsDrawingContact As New drawing_contact

            ProjectID = Me.ViewState("Project_ID") & ""

            'Populate Drawing Fields
            With clsDrawing
                ' The client id is fixed at 1, matching the ol_client_id = 1 filters used by the
                ' queries in this page.
                .drawing_id = Guid.NewGuid()
                .ol_client_id = 1

                ' With ClientDate, only the date part is kept, so a client time of 3:40 PM is
                ' saved as midnight. Without it, the server's current date and time are saved.
                If Session("ClientDate") IsNot Nothing Then
                    .create_date = Session("ClientDate").Date
                Else
                    .create_date = DateTime.Now
                End If

                ' The issue date is parsed with the current culture from the text box filled
                ' during this first load. Text that does not parse throws before any insert, so
                ' nothing is written and the alert is shown.
                .date_issued = CDate(txtDateIssued.Text)
                ' Guid.Parse throws when the session user id is missing or is not a GUID. That
                ' also ends in the alert before any insert.
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                Dim strSQLString As String = ""
                If ProjectID <> "" Then
                    strSQLString = "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlText(ProjectID) & "' "
                    Dim dtAssignedProject As New DataTable

                    dtAssignedProject = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQLString)

                    If dtAssignedProject.Rows.Count > 0 Then
                        .clc_project_name = dtAssignedProject.Rows(0)("project_name").ToString
                        .clc_project_number = dtAssignedProject.Rows(0)("project_number").ToString
                        ' Here the number and name are joined by a single space: "P-12" and
                        ' "Library" give "P-12 Library". This differs from the "number:name" form
                        ' that fp_fillAssignedProject shows.
                        .clc_project_name_full = .clc_project_number & " " & .clc_project_name
                        txtclcprojectnamefull.Text = .clc_project_name_full
                    End If
                End If
                ' The status comes from ddlStatus, which fp_fillCombo filled earlier in Page_Load.
                ' On a new drawing no choice has been made, so the drop-down's first item is used.
                ' The insert fails to the alert if the list is empty or the value is not a GUID.
                .status_id = Guid.Parse(ddlStatus.SelectedItem.Value)
                .Insert_drawing()
            End With

            'Populate Drawing Project Fields
            With clsDrawingProject
                .drawing_project_id = Guid.NewGuid()
                .drawing_id = clsDrawing.drawing_id
                ' Without a project, the link row is still inserted, with project_id left unset on
                ' the object.
                If Me.ViewState("Project_ID").ToString() <> "" Then
                    .project_id = Guid.Parse(ProjectID)
                Else
                    Me.ViewState("Project_ID") = ""
                End If

                .ol_client_id = 1
                .Insert_drawing_project()
            End With

            'Populate Drawing Contact Fields
            With clsDrawingContact
                .drawing_contact_id = Guid.NewGuid()
                .drawing_id = clsDrawing.drawing_id
                ' The contact comes from Session("ContactId") when it is set, otherwise from the
                ' project's contact_id column. When neither gives a value, the row is still
                ' inserted without a contact_id.
                If Session("ContactId") <> Nothing Then
                    .contact_id = Guid.Parse(Session("ContactId"))
                Else
                    Dim contactLeadId As String = "SELECT contact_id FROM project WHERE project_id='" + fp_SqlText(ProjectID) + "'"
                    contactLeadId = gf_ExecuteQueryScalar(contactLeadId, Session("cnGlobal"))
                    If (contactLeadId <> "") Then
                        .contact_id = Guid.Parse(contactLeadId)
                    End If
                End If
                .ol_client_id = 1
                .Insert_drawing_contact()
            End With

            ' From here DrawingID holds a Guid object, whereas from the query string it is a
            ' string. Most readers go through ToString, which gives the same text for both.
            Me.ViewState("DrawingID") = clsDrawing.drawing_id
            Dim pRef As String = Request.QueryString("LogPage") & ""
            If pRef = "" Then
                pRef = "Project"
            End If
            ' The page name is URL-encoded for the query string and then escaped for a
            ' single-quoted JavaScript string. For example, "My Page" becomes "My+Page".
            pRef = HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(pRef))

            ' Only the URL is assigned to parent.window.location. The strings after it are
            ' separate comma-operator expressions and have no effect, so the parent reloads into
            ' ProjectDrawingDetailView.aspx with the new drawingID.
            ScriptManager.RegisterStartupScript(Me, Page.GetType(), "keyp3", "parent.window.location='../Project/ProjectDrawingDetailView.aspx?Page=" & pRef & "&LogPage=" & pRef & "&drawingID=" & clsDrawing.drawing_id.ToString() & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=18'", True)
            ' Stored so that the next call to this method, on a later request in the same session,
            ' picks up this id at its start.
            Session("Recall") = Me.ViewState("DrawingID")
        Catch ex As Exception
            Alert.Show("The drawing could not be created.")
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Display Drawing Data
    ''' </summary>
    Private Sub fp_fillDrawingData()
        ' Loads one drawing into the form. The query joins drawing_project and the creator's user
        ' row. When a project id is known, the DP.project_id condition drops drawings not linked
        ' to that project, and the controls then keep their current values. If several link rows
        ' match, the ORDER BY decides which row is read, but all of them carry the same drawing
        ' columns.
        Try
            Dim ProjectID As String = ""
            'Get The Project Id
            If Not Me.ViewState("Project_ID") = Nothing Then
                ProjectID = Me.ViewState("Project_ID")
            Else
                ProjectID = ""
            End If
            ProjectID = ProjectID.Trim
            Dim strSQLString As String
            Dim dtDrawing As New DataTable

            strSQLString = "SELECT D.drawing_id, " & _
                    "D.drawing_nr, " & _
                     "D.clc_project_number," & _
                     "D.clc_project_name," & _
                     "D.create_date," & _
                     "D.latest_revision, " & _
                     "D.title, " & _
                     "D.status_id, " & _
                     "D.date_issued," & _
                     "D.comments," & _
                     "D.clc_project_name_full," & _
                    "ut.clc_user_name " & _
                     "FROM drawing D " & _
                     "LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id LEFT OUTER JOIN [user_table] ut on D.created_by_id=ut.user_id " & _
                     "WHERE D.ol_client_id =1 AND D.drawing_id='" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "'"
            If ProjectID <> "" Then
                strSQLString = strSQLString & " AND DP.project_id='" & fp_SqlText(ProjectID) & "'"
            End If
            strSQLString = strSQLString & " ORDER BY D.date_issued DESC;"
            dtDrawing = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)

            If dtDrawing.Rows.Count > 0 Then
                ' The id read back from the database replaces the ViewState value, so DrawingID
                ' holds a Guid from here on.
                If dtDrawing.Rows(0)("drawing_id") IsNot DBNull.Value Then
                    Me.ViewState("DrawingID") = dtDrawing.Rows(0)("drawing_id")
                End If
                If dtDrawing.Rows(0)("create_date") IsNot DBNull.Value Then
                    ' The date and time split is the same as on the new-drawing path: the date
                    ' part goes to the date box and the 12-hour time to the time box. Each column
                    ' is copied only when it is not DBNull, so null columns leave the control as
                    ' it was.
                    txtCreatedDate.Text = CDate(dtDrawing.Rows(0)("create_date")).Date
                End If
                If dtDrawing.Rows(0)("create_date") IsNot DBNull.Value Then
                    txtCreateTime.Text = String.Format("{0:hh:mm tt}", dtDrawing.Rows(0)("create_date"))
                End If
                If dtDrawing.Rows(0)("date_issued") IsNot DBNull.Value Then
                    txtDateIssued.Text = dtDrawing.Rows(0)("date_issued")
                End If
                If dtDrawing.Rows(0)("drawing_nr") IsNot DBNull.Value Then 'txtDrawingNo
                    txtDrawingNo.Text = dtDrawing.Rows(0)("drawing_nr").ToString
                End If
                If dtDrawing.Rows(0)("latest_revision") IsNot DBNull.Value Then
                    txtLatestRevision.Text = dtDrawing.Rows(0)("latest_revision").ToString
                End If
                If dtDrawing.Rows(0)("Title") IsNot DBNull.Value Then 'Title
                    txtDrawingTitle.Text = dtDrawing.Rows(0)("Title").ToString
                End If

                If dtDrawing.Rows(0)("comments") IsNot DBNull.Value Then
                    txtComments.Text = dtDrawing.Rows(0)("comments").ToString
                End If
                'Populate the full project name
                If Me.ViewState("FullProjectName") IsNot Nothing Then
                    ' A project name saved by fp_fillAssignedProject in this page's ViewState
                    ' takes precedence over the one stored on the drawing.
                    txtclcprojectnamefull.Text = CType(Me.ViewState("FullProjectName"), String)
                ElseIf dtDrawing.Rows(0)("clc_project_name_full") IsNot DBNull.Value Then
                    txtclcprojectnamefull.Text = dtDrawing.Rows(0)("clc_project_name_full").ToString
                End If
                If dtDrawing.Rows(0)("status_id") IsNot DBNull.Value Then
                    ' Setting SelectedValue to an id that is not in the list throws, and the catch
                    ' swallows it. Because this is the last step, every other field has already
                    ' been filled.
                    ddlStatus.SelectedValue = dtDrawing.Rows(0)("status_id").ToString
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fill combo Values
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub fp_fillCombo()
        ' Fills ddlStatus from the value_lists_values rows with vl_id 14, sorted by description. A
        ' blank row is inserted at position 0 of the data so the list opens on an empty choice. If
        ' anything here fails, the list is left unfilled, and the status parse in
        ' fp_Create_New_Record then fails to its alert.
        Try
            Dim strSQLString As String = ""
            Dim dtCombo As New DataTable
            Dim drowCombo As DataRow

            strSQLString = ""
            'Populate Status
            strSQLString = "SELECT DISTINCT vl_values_id,description FROM value_lists_values WHERE vl_id='14' order by description;"
            dtCombo = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
            drowCombo = dtCombo.NewRow
            drowCombo.Item(0) = Guid.Empty.ToString
            drowCombo.Item(1) = ""
            dtCombo.Rows.InsertAt(drowCombo, 0)
            ddlStatus.Items.Add("")
            ddlStatus.DataSource = dtCombo
            ddlStatus.DataTextField = "description"
            ddlStatus.DataValueField = "vl_values_id"
            ddlStatus.DataBind()
            ' Disposed right after DataBind, which has already copied the rows into list items.
            dtCombo.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Display Assigned Documents
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub fp_fillAssignedDocuments()
        Dim strSQLString As String = ""

        ' Lists the active, non-folder documents linked to this drawing through drawing_document.
        ' A missing icon falls back to ../AO_Images/Close.gif. Nothing is bound until DrawingID is
        ' set. gridDocs_ItemDataBound and gridDocs_DeleteCommand read values by cell position (0,
        ' 1, 2 and 7), so the grid's column order must keep matching them.
        If Not Me.ViewState("DrawingID") Is Nothing Then
            strSQLString = "SELECT  dd.drawing_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description,file_unc_path,"
            strSQLString = strSQLString & "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            strSQLString = strSQLString & "FROM document d "
            strSQLString = strSQLString & "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            strSQLString = strSQLString & "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            strSQLString = strSQLString & "LEFT JOIN drawing_document dd  ON  d.document_id= dd.document_id "
            strSQLString = strSQLString & "WHERE  dd.drawing_id = '" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "' "
            strSQLString = strSQLString & "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"

            Dim dtAssignedDocs As New DataTable
            dtAssignedDocs = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
            If Not dtAssignedDocs Is Nothing Or dtAssignedDocs.Rows.Count > 0 Then
                gridDocs.DataSource = dtAssignedDocs
                gridDocs.DataBind()
            End If
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Update the Exisitng Records
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub fp_Update_Existing_Record(Optional ByVal procName As String = "")
        ' Copies the form into a drawing object and updates the row keyed by DrawingID. When
        ' procName is given, that text is registered as a startup script only after the update
        ' succeeds. Any exception sets mb_UpdateFailed and shows an alert; donBtn_Click uses the
        ' flag to keep the window open.
        Try
            Dim clsDrawing As New drawing
            'Populate Record fields

            'for Date field set the client format.
            clsDrawing.ol_client_id = 1

            ' Page_Load stripped the date format on this postback. It is applied again here so
            ' gf_getCompleteDate receives the dates in display form. It is stripped again right
            ' after, so the rest of the request sees the same state as before and Page_PreRender
            ' applies it once.
            gf_ApplyFormat(Format.AODate, txtCreatedDate, txtDateIssued, txtLatestRevision)

            clsDrawing.create_date = Project.gf_getCompleteDate("create_date", "drawing", "drawing_id", Me.ViewState("DrawingID").ToString(), txtCreatedDate.Text.Trim)
            clsDrawing.date_issued = Project.gf_getCompleteDate("date_issued", "drawing", "drawing_id", Me.ViewState("DrawingID").ToString(), txtDateIssued.Text.Trim)
            gf_RemoveFormat(Format.AODate, txtCreatedDate, txtDateIssued, txtLatestRevision)

            clsDrawing.drawing_nr = txtDrawingNo.Text
            clsDrawing.latest_revision = txtLatestRevision.Text
            clsDrawing.title = txtDrawingTitle.Text
            clsDrawing.comments = txtComments.Text
            clsDrawing.created_by_id = Guid.Parse(Session("gs_user_id"))
            clsDrawing.modified_by_id = Guid.Parse(Session("gs_user_id"))
            ' The project name and number come from the session rather than from the text box. The
            ' full name comes from the text box whenever that box is not empty.
            clsDrawing.clc_project_name = Session("pname")
            clsDrawing.clc_project_number = Session("pnum")
            ' Round-tripping through the short date string drops the time, so a save at 4:45 PM
            ' records midnight of that day.
            clsDrawing.modify_date = CDate(Date.Now.ToShortDateString())
            If txtclcprojectnamefull.Text <> "" Then clsDrawing.clc_project_name_full = txtclcprojectnamefull.Text
            ' The status is set only when the list has a selected value. Otherwise status_id keeps
            ' the object's default.
            If ddlStatus.Text <> Nothing Then clsDrawing.status_id = Guid.Parse(ddlStatus.SelectedItem.Value)
            clsDrawing.Update_drawing(Me.ViewState("DrawingID"))
            If procName <> "" Then
                ' For example, a procName of "fp_AssignProject()" makes the browser call that
                ' function once the response has loaded.
                ScriptManager.RegisterStartupScript(Me, Page.GetType(), "callProcedures", procName, True)
            End If
        Catch ex As Exception
            mb_UpdateFailed = True
            Alert.Show("The drawing could not be saved.")
        End Try
    End Sub

    ''' <summary>
    ''' Links the contact whose id is in hdn_contact to this drawing, unless a drawing_contact row
    ''' for that pair already exists. A value that is not a GUID throws and is dropped by the empty
    ''' catch. Both lists are rebuilt afterwards. The drop-down query leaves out linked contacts, so
    ''' the contact just added disappears from it.
    ''' </summary>
    Protected Sub btnAddContact_Click(sender As Object, e As EventArgs) Handles btnAddContact.Click
        Try
            Dim drawingContact As New drawing_contact
            'Check if already added
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(d.drawing_id) FROM  drawing_contact d WHERE d.ol_client_id = 1 AND d.drawing_id = '" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "' AND d.contact_id = '" & fp_SqlText(hdn_contact.Value) & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                'Populate the Drawing Contact Fields
                drawingContact.drawing_contact_id = Guid.NewGuid()
                drawingContact.contact_id = Guid.Parse(hdn_contact.Value)
                drawingContact.ol_client_id = 1
                drawingContact.drawing_id = Guid.Parse(Me.ViewState("DrawingID").ToString)
                drawingContact.Insert_drawing_contact()
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Re-runs the query that fp_Fill_Project_Contact_Dropdownlist saved in
    ''' ViewState("_SQLContacts") and links every contact it returns. That query text was built on
    ''' an earlier request and already excludes contacts linked at that time.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(sender As Object, e As EventArgs) Handles btnAddAllContact.Click
        Try
            Dim drawingProjectId As String = Me.ViewState("Project_ID").ToString()

            'Add the Drawing Contact
            Dim drawingContact As New drawing_contact

            'Get the Project Contact
            Dim SQLString As String = ""
            SQLString = Me.ViewState("_SQLContacts")
            Dim ProjectContactsData As New DataTable
            ProjectContactsData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), SQLString)
            If Not ProjectContactsData Is Nothing Or ProjectContactsData.Rows.Count > 0 Then
                'Loop and Add
                For i As Integer = 0 To ProjectContactsData.Rows.Count - 1 Step 1
                    SQLString = ""
                    SQLString = "SELECT COUNT(drawing_id) FROM drawing_contact WHERE drawing_id='" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "' AND contact_id='" & fp_SqlText(ProjectContactsData.Rows(i)("contactid").ToString) & "';"
                    SQLString = gf_ExecuteQueryScalar(SQLString, HttpContext.Current.Session("cnGlobal"))
                    ' ContactID comes from a LEFT JOIN. A project contact or member with no
                    ' matching contact row gives DBNull, whose ToString is "", so that row is
                    ' skipped. The same drawing_contact object is reused for each insert, with a
                    ' fresh drawing_contact_id each time.
                    If ProjectContactsData.Rows(i)("contactid").ToString <> "" Then
                        'Populate the Drawing Contact Fields
                        drawingContact.drawing_contact_id = Guid.NewGuid()
                        drawingContact.contact_id = ProjectContactsData.Rows(i)("contactid")
                        drawingContact.ol_client_id = 1
                        drawingContact.drawing_id = Guid.Parse(Me.ViewState("DrawingID").ToString)
                        drawingContact.Insert_drawing_contact()
                    End If
                Next
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' fp_fillAssignedContacts
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub fp_fillAssignedContacts()
        ' Lists the drawing's contact links with name and company. The INNER JOIN leaves out links
        ' whose contact row is missing. gridContact_DeleteCommand reads drawing_contact_id from
        ' cell 0, so the first grid column must hold it.
        Dim strSQLString As String = ""

        If Not Me.ViewState("DrawingID") Is Nothing Then
            strSQLString = "SELECT dc.drawing_contact_id,c.contact_name,c.company_name FROM drawing_contact dc INNER JOIN contact c on dc.contact_id=c.contact_id Where dc.drawing_id='" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "';"
            Dim dtAssignedContacts As New DataTable
            dtAssignedContacts = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
            If Not dtAssignedContacts Is Nothing Or dtAssignedContacts.Rows.Count > 0 Then
                gridContact.DataSource = dtAssignedContacts
                gridContact.DataBind()
            End If
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' gridContact_DeleteCommand
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridContact.DeleteCommand
        ' Position 5 of DrawingSec gates deleting contacts. gridContact_ItemDataBound blocks the
        ' click in the browser, and this check repeats the test on the server. Cell 0 must hold
        ' the drawing_contact_id; a cell that is not a GUID throws and is dropped.
        Try
            If Session("DrawingSec")(5) = "0" Then Exit Sub

            Dim drawingContactId As Guid = Guid.Parse(e.Item.Cells(0).Text())

            Dim drawingContact As New drawing_contact
            drawingContact.Delete_drawing_contact(drawingContactId, "")
            'Display Contacts
            fp_fillAssignedContacts()
            fp_Fill_Project_Contact_Dropdownlist()

        Catch ex As Exception
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fill the project contacts drop down list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        ' Takes the project id from ViewState, or from Session("pid") when that is empty. It
        ' returns without touching the list when neither gives an id. DrawingID must already be
        ' set, because the query reads it with ToString.
        Dim ProjectID As String
        If Me.ViewState("Project_ID").ToString().ToUpper() <> "" Then
            ProjectID = Me.ViewState("Project_ID")
        ElseIf Session("pid") = Nothing Then
            Return
        Else
            ProjectID = Session("pid").ToString()
        End If

        If ProjectID.Trim() = "" Then
            Return
        End If

        Dim SQLString As String = ""
        ' The union gathers the project's active contacts and active members, appending the role
        ' after a comma when one exists. Each NOT IN subquery keeps its IS NOT NULL filter because
        ' a single NULL in a NOT IN list makes the test unknown for every row and empties the
        ' result. GROUP BY ContactID with MAX keeps one row per contact: "Name, Engineer" and
        ' "Name, Lead" collapse to "Name, Lead", the larger string.
        SQLString = "SELECT ContactID,max(Contact_Name) as Contact_Name  from(" _
        & " SELECT c.contact_id AS ContactID," _
        & "CASE WHEN pc.contact_role IS NOT NULL THEN c.contact_name + ', ' + pc.contact_role" _
        & " ELSE c.contact_name" _
        & " END AS Contact_Name" _
        & " FROM project_contact pc" _
        & " LEFT JOIN contact c ON pc.contact_id = c.contact_id" _
        & " WHERE pc.ol_client_id = 1" _
        & " AND pc.is_active = 1" _
        & " AND pc.project_id = '" & fp_SqlText(ProjectID) & "'" _
        & " AND  pc.contact_id NOT IN (SELECT dc.contact_id" _
        & " FROM drawing_contact dc" _
        & " WHERE dc.drawing_id = '" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "'" _
        & " AND   dc.contact_id IS NOT NULL)" _
        & " UNION ALL" _
        & " SELECT c.contact_id AS ContactID," _
        & "CASE WHEN pm.member_role IS NOT NULL THEN c.contact_name + ', ' + pm.member_role" _
        & " ELSE c.contact_name" _
        & " END AS Contact_Name" _
        & " FROM project_member pm" _
        & " LEFT JOIN contact c ON pm.user_id = c.user_id" _
        & " WHERE pm.ol_client_id = 1" _
        & " AND pm.flag_active = 1" _
        & " AND pm.project_id ='" & fp_SqlText(ProjectID) & "'" _
        & " AND pm.user_id NOT IN (SELECT dc.contact_id" _
        & " FROM drawing_contact dc" _
        & " WHERE dc.drawing_id = '" & fp_SqlText(Me.ViewState("DrawingID").ToString) & "'" _
        & " AND dc.contact_id IS NOT NULL)" _
        & " )AS _Table GROUP BY contactID "

        'Store the Project Contact SQL in ViewState so that it could be utilized when adding all contacts

        Me.ViewState("_SQLContacts") = SQLString
        Dim ProjectContactsData As New DataTable
        Dim NewRow As DataRow
        NewRow = ProjectContactsData.NewRow
        ProjectContactsData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), SQLString)
        NewRow = ProjectContactsData.NewRow
        NewRow(1) = ""
        NewRow(0) = Guid.Empty
        ' A blank row is put at index 0 of the data so the list opens on an empty choice.
        ProjectContactsData.Rows.InsertAt(NewRow, 0)
        ddlprojectContact.Items.Add("")
        ddlprojectContact.DataSource = ProjectContactsData
        ddlprojectContact.DataTextField = "Contact_Name"
        ddlprojectContact.DataValueField = "ContactID"
        ddlprojectContact.DataBind()
        ProjectContactsData.Dispose()
    End Sub

    ''' <summary>
    ''' donBtn_Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles donBtn.Click
        'Update Drawing
        fp_Update_Existing_Record()
        ' When the save failed, the window stays open with the alert. Otherwise the script closes
        ' the popup and asks the opener to refresh its Drawing section. The refresh call is
        ' wrapped in try/catch, so a missing opener or refreshPage raises no script error.
        If mb_UpdateFailed Then Exit Sub
        ScriptManager.RegisterStartupScript(Me, Page.GetType(), "closeme", "parent.window.close();try{parent.window.opener.window.refreshPage('Drawing');}catch(e){}", True)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' lnlkAssingProject_Click
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Sub lnlkAssingProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnlkAssingProject.Click
        ' Saves and closes exactly as the Done button does.
        donBtn_Click(Nothing, Nothing)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' lnkbtnviewproject_Click
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Sub lnkbtnviewproject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnviewproject.Click
        ' Acts only when a project is known. The popup closes, and the window that opened it sends
        ' its parent to the project's detail view. The id is URL-encoded and then escaped for the
        ' JavaScript string literal.
        Dim str As String

        If Me.ViewState("Project_ID").ToString <> "" Then
            str = "window.parent.close();  window.parent.opener.parent.location = '../Project/ProjectDetailView.aspx?"
            str &= "pid=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Me.ViewState("Project_ID").ToString)) & "&Page=Project';"
            ScriptManager.RegisterStartupScript(Me, Page.GetType(), "cls", str, True)
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Check to display delete warning message in gridcontact_ItemDataBound
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub gridContact_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridContact.ItemDataBound
        ' Runs for each row that is not a header or footer. Without delete rights (position 5 is
        ' "0"), the button's click shows a security message and returns false, which cancels the
        ' postback. With rights, the confirm dialog cancels the postback when the user declines.
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            If Session("DrawingSec")(5) = "0" Then
                Dim lnkDelete As WebControls.ImageButton
                lnkDelete = e.Item.FindControl("lnkDelete")
                lnkDelete.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Drawings Contacts','Drawings');return false;")
            Else
                Dim lnkDelete As WebControls.ImageButton
                lnkDelete = e.Item.FindControl("lnkDelete")
                lnkDelete.Attributes.Add("onclick", "return confirm('Are you sure you want to delete this contact?');")
            End If
        End If
    End Sub
#End Region

#Region "New Layout Code"

    ''' <summary>
    ''' Runs after every event handler, so the date boxes render in the user's format. The next
    ''' postback strips that format again in Page_Load before any handler reads the boxes.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Display the User Specified Date Format
        gf_ApplyFormat(Format.AODate, txtCreatedDate, txtDateIssued, txtLatestRevision)
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' gridDocs_DeleteCommand
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
        ' Position 6 of DrawingSec gates deleting documents; gridDocs_ItemDataBound mirrors this
        ' in the browser. Cell 1 holds the id passed to Delete_drawing_document, and the grid is
        ' rebound afterwards.
        Try
            If Session("DrawingSec")(6) = "0" Then Exit Sub
            Dim assignedDocId As Guid = Guid.Parse(e.Item.Cells(1).Text())

            Dim drawingdocument As New drawing_document
            drawingdocument.Delete_drawing_document(assignedDocId)
            fp_fillAssignedDocuments()
        Catch ex As Exception
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' gridDocs_ItemDataBound
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub gridDocs_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridDocs.ItemDataBound
        ' Cells 0, 2 and 7 are read as the document id, file path and file type. The edit icon
        ' opens EmailInfo.aspx when the type is EMAIL in any letter case; otherwise it opens the
        ' document info page with the URL-encoded path. Session("CancelTo") is appended right
        ' after the encoded Page value. The delete icon follows the same rights-and-confirm
        ' pattern as the contact grid, using position 6.
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim DocId As String = e.Item.Cells(0).Text
            Dim docpath As String = e.Item.Cells(2).Text

            If e.Item.Cells(7).Text.ToUpper = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "parent.window.location='../DocumentManagement/EmailInfo.aspx?Id=" & DocId & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & Session("CancelTo") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5';")
            Else
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "parent.window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & DocId & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & Session("CancelTo") & "&docPath=" & HttpUtility.UrlEncode(docpath) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
            End If

            If Session("DrawingSec")(6) = "0" Then
                Dim lnkDeleteDoc As WebControls.Image
                lnkDeleteDoc = e.Item.FindControl("cmd_deleteDoc")
                lnkDeleteDoc.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Drawing Documents','Drawings');return false;")
            Else
                Dim lnkDeleteDoc As WebControls.Image
                lnkDeleteDoc = e.Item.FindControl("cmd_deleteDoc")
                lnkDeleteDoc.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this document?');")
            End If

        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Save the file
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub fp_AttachFiles()
        ' Saves the upload under an "Attached Docs" folder of the session project, or of the
        ' session contact when there is no project. It then creates a document record linked to
        ' that project or contact and links the document to this drawing. With neither in session,
        ' it shows an alert and stops before touching the disk.
        Dim folderPath As String
        'Server Location

        If Not String.IsNullOrEmpty(Session("pid")) Then
            ' Example: a project path of "root/p/" gives "root/p/Attached Docs/". A contact path
            ' of "root/c/" with contact id X gives "root/c/X/Attached Docs/".
            folderPath = Document.get_DocumentPath(Session("pid"), DocumentType.Project) + "Attached Docs/"
        ElseIf Not String.IsNullOrEmpty(Session("ContactId")) Then
            Dim contactPath As String = Document.get_DocumentPath(Session("ContactId"), DocumentType.Contact)
            folderPath = contactPath & Session("ContactId") & "/Attached Docs/"
        Else
            Alert.Show("The document could not be attached.")
            Exit Sub
        End If


        ' Converted to backslashes so the path has the same form as the doc_path and file_unc_path
        ' stored below.
        folderPath = folderPath.Replace("/", "\")

        'Check the Folder Actuall Exist
        If Not System.IO.Directory.Exists(folderPath) Then
            ' CreateDirectory also creates any missing parent folders.
            System.IO.Directory.CreateDirectory(folderPath)
        End If

        Dim newFolder As New IO.DirectoryInfo(folderPath)
        'Set Folder Permissions
        Try
            ' A failure while applying permissions is ignored, and the upload continues.
            gp_ApplyFolderPermission(newFolder)
        Catch
        End Try

        ' The folder may already have been created at this point, even when no file was chosen.
        If (Not fileUploaddocument.HasFile) AndAlso (fileUploaddocument.FileName.ToString() = "") Then
            Alert.Show("Please select a file.")
            Exit Sub
        End If

        'Save the File
        fileUploaddocument.SaveAs(folderPath & fileUploaddocument.FileName)
        ' SaveAs writes the file under its uploaded name and replaces any file of the same name in
        ' that folder. The upload stream is disposed once it has been written.
        fileUploaddocument.PostedFile.InputStream.Dispose()

        'Set File Permissions
        gp_ApplyFolderFilePermission(folderPath & fileUploaddocument.FileName)

        'Attach the document to the Project
        Try
            ' Errors from here on are swallowed. The file already written to disk stays there even
            ' when no record is created.
            Dim clcProjectId As String = ""
            Dim clcContactId As String = ""
            ' Uses the same precedence as the folder choice above: a project id wins over a
            ' contact id.
            If Session("pid") <> Nothing Then
                clcProjectId = Session("pid")
            ElseIf Session("ContactId") <> Nothing Then
                clcContactId = Session("ContactId")
            End If

            Dim clsDocument As New Document

            With clsDocument
                .document_id = Guid.NewGuid()
                .file_name = fileUploaddocument.FileName.ToString()
                .create_date = Date.Now()
                Try
                    ' Both dates come from the saved file's last write time on the server,
                    ' converted by gf_ConvertToSystemDate. If reading it fails, the current time
                    ' is used instead.
                    .modify_date = gf_ConvertToSystemDate(IO.File.GetLastWriteTime(folderPath & fileUploaddocument.FileName))
                Catch ex As Exception
                    .modify_date = Date.Now()
                End Try

                .title = fileUploaddocument.FileName.ToString()
                Try
                    .document_date = gf_ConvertToSystemDate(IO.File.GetLastWriteTime(folderPath & fileUploaddocument.FileName))
                Catch ex As Exception
                    .document_date = Date.Now()
                End Try
                Dim paths As String = folderPath & fileUploaddocument.FileName

                'Set the Project Number 
                If Not String.IsNullOrEmpty(clcProjectId) Then
                    .clc_project_id = Guid.Parse(clcProjectId)
                    .clc_project_number = Session("pnum")
                    .clc_project_name = Session("pname")
                End If

                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                .last_viewed_date = Date.Now()
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = paths.Replace("/", "\")

                'Set Filename attribute of document
                .file_name = fileUploaddocument.FileName.ToString()

                .file_unc_path = paths.Replace("/", "\")
                .is_link = 0

                'Determine document extension type
                Dim fi As New IO.FileInfo(.file_name)
                ' FileInfo.Extension keeps the leading dot, which is trimmed before the type
                ' lookup, so "plan.pdf" looks up "pdf". The clc_file_ext set further down keeps
                ' the dot, giving ".pdf". When a type id is found, its extension name and scaled
                ' icon are copied from pref_document_type.
                Dim docTypeId As String = pref_document_type.gf_GetDocType(fi.Extension.TrimStart("."c), False)
                If docTypeId <> "" Then
                    .clc_file_type_id = Guid.Parse(docTypeId)
                    Dim selectSQLString As String = "SELECT ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & _
                   .clc_file_type_id.ToString & "';"
                    Dim docTypeData As New DataTable
                    docTypeData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), selectSQLString)
                    If docTypeData IsNot Nothing Then
                        'Set the File Extension
                        .clc_file_type = docTypeData.Rows(0)("ext_type")
                        .clc_file_type_icon = docTypeData.Rows(0)("clc_image_scaled")
                    End If
                Else
                    '00000000-0000-0000-0000-000000000000 (Go To Preferences/ Document Types if GD
                    '(Miscellanous) is not availble
                    .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                End If
                'Set Extension attribute of document
                .clc_file_ext = System.IO.Path.GetExtension(folderPath & fileUploaddocument.FileName)
                .is_folder = 0
                ' The document row is inserted before the project, contact and drawing links,
                ' since all of them point to its document_id.
                .Insert_document()
            End With

            'Associate the Document with the Project
            If clcProjectId <> "" Then
                ' Only one owner link is written, matching the folder the file was saved into.
                Dim clsDocumentProject As New document_project
                With clsDocumentProject
                    .document_project_id = Guid.NewGuid()
                    .document_id = clsDocument.document_id
                    .project_id = Guid.Parse(clcProjectId)
                    .ol_client_id = clsDocument.ol_client_id
                    .Insert_document_project()
                End With
            ElseIf clcContactId <> "" Then
                Dim clsDocumentContact As New document_contact
                With clsDocumentContact
                    .document_contact_id = Guid.NewGuid()
                    .document_id = clsDocument.document_id
                    .contact_id = Guid.Parse(clcContactId)
                    .ol_client_id = clsDocument.ol_client_id
                    .Insert_document_contact()
                End With
            End If

            'Assign the Drawing Document
            Dim drawingDocument As New drawing_document
            ' The drawing link is written in every case, whether the document went to a project or
            ' a contact. The grid is then rebound so the new file appears.
            drawingDocument.document_id = clsDocument.document_id
            drawingDocument.drawing_id = Me.ViewState("DrawingID")
            drawingDocument.drawing_document_id = Guid.NewGuid()
            drawingDocument.Insert_drawing_document()
            'Populate the Assigned Document Grid
            fp_fillAssignedDocuments()
        Catch ex As Exception

        End Try
    End Sub

End Class

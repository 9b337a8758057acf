Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Globalization
Imports System.Data
Imports System.IO

Public Class ProjectRFIDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load runs on every request. On the first load it works out the project and the RFI,
    ''' then either loads an existing RFI or creates a new one, and binds the status, contact and
    ''' document lists. On a postback it removes the display date format and runs the client-raised
    ''' action named in the form field given by postEventSourceID.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		' Session("ID") must equal the current SessionID. If it does not, the timeout message is
		' written and Response.End stops the request, so nothing below runs.
		If Session("ID") <> Session.SessionID Then
			: Me.MaintainScrollPositionOnPostBack = False
			gp_DisplaySessionTimeOutMessage()
			: Response.write(gs_SessionExpireMessageRoot)
			: Response.End()
		End If
        'adding mode ID to hidden value
		hdnAOMode.Value = Session("Mode")
		JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
		JS.RegisterHiddenField("hdnMode", gs_ProductMode)
		' All first-load and postback work sits in this one Try. An exception from any loader is
		' reported only by the generic alert in the Catch. Also, an exception rethrown by
		' fp_Update_Existing_Record ends in that alert.
		Try
			: AOCulture.gf_AddDateFormatInfo(Me)


			'------------------------------------------------------------------------------------------------
			'TO SET UP SECURITY ON THE  FIELDS
			'------------------------------------------------------------------------------------------------
			If Not IsPostBack Then
				'START - Get Security 
				If Session("RFISec") Is Nothing Then Session("RFISec") = Security.gf_getSecurity(Security.SecModules.RFIs)
				' The status list is filled before any record is created or loaded.
				' fp_Create_New_Record selects the item titled Open, and fpfilldata sets
				' SelectedValue from the stored status_id, so both need the items to be present.
				fp_fillStatus()

				'ASSIGN PROJECT
				If Session("RFISec")(0) = 0 Then
					' A zero in slot 0 of the cached RFI security array sets the contact-assign
					' flag to "false". Any other value sets it to "true". The array is read once
					' per session and reused from Session("RFISec").
					hdnAssignRFIContact.Value = "false"
				Else
					hdnAssignRFIContact.Value = "true"
				End If

				'ASSIGN DOCUMENTS
				If Session("RFISec")(1) = 0 Then
					' Slot 1 of the same array drives the document-assign flag in the same
					' zero/non-zero way.
					hdnAssignRFIDocuments.Value = "false"
				Else
					hdnAssignRFIDocuments.Value = "true"
				End If

				'This will set the secuirty access for the whole page
				If Session("RFISec")(7) = 0 And (Session("ActionMode") Is Nothing Or Session("ActionMode") = "") Then
					' Fields are locked only when slot 7 is zero and no ActionMode is pending. For
					' a new record, fp_Create_New_Record later in this request sets ActionMode to
					' "insert" and re-enables them through fp_enableCntrls.
					' fp_Update_Existing_Record clears ActionMode again.
					hdnEditRFI.Value = "true"
					lnkAssignProject.Enabled = False
					lnkbtnAssignDocs.Enabled = False
					txtCreateTime.Enabled = False
					txtCreatedDate.Enabled = False
					txtDescription.Enabled = False
					txtDateReceived.Enabled = False
					txtDueDate.Enabled = False
					txtDateReturned.Enabled = False
					lnkbtnAssignDocs.Enabled = False
				End If

				'Session("_currwindowLog") will help to identify which subwindow is open so that on close, the top window can be brought in focus
				Session("_currwindowLog") = "pnlRFI"

				' The project id is taken from the query string Project_ID first, then from
				' Session("pid"), else it is the empty string. ViewState keeps it for postback
				' handlers, which never re-read the query string. Appending "" turns a Nothing
				' into an empty string.
				If Request.QueryString("Project_ID") <> Nothing Then
					: ViewState("Project_ID") = Request.QueryString("Project_ID") & ""
				ElseIf (Session("pid") IsNot Nothing) Then
					: ViewState("Project_ID") = Session("pid") & ""
				Else
					: ViewState("Project_ID") = ""
				End If

				If ViewState("Project_ID") & "" <> "" Then
					: fp_getProjectdetails()
				End If

				' An RFI_ID in the query string means an existing RFI: its fields, the addable
				' contacts and the contact grid are loaded. Without an RFI_ID a new RFI is
				' inserted, with today's dates as defaults.
				If Request.QueryString("RFI_ID") <> Nothing Then
					: ViewState("RFI_ID") = Request.QueryString("RFI_ID")
					: fpfilldata()
					: fp_FillddlprojectContact()
					: fpFillgridContact()

					' Appending "" and comparing to Nothing is true only when new_pid holds text,
					' because VB treats Nothing as equal to the empty string.
					' fp_fillAssignedProject then shows that project and clears the key, so it
					' applies once.
					If Session("new_pid") & "" <> Nothing Then
						: fp_fillAssignedProject()
					End If
					: fp_fillAssignedDocuments()
				Else
					' Session("ClientDate") supplies the browser's date when present; otherwise
					' the server clock is used. The same fallback is repeated for the created,
					' received and due dates and for the time.
					If Not (Session("ClientDate") Is Nothing) Then
						: txtCreatedDate.Text = Session("ClientDate").Date
					Else
						txtCreatedDate.Text = Date.Now.Date
					End If

					If Not (Session("ClientDate") Is Nothing) Then
						: txtDateReceived.Text = Session("ClientDate").Date
					Else
						txtDateReceived.Text = Date.Now.Date
					End If
					If Not (Session("ClientDate") Is Nothing) Then
						txtDueDate.Text = Session("ClientDate").Date
					Else
						txtDueDate.Text = Date.Now.Date
					End If

					' The time is shown on a 12-hour clock with AM/PM. For example, a client time
					' of 14:05 becomes "02:05 PM". The insert that follows reads this text
					' together with the three dates set above, so they must be filled first.
					If Not (Session("ClientDate") Is Nothing) Then
						: txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
					Else
						txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
					End If

					: fp_Create_New_Record()
					: fpFillgridContact()
					: fpfilldata()
					: fpFillgridContact()


				End If

				: fp_FillddlprojectContact()
				: fp_fillAssignedDocuments()
				' After either branch, a non-empty project id makes the project box show
				' "number:name" from the project table. This replaces any text set earlier in the
				' request.
				If ViewState("Project_ID") & "" <> "" Then
					: fp_fillAssignedProject(ViewState("Project_ID"))

				End If

			End If
			'---------------------------------------------------------------------------------------
            : If Page.IsPostBack = True Then
                ' On postback the date boxes still hold display-formatted text. gf_RemoveFormat
                ' undoes that before any handler parses the dates, and Page_PreRender formats them
                ' again before rendering.
                AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtDateReceived, txtDateReturned, txtCreatedDate, txtDueDate)
            End If
            ' The form field named by postEventSourceID carries an action name posted by client
            ' script. Only the three assign names cause a save. The name itself is then passed on
            ' and registered as startup script, so, for example, "fp_AssignDocuments()" runs in
            ' the browser after the record is written.
            If (Page.IsPostBack = True AndAlso Not IsNothing(Request.Form(postEventSourceID))) Then
				Dim uniqueidin As Object = Request.Form(postEventSourceID).Trim
				If (uniqueidin = "fp_AssignProject()" Or uniqueidin = "fp_AssignContacts()" Or uniqueidin = "fp_AssignDocuments()") Then
					fp_Update_Existing_Record(uniqueidin)
				Else
					uniqueidin = ""
				End If
			End If

			'---------------------------------------------------------------------------------------
			If Page.IsPostBack = True AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

				'---------------------------------------------------------------------------------------
				' FLAVD button is postback_event_id
				'---------------------------------------------------------------------------------------
				If (Request.Form(postEventSourceID).Trim = "Attach_Document") Then
					: fp_AttachFiles()
				End If
				'---------------------------------------------------------------------------------------
			End If
			'---------------------------------------------------------------------------------------
		Catch ex As Exception

			Alert.Show("The RFI could not be loaded completely.")
		End Try
        : AOCulture.gf_AddDateFormatInfo(Me)
    End Sub
    '---------------------------------------------------------------------------------------
    Private Sub downLoadFile()
        ' The client stores the path of the file in hdnStoreDocPath. Any error from the download
        ' is ignored.
        Try
            Dim strDocPath As String = hdnStoreDocPath.Value
            Document.gf_DownloadFile(Me, strDocPath, "")
        Catch ex As Exception
        End Try
    End Sub
    '---------------------------------------------------------------------------------------
    Private Sub fp_fillAssignedProject()
        ' Shows the project from Session("new_pid") as "number:name", clears the key and reloads
        ' the RFI. fpfilldata runs last, so a stored clc_project_name_full that is not null
        ' replaces the text just set here.
        Dim sSql As String = _
          "SELECT project_name,project_number FROM project WHERE project_id='" & Session("new_pid") & "';"
        Dim oDt As DataTable = New DataTable()
        oDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)
        If (oDt.Rows.Count > 0) Then
            : txtclcprojectnamefull.Text = oDt.Rows(0)("project_number") & ":" & oDt.Rows(0)("project_name")
        End If
        ' The key is cleared before fpfilldata so that later loads in this session do not apply
        ' the same project again.
        Session("new_pid") = String.Empty
        fpfilldata()
    End Sub
    '---------------------------------------------------------------------------------------
	Private Sub fp_fillAssignedProject(ByVal pid As String)
		' Same lookup for an explicit project id, with single quotes doubled, but without
		' reloading the RFI fields. The "number:name" layout is what fp_Update_Existing_Record
		' later splits on the colon.
		Dim sSql As String = _
          "SELECT project_name,project_number FROM project WHERE project_id='" & Replace(pid, "'", "''") & "';"
		Dim oDt As DataTable = New DataTable()
		oDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)
		If (oDt.Rows.Count > 0) Then
			txtclcprojectnamefull.Text = oDt.Rows(0)("project_number") & ":" & oDt.Rows(0)("project_name")
		End If
	End Sub


	''' <summary>
	''' Reverses the lock that Page_Load applies when slot 7 is zero. It also asks the browser to
	''' run fp_RestoreNewState once the page has loaded.
	''' </summary>
	Public Sub fp_enableCntrls()
		: lnkAssignProject.Enabled = True
		: lnkbtnAssignDocs.Enabled = True
		: txtCreateTime.Enabled = True
		: txtCreatedDate.Enabled = True
		: txtDescription.Enabled = True
		: txtDateReceived.Enabled = True
		: txtDueDate.Enabled = True
		: txtDateReturned.Enabled = True
		: lnkbtnAssignDocs.Enabled = True
		: ScriptManager.RegisterStartupScript(Me, Me.GetType, "RestoreNew", "javascript:fp_RestoreNewState();", True)
	End Sub


	''' <summary>
	''' Creates an RFI in four inserts that share one new rfi_id: a calendar event, the rfi row
	''' pointing at that event's id, an rfi_project link and an rfi_contact link. It then sends the
	''' parent window to the RFI detail view. Any exception ends the method without a message.
	''' </summary>
	Private Sub fp_Create_New_Record()
		Try
			Dim sSql As String
			Dim sReturn As String

			Dim pid As String

			' Users whose slot 7 is zero may still fill in a record they are creating. ActionMode
			' becomes "insert" and the fields are re-enabled for this response.
			If Session("RFISec")(7) = 0 Then
				Session("ActionMode") = "insert"
				fp_enableCntrls()
			End If


			' Session("Recall") holds the id of the last RFI created in this session, set at the
			' end of this method. It is moved into ViewState and cleared, but the rfi row inserted
			' below always gets a fresh GUID.
			If (Session("Recall") <> Nothing) Then
				: ViewState("RFI_ID") = Session("Recall")
				Session("Recall") = Nothing
			End If
			' New RFIs start with the status whose text is "Open". The status_id posted with the
			' insert below comes from this selection.
			If (ddlRfiStatus.Items.Count > 0) Then
				ddlRfiStatus.Items.FindByText("Open").Selected = True
			End If
			' Appending "" and comparing to Nothing is true only for a non-empty id. Otherwise
			' Session("pid") is used.
			If ViewState("Project_ID") & "" <> Nothing Then
				: pid = ViewState("Project_ID")
			Else
				pid = Session("pid")
			End If

			Dim oRfi As New rfi
			Dim oEvent As New clsEvents
			Dim oRfi_project As New rfi_project
			Dim oRfi_contact As New rfi_contact

			' This one GUID ties together the event, rfi, rfi_project and rfi_contact rows created
			' below.
			oRfi.rfi_id = Guid.NewGuid
			Dim sClcProjectNumber = ""
			Dim sClcProjectName = ""

			' The project name and number stay empty when there is no project id or no matching
			' project row.
			If pid <> "" Then
				sSql = "SELECT project_name,project_number FROM project WHERE project_id='" & Replace(pid, "'", "''") & "' "
				Dim oDt As DataTable = New DataTable
				oDt = gf_GetDataTable2(Session("cnGlobal"), sSql)
				If (oDt.Rows.Count > 0) Then

					sClcProjectName = oDt.Rows(0)("project_name").ToString
					sClcProjectNumber = oDt.Rows(0)("project_number").ToString


				End If
			End If

			' The event is saved before the rfi row because the rfi row must carry the event's
			' event_id, which is read back right after.
			With oEvent
				If (Session("ClientDate") IsNot Nothing) Then
					: .EventDate = Session("ClientDate").Date
				Else
					.EventDate = Date.Now
				End If
				Date.TryParse(txtCreatedDate.Text, .EventDate)
				.create_date = txtCreatedDate.Text
				' Session("gs_user_id") must hold GUID text. Otherwise Guid.Parse throws here and
				' creation stops before anything is saved.
				.created_by_id = [Guid].Parse(Session("gs_user_id"))
				.modify_date = Date.Now
				' fp_Update_Existing_Record and fp_CreateRFIForDueDate set the same Event_Type_ID,
				' so the event keeps its type across later saves.
				.Event_Type_ID = [Guid].Parse("00000005-0000-0000-0000-000000000000")
				.EventDescription = "RFI:"
				.rfi_id = (oRfi.rfi_id)
				.EventType = "RFI"
				.ol_client_id = 1
				.EventAllDay = False
				If pid & "" <> "" Then
					.ProjectID = [Guid].Parse(pid)
				End If
				' GUIDevent_id is a key made here, so the event row can be found again right after
				' SaveRecord, when its event_id is not yet known to this code.
				.GUIDevent_id = Guid.NewGuid()
				.SaveRecord("", "")
			End With

			With oRfi
				'---------------------------------------------------------------------------------------
				' Use the guid to load the event id needed to push the rfi record. 
				'---------------------------------------------------------------------------------------
				sSql = "select event_id from event where GUIDevent_id = '" & oEvent.GUIDevent_id.ToString & "';"
				' The scalar result comes back as text and becomes rfi.event_id. The same value is
				' also kept in Session("event_ID") and later in ViewState("eventID"), which the
				' document grid and the attachment code read.
				sReturn = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session("cnGlobal"))
				'---------------------------------------------------------------------------------------
				.event_id = sReturn
				.ol_client_id = 1
				.create_date = txtCreatedDate.Text
				.user_id = [Guid].Parse(Session("gs_user_id"))
				.modify_date = Date.Now
				.created_by_id = [Guid].Parse(Session("gs_user_id"))
				.created_by = [Guid].Parse(Session("gs_user_id"))
				.modified_by_id = [Guid].Parse(Session("gs_user_id"))
				'----------------------------------------------------------------
				.clc_project_name = sClcProjectName
				.clc_project_number = sClcProjectNumber
				' The full project name is taken from the box as it stands now, before the box is
				' filled further down in this method.
				.clc_project_name_full = txtclcprojectnamefull.Text
				'----------------------------------------------------------------

				'Changes done to pivot is detatiled in a PDF uploded in the page , regarding parameters 
				'----------------------------------------------------------------
				.create_time = txtCreateTime.Text
				.modified_by = [Guid].Parse(Session("gs_user_id"))
				.clc_event_id_Selected = .event_id
				.clc_due_date = txtDueDate.Text
				.status_id = [Guid].Parse(ddlRfiStatus.SelectedItem.Value)
				Session("event_ID") = .event_id
				.Insert_rfi()
			End With

			'--------------------------------------------------------------------------------------
			oRfi_project.rfi_project_id = Guid.NewGuid()
			oRfi_project.rfi_id = oRfi.rfi_id
			oRfi_project.ol_client_id = 1
			If Not (ViewState("Project_ID").ToString() = "") Then
				oRfi_project.project_id = [Guid].Parse(pid)
				txtclcprojectnamefull.Text = sClcProjectNumber & " " & sClcProjectName
			Else
				ViewState("Project_ID") = ""
			End If


			oRfi_project.Insert_rfi_project()
			'--------------------------------------------------------------------------------------
			oRfi_contact.rfi_contact_id = Guid.NewGuid()
			oRfi_contact.rfi_id = oRfi.rfi_id
			'----------------------------------------------------------
			If Session("ContactId") <> Nothing Then
				oRfi_contact.contact_id = [Guid].Parse(Session("ContactId"))
			Else
				sSql = "SELECT contact_id FROM project WHERE project_id='" & Replace(pid, "'", "''") & "'"
				sReturn = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
				If sReturn <> "" Then
					oRfi_contact.contact_id = [Guid].Parse(sReturn)
				End If
			End If
			'----------------------------------------------------------

			oRfi_contact.ol_client_id = 1
			oRfi_contact.Insert_rfi_contact()
			'--------------------------------------------------------------------------------------
			ViewState("RFI_ID") = oRfi.rfi_id
			ViewState("eventID") = oRfi.event_id
			' LogPage defaults to "Project" when the query string has none.
			Dim LogPage As String = Request.QueryString("LogPage") & ""
			If LogPage = "" Then
				LogPage = "Project"
			End If
			' The value is URL-encoded and then escaped for JavaScript, so it fits both inside the
			' query string and inside the single-quoted script literal.
			LogPage = HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(LogPage))
			' The redirect URL carries the new rfi_id, so the detail view opens on the record just
			' created.
			ScriptManager.RegisterStartupScript(Me, Me.GetType, "keyp3", "parent.window.location='../Project/ProjectRFIDetailView.aspx?Page=" & LogPage & "&LogPage=" & LogPage & "&RFI_ID=" & oRfi.rfi_id.ToString & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=18'", True)
			' This value is picked up by the next call of this method in the session, which copies
			' it into ViewState before making a new id.
			Session("Recall") = ViewState("RFI_ID")
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Loads one rfi row, joined to rfi_project, into the form controls. The SQL computes the
	''' create-time text and the days until due. The method returns at once when no RFI id is known,
	''' and any error leaves the controls as they were.
	''' </summary>
	Private Sub fpfilldata()
		Try
			'------------------------------------------------------
			'DESCR: THIS IS THE MAIN ROUTINE TO DISPLAY THE RECORD
			'------------------------------------------------------

			If ((ViewState("RFI_ID") Is Nothing) Or (ViewState("RFI_ID") = "")) Then Exit Sub
			' When ViewState has no Project_ID key at all, the RFI is not read and only the
			' contact grid is rebound. An empty id still reads the RFI, just without the project
			' filter.
			If ViewState("Project_ID") IsNot Nothing Then
				' Style 100 ends with the time, so right(...,7) keeps it: a value ending in
				' "2:05PM" gives " 2:05PM". Days_Overdue is DATEDIFF from today to the due date
				' while date_returned is null. For example, a due date three days ahead gives 3,
				' and one two days past gives -2.
				Dim sSql = "SELECT R.*, right(convert(varchar,r.create_time,100),7) as createTime, " & _
							 "CASE WHEN date_returned IS NULL THEN DATEDIFF(day, GETDATE(), clc_due_date) ELSE NULL END AS 'Days_Overdue' " & _
							 "FROM rfi R LEFT JOIN rfi_project RP " & _
							 "ON R.rfi_id = RP.rfi_id " & _
							 "WHERE "
				' Each optional filter ends in AND, so the client and RFI conditions that always
				' follow complete the WHERE clause.
				If ViewState("Project_ID") & "" <> "" Then
					sSql += " RP.project_id='" & ViewState("Project_ID").ToString().Replace("'", "''") & "' AND"
				End If
				sSql += " R.ol_client_id = '" & Session("gs_ol_client") & "'"
				sSql += " AND R.rfi_id='" & Replace(ViewState("RFI_ID"), "'", "''") & "';"

				Dim oDt As DataTable = New DataTable
				oDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)

				' Rows(0) needs the query to have found the RFI. With an empty result this throws,
				' and the Catch leaves every control unchanged.
				If (oDt.Rows(0)("create_date") IsNot DBNull.Value) Then : txtCreatedDate.Text = oDt.Rows(0)("create_date") : End If
				If (oDt.Rows(0)("createTime") IsNot DBNull.Value) Then : txtCreateTime.Text = oDt.Rows(0)("createTime") : End If
				If (oDt.Rows(0)("clc_project_name_full") IsNot DBNull.Value) Then : txtclcprojectnamefull.Text = oDt.Rows(0)("clc_project_name_full") : End If
				If (oDt.Rows(0)("description") IsNot DBNull.Value) Then : txtDescription.Text = oDt.Rows(0)("description") : End If
				If (oDt.Rows(0)("date_received") IsNot DBNull.Value) Then : txtDateReceived.Text = oDt.Rows(0)("date_received") : End If
				If (oDt.Rows(0)("date_returned") IsNot DBNull.Value) Then : txtDateReturned.Text = oDt.Rows(0)("date_returned").ToString() : End If 'datereturned
				If (oDt.Rows(0)("clc_due_date") IsNot DBNull.Value) Then : txtDueDate.Text = oDt.Rows(0)("clc_due_date") : End If
				If (oDt.Rows(0)("rfi_number") IsNot DBNull.Value) Then : txtRfiNumber.Text = oDt.Rows(0)("rfi_number") : End If
				If (oDt.Rows(0)("status_id") IsNot DBNull.Value) Then : ddlRfiStatus.SelectedValue = oDt.Rows(0)("status_id").ToString : End If
				If (oDt.Rows(0)("notes") IsNot DBNull.Value) Then : txtNotes.Text = oDt.Rows(0)("notes") : End If
				' event_id is stored in both Session and ViewState("eventID").
				' fp_fillAssignedDocuments, fp_Update_Existing_Record and fp_AttachFiles read the
				' ViewState copy.
				Session("event_ID") = oDt.Rows(0)("event_id")
				ViewState("eventID") = oDt.Rows(0)("event_id")
				If (oDt.Rows(0)("Days_Overdue") IsNot DBNull.Value) Then : txtOverDue.Text = oDt.Rows(0)("Days_Overdue") : End If

			Else
				fpFillgridContact()
			End If
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Saves the form, then closes the popup's parent window and asks its opener to refresh its RFI
	''' list. The refresh call is wrapped in a script try, so a missing opener does not block the
	''' close.
	''' </summary>
	Protected Sub donBtn_Click(sender As Object, e As EventArgs) Handles donBtn.Click
		fp_Update_Existing_Record()
		'Since then update is via ajax, the window gets closed directly without updating the modal popup value
		'Since window gets closed on click of done button , the focus doesnt get redirected to the parent window, it was getting redirected to the main 
		'window which contains the child window. when clicked on done. 
		Session("_currwindowLog") = "pnlRFI"

		ScriptManager.RegisterStartupScript(Me, Me.GetType, "closeme", "parent.window.close();try{parent.window.opener.window.refreshPage('RFI');}catch(e){}", True)
    End Sub
    '---------------------------------------------------------------------------------------
    Private Sub fp_Update_Existing_Record(Optional ByVal procName as string ="")
		
		Try
			Dim oRfi As New rfi
			Dim oEvent As New clsEvents
			Dim oRfiProject As New rfi_project

			' The event date follows the due date here, not the created date used when the event
			' was first saved. SaveRecord is given ViewState("eventID"), as set by fpfilldata or
			' fp_Create_New_Record.
			With oEvent

				' If Date is not blank, assign it!
				If txtDueDate.Text.Trim <> "" Then
					If (Not Session("ClientDate") Is Nothing) Then
						: .EventDate = Session("ClientDate").Date
					Else
						.EventDate = Date.Now
					End If
					Date.TryParse(txtDueDate.Text, .EventDate)
				End If

				.EventAllDay = False
				' Description
				If (txtDescription.Text <> "") Then .EventDescription = txtDescription.Text
				' Type was missing which caused it to override RFI event with type Schedule.
				.Event_Type_ID = [Guid].Parse("00000005-0000-0000-0000-000000000000")
				' Project assignment
				If ViewState("Project_ID") & "" <> "" Then .ProjectID = [Guid].Parse(ViewState("Project_ID"))
				' Save record
				.SaveRecord(ViewState("eventID"), "")

			End With

			With oRfi
				'--------------------------------------------------------------
				.rfi_number = txtRfiNumber.Text
				.notes = txtNotes.Text
				'--------------------------------------------------------------
				.status_id = [Guid].Parse(ddlRfiStatus.SelectedItem.Value)
				'--------------------------------------------------------------
				.ol_client_id = 1
				'--------------------------------------------------------------
				If (txtCreateTime.Text <> "") Then
					: AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txtCreatedDate)
					' The created-date box is put back into display format just before this call
					' and stripped again just after. gf_getCompleteDate receives the column,
					' table, key column, this RFI's id and the trimmed date text.
					If txtCreatedDate.Text <> "" Then
						: .create_date = Project.gf_getCompleteDate("create_date", "rfi", "rfi_id", ViewState("RFI_ID").ToString, txtCreatedDate.Text.Trim)
					End If
					.create_time = IsDate(txtCreateTime.Text)
					: AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtCreatedDate)
				End If
				'--------------------------------------------------------------
				.user_id = [Guid].Parse(Session("gs_user_id"))
				.modify_date = Date.Now
				.modified_by_id = [Guid].Parse(Session("gs_user_id"))
				'--------------------------------------------------------------
				If Session("pnum") <> Nothing AndAlso Session("pname") <> Nothing Then
					: .clc_project_name = Session("pname")
					: .clc_project_number = Session("pnum")

				ElseIf txtclcprojectnamefull.Text.Trim <> "" Then
					' Without pname and pnum in Session, the box text is split on ":". For
					' example, "P-12:Main Hall" gives the number "P-12" and the name "Main Hall".
					Dim pNameSplitted() As String
					pNameSplitted = txtclcprojectnamefull.Text.Split(":")

					: .clc_project_name = pNameSplitted(1)
					: .clc_project_number = pNameSplitted(0)
				End If

				If .clc_project_number IsNot Nothing Then
					' Numbers longer than 50 characters are cut to 47 and given "...", which is
					' exactly 50. For example, a 60-character number keeps its first 47
					' characters.
					If .clc_project_number.Length > 50 Then
						.clc_project_number = .clc_project_number.Remove(47) & "..."
					End If

					' The full name is stored only when a project number was found and the box is
					' not blank.
					If txtclcprojectnamefull.Text.Trim <> "" Then
						: .clc_project_name_full = txtclcprojectnamefull.Text
					End If
				End If
				'--------------------------------------------------------------
				'Changes done to pivot is detatiled in a PDF uploded in the page , regarding parameters 
				'--------------------------------------------------------------
				If (txtCreateTime.Text <> "") Then
					: .create_time = txtCreateTime.Text
				End If
				'--------------------------------------------------------------

				'--------------------------------------------------------------
				If txtDateReturned.Text <> "" Then
					' A filled returned date is parsed from the box. An empty box sets
					' date_returned to Nothing, which the status step below turns into Open.
					If Not (Session("ClientDate") Is Nothing) Then
						: .date_returned = Session("ClientDate").Date
					Else
						: .date_returned = Date.Now
					End If
					Date.TryParse(txtDateReturned.Text, .date_returned)
				Else
					.date_returned = Nothing
				End If
				'--------------------------------------------------------------
				If txtDateReceived.Text <> "" Then
					If Not (Session("ClientDate") Is Nothing) Then
						: .date_received = Session("ClientDate").Date
					Else
						: .date_received = Date.Now
					End If
					Date.TryParse(txtDateReceived.Text, .date_received)
				End If
				'--------------------------------------------------------------
				.description = txtDescription.Text
				.modified_by = [Guid].Parse(Session("gs_user_id"))
				.clc_event_id_Selected = .event_id

				' The due date is read the same way as the returned and received dates. An empty
				' box leaves clc_due_date unset.
				If txtDueDate.Text <> "" Then
					If Not (Session("ClientDate") Is Nothing) Then
						: .clc_due_date = Session("ClientDate").Date
					Else
						: .clc_due_date = Date.Now
					End If
					Date.TryParse(txtDueDate.Text, .clc_due_date)
				End If
				'--------------------------------------------------------------
				If .date_returned.HasValue Then
					If ddlRfiStatus.Items.FindByText("Closed") IsNot Nothing Then .status_id = [Guid].Parse(ddlRfiStatus.Items.FindByText("Closed").Value)
				Else
					If ddlRfiStatus.Items.FindByText("Open") IsNot Nothing Then .status_id = [Guid].Parse(ddlRfiStatus.Items.FindByText("Open").Value)
				End If
				' ViewState("RFI_ID") must hold the GUID of the row being edited. On a new page it
				' is the id just created by fp_Create_New_Record.
				.Update_rfi([Guid].Parse(ViewState("RFI_ID").ToString()))
			End With
			'--------------------------------------------------------------
			Session("ActionMode") = Nothing
			If procName <> "" Then
				' procName is one of the three assign action names accepted in Page_Load.
				' Registering it makes the browser call that function after the save.
				ScriptManager.RegisterStartupScript(Me, Me.GetType, "callProcedures", procName, True)
			End If
		Catch ex As Exception
			' The exception is rethrown unchanged, so the caller decides how to report it.
			Throw
		End Try
	End Sub
	'--------------------------------------------------------------
	Private Sub fp_FillddlprojectContact()
		' Page_Load sets both Project_ID and RFI_ID in ViewState before this runs, and postback
		' handlers rely on them persisting there.
		Dim projectID As String = ViewState("Project_ID").ToString().Replace("'", "''")
		Dim sSql As String
		'
		'Modified above to be included in Project Contact Screen
		'
		sSql = "SELECT ContactID,max(Contact_Name) as Contact_Name  from( " & _
			  "SELECT c.contact_id AS ContactID," & _
			  "CASE WHEN pc.contact_role IS NOT NULL " & _
			  "THEN c.contact_name + ', ' + pc.contact_role " & _
			  "ELSE c.contact_name END " & _
			  "AS Contact_Name " & _
			  "FROM project_contact pc " & _
			  "LEFT JOIN contact c " & _
			  "ON pc.contact_id = c.contact_id " & _
			  "WHERE pc.ol_client_id = '" & Session("gs_ol_client") & "'" &
			  "AND pc.is_active = 1 AND "

		' Appending a space and comparing to a single space is true only for a non-empty id. With
		' no project the filter is dropped, and contacts from every project of the client are
		' offered.
		If (projectID + " " <> " ") Then
			sSql += "pc.project_id = '" & projectID & "' AND "
		End If

		sSql += "pc.contact_id NOT IN ( " & _
			  "SELECT dc.contact_id " & _
			  "FROM rfi_contact dc " & _
			  "WHERE dc.rfi_id = '" & ViewState("RFI_ID").ToString().Replace("'", "''") & "' AND dc.contact_id IS NOT NULL ) " & _
			  "UNION ALL " & _
			  "SELECT c.contact_id AS ContactID, " & _
			  "CASE WHEN pm.member_role IS NOT NULL " & _
			  "THEN c.contact_name + ', ' + pm.member_role " & _
			  "ELSE c.contact_name END " & _
			  "AS Contact_Name " & _
			  "FROM project_member pm " & _
			  "LEFT JOIN contact c " & _
			  "ON pm.user_id = c.user_id " & _
			  "WHERE pm.ol_client_id = '" & Session("gs_ol_client") & _
			  "' AND pm.flag_active = 1  AND "
		If (projectID + " " <> " ") Then
			sSql += "pm.project_id = '" & projectID & "' AND "
		End If
		sSql += "pm.user_id NOT IN ( " & _
			  "SELECT dc.contact_id " & _
			  "FROM rfi_contact dc " & _
			  "WHERE dc.rfi_id = '" & ViewState("RFI_ID").ToString().Replace("'", "''") & "' AND " & _
			  " dc.contact_id IS NOT NULL ) " & _
			  ")AS _Table GROUP BY contactID "

		ViewState("_SQLContacts") = sSql

		Dim oDt As DataTable = New DataTable
		oDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)
		' A blank first row gives the dropdown an empty choice. Column 0 is ContactID and column 1
		' is Contact_Name, in SELECT order. btnAddAllContact_Click skips items with empty text, so
		' this row is never inserted.
		Dim oRow As DataRow = oDt.NewRow()
		oRow(1) = ""
		oRow(0) = Guid.Empty
		oDt.Rows.InsertAt(oRow, 0)
		With ddlprojectContact
			.DataSource = oDt
			.DataTextField = "Contact_Name"
			.DataValueField = "ContactID"
			.DataBind()
		End With

		oDt.Dispose()
	End Sub
	'--------------------------------------------------------------
	Protected Sub btnAddContact_Click(sender As Object, e As EventArgs) Handles btnAddContact.Click
		Dim oRfiContact As New rfi_contact
		Dim sSql As String
		Dim oDt As DataTable = New DataTable
		sSql = "SELECT COUNT(r.rfi_id) FROM rfi_contact r WHERE r.ol_client_id = '" & Session("gs_ol_client") & "'" & _
		"AND r.rfi_id = '" & ViewState("RFI_ID").ToString.Replace("'", "''") & "' AND r.contact_id = '" & hdn_contact.Value.Replace("'", "''") & "';"
		' The insert happens only when the count is 0, so posting the same contact again adds
		' nothing.
		Dim rowCount As Integer = CType(gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session("cnGlobal")), Integer)

		If (rowCount = 0) Then
			oRfiContact.rfi_contact_id = Guid.NewGuid
			oRfiContact.rfi_id = [Guid].Parse(ViewState("RFI_ID").ToString)
			oRfiContact.contact_id = [Guid].Parse(hdn_contact.Value)
			oRfiContact.ol_client_id = 1
			oRfiContact.Insert_rfi_contact()

			'Refresh screen
			fpFillgridContact()
			fp_FillddlprojectContact()
		End If
    End Sub
    '-----------------------------------------------------------
    Private Sub fpFillgridContact()
        Dim sSql As String
        Dim oDtContact As DataTable
        sSql = "SELECT rc.rfi_contact_id, rc.contact_id, c.contact_name, c.company_name FROM rfi_contact rc INNER JOIN contact c ON rc.contact_id = c.contact_id WHERE rc.rfi_id = '" & ViewState("RFI_ID").ToString().Replace("'", "''") & "' ORDER BY Contact_Name ASC ;"

		oDtContact = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)
		gridContact.DataSource = oDtContact
		gridContact.DataBind()
		oDtContact.Dispose()
	End Sub

	'--------------------------------------------------------------------------------------------------------------
	Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridContact.DeleteCommand
		Try
			Dim oRfi_contact As Guid = [Guid].Parse(e.Item.Cells(0).Text)
			Dim TBcontact As New rfi_contact

			TBcontact.Delete_rfi_contact(oRfi_contact, [Guid].Parse(ViewState("RFI_ID").ToString()))
			fpFillgridContact()
			fp_FillddlprojectContact()
		Catch ex As Exception
		End Try
	End Sub
	'-----------------------------------------------------------------
	Private Sub btnAddAllContact_Click(sender As Object, e As EventArgs) Handles btnAddAllContact.Click
		Dim oRfiContact As New rfi_contact
		For i As Integer = 0 To ddlprojectContact.Items.Count - 1
			If (ddlprojectContact.Items(i).Text.ToString() <> "") Then
				Dim countStr = "SELECT COUNT(r.rfi_id) FROM rfi_contact r WHERE r.ol_client_id = '" & Session("gs_ol_client").ToString() & "'" & _
								 "AND r.rfi_id = '" & ViewState("RFI_ID").ToString().Replace("'", "''") & "' AND r.contact_id = '" & ddlprojectContact.Items(i).Value.ToString() & "';"

				Dim rowCount As Integer = CType(gf_ExecuteQueryScalar(countStr, HttpContext.Current.Session("cnGlobal")), Integer)

				If (rowCount = 0) Then
					oRfiContact.rfi_contact_id = Guid.NewGuid
					oRfiContact.rfi_id = [Guid].Parse(ViewState("RFI_ID").ToString)
					oRfiContact.contact_id = [Guid].Parse(ddlprojectContact.Items(i).Value)
					oRfiContact.ol_client_id = 1
					oRfiContact.Insert_rfi_contact()
				End If
			End If

		Next
		fpFillgridContact()
		fp_FillddlprojectContact()
    End Sub
    '-----------------------------------------------------------------
    Protected Sub lnkAssignProject_Click(sender As Object, e As EventArgs) Handles lnkAssignProject.Click
		donBtn_Click(Nothing, Nothing)
    End Sub
    '-----------------------------------------------------------------
    Protected Sub lnkViewProject_Click(sender As Object, e As EventArgs) Handles lnkViewProject.Click
		If (ViewState("Project_ID").ToString() <> "") Then
			Dim url As String = "window.parent.close(); window.parent.opener.parent.parent.location = '../Project/ProjectDetailView.aspx?"
			url += "pid=" + HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(ViewState("Project_ID").ToString())) + "&Page=Project';"
			ScriptManager.RegisterStartupScript(Me, Me.GetType, "cls", url, True)
		End If
    End Sub
    '-----------------------------------------------------------------
    Protected Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridContact.ItemDataBound
		If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then

			If Session("RFISec")(5) = 0 Then
				CType(e.Item.FindControl("lnkDelete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:ShowSecurityMessage('Delete RFI Contacts','RFIs');return false;")
			Else
				CType(e.Item.FindControl("lnkDelete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
			End If
		End If
	End Sub

    '--------------------------------------------------------------------------------------------------------------
    Private Sub fp_CreateRFIForDueDate()
		Try
			' The event is looked up on the event table by rfi_id. Its id is held in
			' ViewState("sEventID") for both the save and the rfi update below.
			ViewState("sEventID") = gf_ExecuteQueryScalar("select event_id  from event where rfi_id='" & ViewState("RFI_ID").ToString.Replace("'", "''") & "' ", clsEvents.Connection())
			Dim pid As String
			If ViewState("Project_ID") & "" <> Nothing Then
				: pid = ViewState("Project_ID")
			Else
				pid = Session("pid")
			End If
			Dim oRfi As New rfi
			Dim oEvent As New clsEvents
			Dim oRfi_project As New rfi_project
			Dim oRfi_contact As New rfi_contact
			oRfi.rfi_id = [Guid].Parse(ViewState("RFI_ID"))
			'--------------------------------------------------------------------------------
			'CREATE EVENT FIRST
			'--------------------------------------------------------------------------------
			With oEvent
				If (Session("ClientDate") IsNot Nothing) Then
					: .EventDate = Session("ClientDate").Date
				Else
					.EventDate = Date.Now
				End If
				' As in fp_Update_Existing_Record, the event date follows the due date.
				Date.TryParse(txtDueDate.Text, .EventDate)
				.create_date = txtCreatedDate.Text
				.Event_Type_ID = [Guid].Parse("00000005-0000-0000-0000-000000000000")
				.EventDescription = "RFI:"
				.rfi_id = [Guid].Parse(ViewState("RFI_ID"))
				'------------------
				.Event_Title = "RFI:"
				'------------------
				.EventType = "RFI"
				.ol_client_id = 1
				.EventAllDay = False
				.SaveRecord(ViewState("sEventID").ToString, "")
			End With
			'--------------------------------------------------------------------------------
			'--------------------------------------------------------------------------------
			'LINK EVENT TO RFI
			'--------------------------------------------------------------------------------
			With oRfi
				.rfi_id = [Guid].Parse(ViewState("RFI_ID"))
				.event_id = ViewState("sEventID").ToString
				.ol_client_id = 1
				.create_date = txtCreatedDate.Text
				.user_id = [Guid].Parse(Session("gs_user_id"))
				.modify_date = Date.Now
				.created_by_id = [Guid].Parse(Session("gs_user_id"))
				.created_by = [Guid].Parse(Session("gs_user_id"))
				.modified_by_id = [Guid].Parse(Session("gs_user_id"))
				'----------------------------------------------------------------
				.clc_project_name = Session("pname")
				.clc_project_number = Session("pnum")
				'----------------------------------------------------------------
				'Changes done to pivot is detatiled in a PDF uploded in the page , regarding parameters 
				'----------------------------------------------------------------
				.create_time = txtCreateTime.Text
				.modified_by = [Guid].Parse(Session("gs_user_id"))
				.clc_event_id_Selected = .event_id
				.clc_due_date = txtDueDate.Text
				Session("event_ID") = .event_id
				.Update_rfi([Guid].Parse(ViewState("RFI_ID").ToString))
			End With
			'--------------------------------------------------------------------------------
			ScriptManager.RegisterStartupScript(Me, Me.GetType, "Todo", "parent.window.close(); parent.opener.parent.window.location = '../cal/CalendarDetailView.aspx?ViewsName=RFI&pEventID=" & oRfi.event_id.ToString & "&SelectedTab=EventDetails&Page=Calendar'", True)

		Catch ex As Exception
		End Try
	End Sub
	Protected Sub lnkDueDate_Click(sender As Object, e As EventArgs) Handles lnkDueDate.Click
		fp_CreateRFIForDueDate()
	End Sub
	''' <summary>
	''' Reapplies the display date format after all handlers have run. This matches the removal done
	''' at the start of each postback in Page_Load.
	''' </summary>
	Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
		AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txtCreatedDate, txtDateReceived, txtDateReturned, txtDueDate)
	End Sub
	'--------------------------------------------------------------------------------------------------
	Private Sub fp_getProjectdetails()
	End Sub
	'-----------------------------------------------------------------------------------------------
	Private Sub fp_fillAssignedDocuments()
		Dim sSql As String = ""
		' Documents are found through event_document on the RFI's event id and limited to active
		' documents that are not folders. When no icon is stored, the file-type icon falls back to
		' a close image.
		If (ViewState("RFI_ID") IsNot Nothing) Then
			sSql = "SELECT   ed.event_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
			sSql += "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
			sSql += "FROM document d "
			sSql += "LEFT JOIN document_project b ON  d.document_id = b.document_id "
			sSql += "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
			sSql += "LEFT JOIN event_document ed  ON  d.document_id= ed.document_id "
			sSql += "WHERE  ed.event_id = '" & ViewState("eventID") & "' "
			sSql += "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"
			Dim oDt As DataTable = New DataTable
			oDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)
			' The grid is bound whenever a table comes back, so an empty result clears the grid.
			If oDt IsNot Nothing Or oDt.Rows.Count > 0 Then
				gridDocs.DataSource = oDt
				gridDocs.DataBind()
			End If
		End If
	End Sub
	'------------------------------------------------------------------------------------------------
	Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
		' Cell 1 of the row is parsed as the event_document id. That link is deleted and the grid
		' is rebound. Errors are ignored.
		Try
			Dim oEvent_document As Guid = [Guid].Parse(e.Item.Cells(1).Text)
			Dim TBdocument As New event_document
			TBdocument.Delete_event_document(oEvent_document)
			fp_fillAssignedDocuments()
		Catch ex As Exception
		End Try
	End Sub
	'----------------------------------------------------------------
	Private Sub gridDocs_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridDocs.ItemDataBound
		' Cell 0 is used as the document id, cell 2 as its path and cell 7 as its file type. EMAIL
		' rows open the email info page, and all others open the document info view with the path
		' URL-encoded. Slot 6 controls delete the same way slot 5 does for contacts.
		If (e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header) Then
			Dim DocumentID As String = e.Item.Cells(0).Text
			Dim DocumentURL As String = e.Item.Cells(2).Text
			If (e.Item.Cells(7).Text.ToUpper = "EMAIL") Then
				CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "parent.window.location='../DocumentManagement/EmailInfo.aspx?Id=" & DocumentID & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & Session("CancelTo") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5';")
			Else
				CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "parent.window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & DocumentID & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & Session("CancelTo") & "&docPath=" & HttpUtility.UrlEncode(DocumentURL) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
			End If

			If Session("RFISec")(6) = 0 Then
				CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:ShowSecurityMessage('Delete RFI Documents','RFIs');return false;")
			Else
				CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
			End If

		End If
	End Sub
	'---------------------------------------------------------------
	Private Sub fp_fillStatus()
		' Fills the status list from the value_lists_values rows of one list, sorted by
		' description, with a blank item added first. fp_Update_Existing_Record looks up the texts
		' "Open" and "Closed" in this list. Errors are ignored.
		Try
			Dim stSQL As String = ""
			Dim oDt As DataTable = New DataTable
			stSQL = ""
			stSQL = "SELECT DISTINCT vl_values_id,description "
			stSQL = stSQL & "FROM value_lists_values "
			stSQL = stSQL & "WHERE vl_id='27' order by description;"

			oDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), stSQL)

			ddlRfiStatus.Items.Add("")
			ddlRfiStatus.DataSource = oDt
			ddlRfiStatus.DataTextField = "description"
			ddlRfiStatus.DataValueField = "vl_values_id"
			ddlRfiStatus.DataBind()

			oDt.Dispose()
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' A status change fills the returned date with today's date (the client date when known),
	''' unless the client set hdnClearReturnDate to exactly "True". fp_Update_Existing_Record sets
	''' Closed whenever a returned date exists, so such a change saves as Closed.
	''' </summary>
	Protected Sub ddlRfiStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlRfiStatus.SelectedIndexChanged
		If Not (ddlRfiStatus.SelectedValue Is Nothing) Then
			If (hdnClearReturnDate.Value <> "True") Then

				If Not (Session("ClientDate") Is Nothing) Then
					: txtDateReturned.Text = Session("ClientDate").Date
				Else
					txtDateReturned.Text = Date.Now.Date
				End If
			End If
		End If
	End Sub

    ''' <summary>
    ''' Saves the uploaded file under the project's Attached Docs folder, or else the contact's,
    ''' creating the folder when needed. It inserts a document row, links it to the project or
    ''' contact and to the RFI's event, then rebinds the document grid.
    ''' </summary>
    Private Sub fp_AttachFiles()

        Dim strDocPath As String

        'Setting Document Path Based On the Attached File is Added From Contact or Project
        If (Not String.IsNullOrEmpty(Session("pid"))) Then
            'Add to Project
            strDocPath = Document.get_DocumentPath(Session("pid"), DocumentType.Project) & "Attached Docs/"
        ElseIf (Not String.IsNullOrEmpty(Session("ContactId"))) Then
            'Add to Contact
            strDocPath = Document.get_DocumentPath(Session("ContactId"), DocumentType.Contact) & Session("ContactId") & "/Attached Docs/"
        End If

        ' Forward slashes become backslashes, so the folder test and the saved paths use one
        ' separator.
        strDocPath = strDocPath.Replace("/", "\")

        If System.IO.Directory.Exists(strDocPath) = False Then
            : System.IO.Directory.CreateDirectory(strDocPath)
        End If

        Dim myDirInfo As DirectoryInfo = New DirectoryInfo(strDocPath)

        ' Permission errors are ignored, so the upload goes ahead.
        Try
            : gp_ApplyFolderPermission(myDirInfo)
        Catch exc As Exception

        End Try


        ' The method stops with an alert only when no file arrived and the file name is empty.
        If Not fileUploaddocument.HasFile _
            AndAlso fileUploaddocument.FileName.ToString = "" Then
            : Alert.Show("Please select a file.")
            Exit Sub
        End If

        fileUploaddocument.SaveAs(strDocPath & fileUploaddocument.FileName)
        fileUploaddocument.PostedFile.InputStream.Dispose()
        gp_ApplyFolderFilePermission(strDocPath & fileUploaddocument.FileName)

        Try
            Dim strProjectID As String = ""
            Dim strContactID As String = ""

            ' As in the path choice above, the project takes precedence over the contact when both
            ' are set.
            If Session("pid") <> Nothing Then
                strProjectID = Session("pid")
            ElseIf Session("ContactId") <> Nothing Then
                strContactID = Session("ContactId")
            End If

            'Insert Document
            Dim oDocument As New Document
            With oDocument

                'Generate Random Document Id and Assign to Document Object
                .document_id = Guid.NewGuid

                'Assign File Name from File Uploader to Document Name
                .file_name = fileUploaddocument.FileName.ToString

                'Document's Created Date
                .create_date = Date.Now

                'Document Last Modification Date
                Try
                    ' The modify date comes from the saved file's last write time, converted by
                    ' gf_ConvertToSystemDate. It falls back to now if that fails.
                    .modify_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(strDocPath & fileUploaddocument.FileName))
                Catch exx As Exception
                    .modify_date = Date.Now
                End Try
                'Document's Title
                .title = fileUploaddocument.FileName.ToString

                ' Document's Date
                Try
                    .document_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(strDocPath & fileUploaddocument.FileName))
                Catch exx As Exception
                    .document_date = Date.Now
                End Try
                Dim strDocPathReturn As String = strDocPath & fileUploaddocument.FileName
                'Setting Project ID based on Selection
                If Not String.IsNullOrEmpty(strProjectID) Then
                    .clc_project_id = [Guid].Parse(strProjectID)
                    .clc_project_number = Session("pnum")
                    .clc_project_name = Session("pname")
                End If

                'Setting Other Parameters
                .ol_client_id = 1
                .last_viewed_by_id = [Guid].Parse(Session("gs_user_id"))
                .last_viewed_date = Date.Now
                .created_by_id = [Guid].Parse(Session("gs_user_id"))
                .modified_by_id = [Guid].Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = strDocPathReturn.Replace("/", "\")
                .file_name = fileUploaddocument.FileName.ToString
                .file_unc_path = strDocPathReturn.Replace("/", "\")
                .is_link = 0

                'Getting Document Type based Upon Extension
                Dim strDocType As String
                ' FileInfo is built from the bare file name only to read its extension, with the
                ' dot trimmed. For example, "plan.pdf" gives "pdf".
                Dim fi As FileInfo = New FileInfo(.file_name)
                strDocType = pref_document_type.gf_GetDocType(fi.Extension.TrimStart("."c), False)

                '-----------------------------------------------------------------------
                If strDocType <> "" Then
                    .clc_file_type_id = [Guid].Parse(strDocType)
                    Dim styp As String = "SELECT ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    Dim oDocTypeDt As DataTable = New DataTable
                    Dim cn As SqlConnection = HttpContext.Current.Session("cnGlobal")
                    oDocTypeDt = gf_GetDataTable2(cn, styp)
                    If (oDocTypeDt IsNot Nothing) Then
                        .clc_file_type = oDocTypeDt.Rows(0)("ext_type")
                        .clc_file_type_icon = oDocTypeDt.Rows(0)("clc_image_scaled")
                    End If
                Else
                    .clc_file_type_id = [Guid].Parse("00000000-0000-0000-0000-000000000000")
                End If

                '---------------------------------------------------------------------------------------

                'Setting File Extension
                .clc_file_ext = System.IO.Path.GetExtension(strDocPath & fileUploaddocument.FileName)

                .is_folder = 0

                'Insert Document
                .Insert_document()

            End With

            'Linking Document to Project/Contact
            If Not String.IsNullOrEmpty(strProjectID) Then

                ' The link row copies the document's client id, so both rows carry the same
                ' ol_client_id.
                Dim oDocument_project As New document_project
                With oDocument_project
                    .document_project_id = Guid.NewGuid
                    .document_id = oDocument.document_id
                    .project_id = [Guid].Parse(strProjectID)
                    .ol_client_id = oDocument.ol_client_id
                    .Insert_document_project()
                End With

            ElseIf Not String.IsNullOrEmpty(strContactID) Then

                Dim oDocument_contact As New document_contact
                With oDocument_contact
                    .document_contact_id = Guid.NewGuid
                    .document_id = oDocument.document_id
                    .contact_id = [Guid].Parse(strContactID)
                    .ol_client_id = oDocument.ol_client_id
                    .Insert_document_contact()
                End With


            End If

            'Linking Document to Event
            Dim levent_document As New event_document
            ' event_id is an Int64 parsed from ViewState("eventID"), which fpfilldata or
            ' fp_Create_New_Record must have set. If it is missing, the parse throws, and the
            ' Catch skips both the event link and the grid refresh.
            With levent_document
                .document_id = oDocument.document_id
                .event_id = Int64.Parse(ViewState("eventID"))
                .event_document_id = Guid.NewGuid
                .Insert_event_document()
            End With
            fp_fillAssignedDocuments()
        Catch ex As Exception
        End Try
    End Sub

End Class

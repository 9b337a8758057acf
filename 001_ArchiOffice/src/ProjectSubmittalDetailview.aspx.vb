Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture
Imports System.IO

Partial Public Class ProjectSubmittalDetailview
    Inherits System.Web.UI.Page
    Public index As Integer
    Public dtDocs As DataTable = Nothing
    Private mb_UpdateFailed As Boolean

    Private Shared Function fp_SqlSafe(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs the first-load setup once per page open and handles the postback-driven saves and
    ''' uploads; the order of the fill calls matters because later steps read ViewState values that
    ''' earlier steps set.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session guard compares the stored ID with the current SessionID; on a mismatch the
        ' page writes the expiry message and Response.End stops the request, so nothing below runs
        ' for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            'Session Expires - Display Error Message on Page
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        hdnAOMode.Value = Session("Mode") ''''for connecting to right database

        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            If (IsPostBack = False) Then
                ' Opening the page from anywhere but the project pages clears the cached project
                ' id, number and name; fp_AttachFiles and fp_Update_Existing_Record read these
                ' session values, so a stale project from an earlier page cannot leak into this
                ' submittal.
                If Request.QueryString("Page") <> "Project" And Request.QueryString("LogPage") <> "Project" Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If
                ' Session("Submittal") holds a string of "0"/"1" flags, one per position; the
                ' checks below and the grid ItemDataBound handlers read it by position (2 status
                ' change, 4 and 5 deletion, 6 to 9 other rights).
                Session("Submittal") = Security.gf_getSecurity(Security.SecModules.Submittals)
                hdnCurrentDate.Value = AOCulture.gf_ApplyDateFormat(Session("ClientDate"))
                'set the viewstate
                Me.ViewState("Contact_ID") = ""
                ' Both ids start as empty strings rather than Nothing, so the later comparisons
                ' with "" and the ToString calls in the fill methods work when no id is found.
                Me.ViewState("Project_ID") = ""

                ' Appending "" turns a missing query value into an empty string, so this branch
                ' runs only when a real SubmittalID was passed; it loads an existing submittal,
                ' while the Else branch creates a new one.
                If (Request.QueryString("SubmittalID") & "" <> "") Then
                    ' The id is stored with quotes doubled by fp_SqlSafe because it is pasted
                    ' directly into the SQL strings in the fill methods.
                    Me.ViewState("SubmittalID") = fp_SqlSafe(Request.QueryString("SubmittalID"))
                    Dim strExec As String = String.Empty
                    ' The contact and project links are read from the database here, and values
                    ' passed on the query string are not used on this path; fpfilldata then uses
                    ' the project join if a project is linked, else the contact join.
                    strExec = "SELECT contact_id FROM [submittal_contact] WHERE [submittal_id] = '" & Me.ViewState("SubmittalID") & "';"
                    strExec = gf_ExecuteQueryScalar(strExec, clsEvents.Connection)
                    If strExec <> "" Then
                        Me.ViewState("Contact_ID") = strExec.Trim
                    End If
                    strExec = "SELECT [project_id] FROM [submittal_project] WHERE [submittal_id] = '" & Me.ViewState("SubmittalID") & "';"
                    strExec = gf_ExecuteQueryScalar(strExec, clsEvents.Connection)
                    If strExec <> "" Then
                        Me.ViewState("Project_ID") = strExec.Trim
                    End If

                    '***********Getting EventID for linking to Todo
                    Me.ViewState("sEventID") = gf_ExecuteQueryScalar("select max(event_id) from event WHERE event_type_id = '00000002-0000-0000-0000-000000000000' AND  Submittal_ID = '" & Me.ViewState("SubmittalID") & "';", clsEvents.Connection)
                    ' The scalar query above takes max(event_id), so if several events of that
                    ' type point at this submittal, the link goes to the highest id; with none,
                    ' the link only shows an alert and returns false to cancel navigation.
                    If Me.ViewState("sEventID") & "" <> "" Then
                        lnkViewToDo.Attributes.Add("onclick", "window.close();parent.opener.parent.window.location = '../cal/CalendarDetailView.aspx?pEventID=" + Me.ViewState("sEventID") + "&SelectedTab=EventDetails&Page=Calendar'")
                    Else
                        lnkViewToDo.Attributes.Add("onclick", "alert('No To Do item exists for this submittal.'); return false;")
                    End If
                    ' Drop-downs must be bound before fpfilldata runs, because fpfilldata sets
                    ' SelectedValue on them and a value missing from the list would throw.
                    fp_fillCombo()
                Else
                    ' If() falls back to "" when fp_SqlSafe returns Nothing for an absent query
                    ' key, keeping the empty-string rule for both ids.
                    Me.ViewState("Contact_ID") = If(fp_SqlSafe(Request.QueryString("Contact_ID")), "")
                    Me.ViewState("Project_ID") = If(fp_SqlSafe(Request.QueryString("Project_ID")), "")
                    Me.ViewState("Project_ID") = (Me.ViewState("Project_ID").ToString).Trim
                    ' On this new-submittal path the combos use the Project_ID from the query
                    ' string, so the responsible-user list is limited to that project's members.
                    fp_fillCombo()
                    If Session("ClientDate") IsNot Nothing Then
                        Me.txtCreatedDate.Text = Session("ClientDate").Date
                    Else
                        Me.txtCreatedDate.Text = System.DateTime.Now.ToString("MM/dd/yyyy")
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        txtReceived.Text = Session("ClientDate").Date
                    Else
                        txtReceived.Text = System.DateTime.Now.ToString("MM/dd/yyyy")
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        ' The "{0:hh:mm tt}" format gives a 12-hour time, so a client time of
                        ' 14:05 shows as "02:05 PM"; fp_Create_New_Record later joins this text
                        ' with the created date.
                        Me.txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                    Else
                        Me.txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                    End If
                    ' Opening the page without a SubmittalID inserts the event, submittal, project
                    ' link and status history straight away, so every later save is an update of
                    ' that new row.
                    fp_Create_New_Record()
                    lnkViewToDo.Attributes.Add("onclick", "alert('No To Do item exists for this submittal.'); return false;")
                End If
                ' The CSI lookup lists are cached in Session before the grids and form are filled;
                ' the autocomplete scripts wired in PreRender read them by key.
                fp_FillSessions()
                fp_FillGridSubmittals()
                ' fpfilldata stores eventId and created_by_id in ViewState;
                ' fp_fillAssignedDocuments and the delete-right checks below depend on them, so
                ' this call must stay ahead of both.
                fpfilldata()
                fp_fillAssignedContacts()
                fp_fillGridHistory()
                fp_Fill_Project_Contact_Dropdownlist()
                fp_fillAssignedDocuments()
                ' An empty Project_ID equals Nothing in this comparison, so the project label is
                ' filled only when an id exists.
                If Me.ViewState("Project_ID") <> Nothing Then
                    fp_fillAssignedProject(Me.ViewState("Project_ID"))
                End If
                ' When oldProjectId is present, ViewState switches to it, but the label is filled
                ' by the parameterless overload, which reads newProjectId from the query string
                ' instead.
                If Request.QueryString("oldProjectId") <> Nothing Then
                    Me.ViewState("Project_ID") = fp_SqlSafe(Request.QueryString("oldProjectId"))
                    fp_fillAssignedProject()
                End If
                ' hdnsecurity becomes an "&"-joined list of flags in the order 0, 1, 4, 5, 3, 2;
                ' for example, flags "1","0","1","1","0","1" at positions 0 to 5 give
                ' "1&0&1&0&1&1" for client script to split.
                If Session("Submittal")(0) = "0" Then
                    hdnsecurity.Value = "0"
                Else
                    hdnsecurity.Value = "1"
                End If
                If Session("Submittal")(1) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                ' hdnDelSubmittal is "false" only when the user lacks the right at position 4 and
                ' is the creator; created_by_id was set by fpfilldata, and for a new record it
                ' stays unset, so this gives "true".
                If Session("Submittal")(4) = "0" And Session("gs_user_id") = Me.ViewState("created_by_id") Then
                    hdnDelSubmittal.Value = "false"
                Else
                    hdnDelSubmittal.Value = "true"
                End If


                If Session("Submittal")(4) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If
                ' hdnDelSubmittalall mirrors the rule above for submittals created by someone
                ' else, using the flag at position 5; LnkDel_Click applies both rules again on the
                ' server.
                If Session("Submittal")(5) = "0" And Not (Session("gs_user_id") = Me.ViewState("created_by_id")) Then
                    hdnDelSubmittalall.Value = "false"
                Else
                    hdnDelSubmittalall.Value = "true"
                End If

                If Session("Submittal")(5) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                If Session("Submittal")(3) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                ' Without the status-change right, the current status index is kept in ViewState
                ' so ddlStatus_SelectedIndexChanged can put the drop-down back after a refused
                ' change.
                If Session("Submittal")(2) = "0" Then
                    index = ddlStatus.SelectedIndex
                    Me.ViewState("index") = index
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                ' Locking fields runs last so it acts on controls that are already filled; in
                ' insert mode it leaves them editable.
                fp_VaidateEditSecurity()
            End If

            If Me.Page.IsPostBack = True Then
                ' The upload is triggered by a client postback whose event source is
                ' "Attach_Document", not by a button event handler.
                If Not IsNothing(Request.Form(postEventSourceID)) Then
                    If Request.Form(postEventSourceID).Trim = "Attach_Document" Then
                        fp_AttachFiles()
                    End If

                End If
            End If
            If Me.Page.IsPostBack Then
                ' The date boxes were given display formatting in PreRender; they are stripped
                ' back to parseable text here, before any update handler reads them with CDate.
                gf_RemoveFormat(Format.AODate, txtCreatedDate, txtReceived, txtReturned, txtReturnedGC, txtReferred, txtPlanned)
            End If


            If Me.Page.IsPostBack = True And Not IsNothing(Request.Form(postEventSourceID)) Then
                Dim varControlName As Object = Request.Form(postEventSourceID).Trim
                ' Only these three client procedure names save the record;
                ' fp_Update_Existing_Record then calls the same client function with the submittal
                ' id once the save succeeds.
                If varControlName = "fp_AssignProject()" Or varControlName = "fp_AssignContacts()" Or varControlName = "fp_AssignDocuments()" Then
                    fp_Update_Existing_Record(varControlName)
                Else
                    varControlName = ""
                End If
            End If

        Catch ex As Exception
        End Try
        ' This runs outside the Try, so date format info is added even when a load step threw and
        ' its exception was swallowed.
        gf_AddDateFormatInfo(Me)
    End Sub

    ''' <summary>
    ''' Disables the editable controls only when the user lacks edit rights (flag at position 9) and
    ''' the page is not in insert mode, so a newly created submittal stays editable for its creator.
    ''' </summary>
    Sub fp_VaidateEditSecurity()
        Try
            'only disable fields with view security rights
            If Session("Submittal")(9) = "0" And (Session("ActionMode") Is Nothing Or Session("ActionMode") = "") Then 'view sec only
                ' The hidden value tells client script to hide the assign links, which the server
                ' cannot hide by disabling controls alone.
                hdndisablelink.Value = "true" '----to hide the assign links based on edit rights
                lnkbtnAssignDoc.Enabled = False
                lnkbtnassignproject.Enabled = False
                txtCreatedDate.Enabled = False
                txtCreateTime.Enabled = False
                txtSbmittalno.Enabled = False
                ddlType.Enabled = False
                ddlStatus.Enabled = False
                txtdescription.Enabled = False
                txtCSICode.Enabled = False
                txtCSIName.Enabled = False
                txtColorSel.Enabled = False
                txtMatSel.Enabled = False
                txtReceived.Enabled = False
                txtReturned.Enabled = False
                txtReferred.Enabled = False
                txtReturnedGC.Enabled = False
                txtCopyReceived.Enabled = False
                txtCopyReturned.Enabled = False
                txtCopyReferred.Enabled = False
                txtCopyGC.Enabled = False
                txtPlanned.Enabled = False

                ddlSubmittedby.Enabled = False
                ddlResponsibleuser.Enabled = False

                txtReferredto.Enabled = False
                txtComments.Enabled = False
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Passes the path held in the hidden field to Document.gf_DownloadFile; any failure is ignored
    ''' and nothing is sent.
    ''' </summary>
    Private Sub downLoadFile()
        Dim sPath As String
        Try
            sPath = hdnStoreDocPath.Value
            Document.gf_DownloadFile(Me, sPath, "") ''''downloading only the image in IE(in firefox it is working fine)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the project label for the newProjectId query value in the "number:name" form; nothing
    ''' changes if no project row is found.
    ''' </summary>
    Private Sub fp_fillAssignedProject()
        Dim strSQL As String = "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlSafe(Request.QueryString("newProjectId")) & "';"
        Dim dtatable As New DataTable
        dtatable = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        If (dtatable.Rows.Count > 0) Then
            txtclcprojectnamefull.Text = dtatable.Rows(0)("project_number") & ":" & dtatable.Rows(0)("project_name")
        End If

    End Sub
    ''' <summary>
    ''' Same label logic for an explicit project id; fp_Update_Existing_Record and fp_CreateToDo
    ''' split this "number:name" text on the colon.
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        Dim strSQL As String = "SELECT project_name,project_number FROM project WHERE project_id='" & pid & "';"
        Dim dtatable As New DataTable
        dtatable = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        If (dtatable.Rows.Count > 0) Then
            txtclcprojectnamefull.Text = dtatable.Rows(0)("project_number") & ":" & dtatable.Rows(0)("project_name")
        End If

    End Sub

    ''' <summary>
    ''' Empties the form and unbinds the contact, history and submittal grids so lnkNew_Click starts
    ''' from a blank page before fp_Create_New_Record fills it again.
    ''' </summary>
    Private Sub clear_Ctrls()
        txtCreatedDate.Text = ""
        txtCreateTime.Text = ""
        txtclcprojectnamefull.Text = ""
        txtCSICode.Text = ""
        txtCSIName.Text = ""
        txtColorSel.Text = ""
        txtMatSel.Text = ""
        txtReturned.Text = ""
        txtReferred.Text = ""
        txtReturnedGC.Text = ""
        txtReceived.Text = ""
        txtPlanned.Text = ""

        txtCopyReceived.Text = ""
        txtCopyReturned.Text = ""
        txtCopyReferred.Text = ""
        txtCopyGC.Text = ""
        txtReferredto.Text = ""
        txtComments.Text = ""
        txtSbmittalno.Text = ""
        gridContact.DataSource = Nothing
        gridContact.DataBind()
        Gridhistory.DataSource = Nothing
        Gridhistory.DataSource = Nothing
        Gridhistory.DataBind()
        gridSubmittals.DataSource = Nothing
        gridSubmittals.DataBind()

    End Sub
    ''' <summary>
    ''' Loads the status history for the current submittal ordered by status_date, so the first grid
    ''' row is the oldest entry; Gridhistory_DeleteCommand relies on this when it picks a status.
    ''' </summary>
    Private Sub fp_fillGridHistory()
        Dim strExec As String
        Dim datatab As DataTable

        Try
            strExec = "SELECT SH.submittal_status_history_id,SH.status_id,SH.is_system,SH.status_date,VLV.description as status,UT.clc_user_name " & _
                "FROM submittal_status_history SH " & _
                "INNER JOIN value_lists_values VLV ON SH.status_id=VLV.vl_values_id " & _
                "LEFT JOIN user_table UT ON SH.user_id=UT.user_id " & _
                "WHERE SH.submittal_id='" & Me.ViewState("SubmittalID").ToString & "' " & _
                "ORDER BY SH.status_date;"
            datatab = New DataTable
            datatab = gf_GetDataTable2(Session("cnGlobal"), strExec)
            ' An empty result leaves the grid's earlier binding in place instead of binding an
            ' empty table.
            If datatab.Rows.Count > 0 Then
                Gridhistory.DataSource = datatab
                Gridhistory.DataBind()
            End If
            datatab.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the form from one submittal row, joined through its project link when one exists and
    ''' otherwise through its contact link; it also sets the To Do link text and stores eventId and
    ''' created_by_id for later steps.
    ''' </summary>
    Private Sub fpfilldata()
        Dim strExec As String
        Dim datatab As DataTable
        Dim AssignProject As Boolean

        Try
            ' Without a submittal id there is nothing to load, which is the state before
            ' fp_Create_New_Record has run.
            If Me.ViewState("SubmittalID") Is Nothing OrElse Me.ViewState("SubmittalID").ToString = "" Then Exit Sub
            Dim strID As String = ""
            ' A submittal with neither a project nor a contact id returns here, so none of the
            ' fields below are filled.
            If Me.ViewState("Project_ID") = "" Then
                If Me.ViewState("Contact_ID") = "" Then Exit Sub
                strID = Me.ViewState("Contact_ID")
            Else
                AssignProject = True
                strID = Me.ViewState("Project_ID")
            End If

            ' right(convert(varchar, create_date, 100), 7) keeps the time part of style 100, for
            ' example " 9:30AM", which becomes the create-time text.
            strExec = "SELECT S.*,right(convert(varchar,S.create_date,100),7) as createTime, E.event_date,E.clc_eventstatus, E.description,VLV.description as csi_name " & _
                "FROM submittal S " & _
                "LEFT JOIN value_lists_values VLV ON S.csi_nr=VLV.code  " & _
                "INNER JOIN "
            ' The INNER JOIN is completed here with either submittal_project or submittal_contact,
            ' so a submittal that lacks the chosen link row returns no data.
            If AssignProject Then
                strExec = strExec & "submittal_project SP ON S.submittal_id = SP.submittal_id " & _
                    "LEFT JOIN event E ON S.submittal_id = E.submittal_id " & _
                    "WHERE SP.project_id='" & strID & "' "
            Else
                strExec = strExec & "submittal_contact SC ON S.submittal_id = SC.submittal_id " & _
                    "LEFT JOIN event E ON S.submittal_id = E.submittal_id " & _
                    "WHERE SC.contact_id='" & strID & "' "
            End If

            strExec = strExec & " AND S.ol_client_id =1 "
            strExec = strExec & " AND S.submittal_id='" & Me.ViewState("SubmittalID").ToString & "';"

            datatab = New DataTable
            datatab = gf_GetDataTable2(Session("cnGlobal"), strExec)
            ' Any row after the first is ignored; the LEFT JOIN to event can return one row per
            ' event, and the values come from whichever is first.
            If datatab Is Nothing Or datatab.Rows.Count = 0 Then Exit Sub

            ' Only the date part is shown; the time goes in its own box from the createTime
            ' column.
            Me.txtCreatedDate.Text = CDate(datatab.Rows(0)("create_date")).Date    '''Changed to show only date(user preference is not applied,not working if applied)
            Me.txtCreateTime.Text = datatab.Rows(0)("createTime")
            Me.txtclcprojectnamefull.Text = datatab.Rows(0)("clc_project_name_full").ToString
            Me.txtCSICode.Text = datatab.Rows(0)("csi_nr").ToString
            Me.txtCSIName.Text = datatab.Rows(0)("csi_name").ToString
            Me.txtColorSel.Text = datatab.Rows(0)("color_selected").ToString
            Me.txtMatSel.Text = datatab.Rows(0)("material_selected").ToString
            ' Appending "" makes a DBNull date compare equal to "", so empty dates leave the box
            ' as it was instead of showing blank text.
            If datatab.Rows(0)("date_returned") & "" <> "" Then
                Me.txtReturned.Text = datatab.Rows(0)("date_returned").ToString
            End If
            If datatab.Rows(0)("date_referred") & "" <> "" Then
                Me.txtReferred.Text = datatab.Rows(0)("date_referred").ToString
            End If
            If datatab.Rows(0)("date_returned_to_gc") & "" <> "" Then
                Me.txtReturnedGC.Text = datatab.Rows(0)("date_returned_to_gc").ToString
            End If
            If datatab.Rows(0)("received_date") & "" <> "" Then
                Me.txtReceived.Text = datatab.Rows(0)("received_date").ToString
            End If
            If datatab.Rows(0)("planned_submittal_date") & "" <> "" Then
                Me.txtPlanned.Text = datatab.Rows(0)("planned_submittal_date").ToString
            End If

            Me.txtCopyReceived.Text = datatab.Rows(0)("nr_copies_rcvd").ToString
            Me.txtCopyReturned.Text = datatab.Rows(0)("nr_copies_returned").ToString
            Me.txtCopyReferred.Text = datatab.Rows(0)("nr_copies_referred").ToString
            Me.txtCopyGC.Text = datatab.Rows(0)("nr_copies_returned_to_gc").ToString
            ' Setting SelectedValue to an id that is not in the list throws, and the empty Catch
            ' then stops filling the remaining fields.
            If datatab.Rows(0)("responsible_user_id") IsNot DBNull.Value Then
                Me.ddlResponsibleuser.SelectedValue = datatab.Rows(0)("responsible_user_id").ToString
            End If
            Me.txtReferredto.Text = datatab.Rows(0)("referred_to").ToString
            Me.txtComments.Text = datatab.Rows(0)("comments").ToString

            Me.txtSbmittalno.Text = datatab.Rows(0)("submittal_nr").ToString

            If datatab.Rows(0)("submittal_type_id") IsNot DBNull.Value Then
                Me.ddlType.SelectedValue = datatab.Rows(0)("submittal_type_id").ToString
            End If

            If datatab.Rows(0)("status_id") IsNot DBNull.Value Then
                Me.ddlStatus.SelectedValue = datatab.Rows(0)("status_id").ToString
            End If

            Dim sSub As New submittal
            Me.txtclcprojectnamefull.Text = datatab.Rows(0)("clc_project_name_full").ToString
            'FOR EVENT TAB
            Me.txtdescription.Text = datatab.Rows(0)("clc_event_description").ToString
            ' This writes the id into whatever item is currently selected after the SelectedValue
            ' assignment above.
            If datatab.Rows(0)("responsible_user_id") IsNot DBNull.Value Then
                Me.ddlResponsibleuser.SelectedItem.Value = datatab.Rows(0)("responsible_user_id").ToString
            End If

            If datatab.Rows(0)("submitted_by") IsNot DBNull.Value Then
                Me.ddlSubmittedby.Text = datatab.Rows(0)("submitted_by").ToString
            End If


            ' The count looks only at events of the To Do type, because other event types also
            ' carry the submittal id.
            strExec = "SELECT Count(s.submittal_id) FROM submittal s inner join  event e on s.submittal_id=e.submittal_id " & _
                      " WHERE s.submittal_id='" & Me.ViewState("SubmittalID").ToString & "' " & _
                      "AND e.event_type_id = '00000002-0000-0000-0000-000000000000';"
            'Added event_type condition to distinguish to-do item
            'Other Event types also point to submittal id
            'Previously, existing Tasks from former ModuleS PM were checked for if To Do was
            'already created


            strExec = gf_ExecuteQueryScalar(strExec, clsEvents.Connection)
            If Integer.Parse(strExec) > 0 Then
                Me.chkToDo.Checked = True
                chkToDo.Enabled = False
                lnkCreateToDo.Text = "View Todo"
                chkToDo.Visible = False
            Else
                Me.chkToDo.Checked = False
                chkToDo.Enabled = True
                lnkCreateToDo.Text = "Create Todo"
                chkToDo.Visible = False
            End If

            ' eventId is the submittal's own event; fp_fillAssignedDocuments and fp_AttachFiles
            ' use it to link documents.
            Me.ViewState("eventId") = datatab.Rows(0)("event_id")
            Me.ViewState("created_by_id") = datatab.Rows(0)("created_by_id").ToString



        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the list of project contacts and project members not yet linked to this submittal; it
    ''' runs only when a project is set.
    ''' </summary>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()

        Dim _SQLContacts As String = ""
        Dim value As String = Me.ViewState("Project_ID").ToString
        If (value <> "") Then
            ' Contact rows are labelled name plus role, so "Contact A" with role "Engineer"
            ' becomes "Contact A, Engineer"; GROUP BY ContactID with max(Contact_Name) keeps one
            ' row per id when a contact appears in both halves of the UNION ALL.
            _SQLContacts = "SELECT ContactID,max(Contact_Name) as Contact_Name " & _
                                        " from( " & _
                                        "SELECT DISTINCT c.contact_id AS ContactID," &
                                            "CASE WHEN pc.contact_role IS NOT NULL " & _
                                            "THEN c.contact_name + ', ' + pc.contact_role " & _
                                            "ELSE c.contact_name " & _
                                            "END AS Contact_Name " & _
                                        "FROM project_contact pc " & _
                                            "LEFT JOIN contact c ON pc.contact_id = c.contact_id " & _
                                        "WHERE pc.ol_client_id = 1 AND pc.is_active = 1 " & _
                                            "AND pc.project_id = '" & value & "' AND " & _
                                            " pc.contact_id NOT IN (SELECT dc.contact_id FROM submittal_contact dc " & _
                                            "WHERE dc.submittal_id = '" & Me.ViewState("SubmittalID").ToString & "' AND " & _
                                            "  dc.contact_id IS NOT NULL) " & _
                                        "UNION ALL " & _
                                        "SELECT DISTINCT c.contact_id AS ContactID," &
                                            "CASE WHEN pm.member_role IS NOT NULL " & _
                                            "THEN c.contact_name + ', ' + pm.member_role " & _
                                            "ELSE c.contact_name " & _
                                            "END AS Contact_Name " & _
                                        "FROM project_member pm " & _
                                            "LEFT JOIN contact c ON pm.user_id = c.user_id " & _
                                        "WHERE pm.ol_client_id = 1 AND pm.flag_active = 1 " & _
                                            "AND pm.project_id ='" & value & "' AND " & _
                                            "pm.user_id NOT IN (SELECT dc.contact_id FROM submittal_contact dc " & _
                                            "WHERE dc.submittal_id = '" & Me.ViewState("SubmittalID").ToString & "' AND " & _
                                            "dc.contact_id IS NOT NULL) )AS _Table GROUP BY contactID "
            ' The query text is kept in ViewState so btnAddAllContact_Click can run the same list
            ' again without rebuilding it.
            Me.ViewState("_SQLContacts") = _SQLContacts
            Dim dtTable As New DataTable
            Dim dtRow As DataRow = dtTable.NewRow
            dtTable = gf_GetDataTable2(Session("cnGlobal"), _SQLContacts)
            ' The blank first row with Guid.Empty gives the list an empty choice at the top; the
            ' text column is index 1 and the id column is index 0, matching the SELECT order.
            dtRow = dtTable.NewRow
            dtRow(1) = ""
            dtRow(0) = Guid.Empty
            dtTable.Rows.InsertAt(dtRow, 0)
            ' This extra blank item is added before DataBind.
            ddlprojectContact.Items.Add("")
            ddlprojectContact.DataSource = dtTable
            ddlprojectContact.DataTextField = "Contact_Name"
            ddlprojectContact.DataValueField = "ContactID"
            ddlprojectContact.DataBind()
            dtTable.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Loads active non-folder documents linked through event_document to the submittal's event;
    ''' the table is copied into dtDocs and ViewState for fp_CreateToDo.
    ''' </summary>
    Private Sub fp_fillAssignedDocuments()
        Dim strExec As String = ""

        ' With no submittal the grid is left unbound.
        If Me.ViewState("SubmittalID") Is Nothing Then
        Else
            strExec = "SELECT  ed.event_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            strExec += "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            strExec += "FROM document d "
            strExec += "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            strExec += "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            strExec += "LEFT JOIN event_document ed  ON  d.document_id= ed.document_id "
            ' The filter is on eventId, not on the submittal id, so this must run after fpfilldata
            ' or fp_Create_New_Record has set eventId.
            strExec += "WHERE  ed.event_id = '" & Me.ViewState("eventId") & "' "
            strExec += "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"

            Dim dtTable As New DataTable
            dtTable = gf_GetDataTable2(Session("cnGlobal"), strExec)
            ' The copy in ViewState survives postbacks, so fp_CreateToDo can link these same
            ' documents to a new To Do without querying again.
            dtDocs = dtTable.Copy
            Me.ViewState("dtDocs") = dtDocs
            If (dtTable IsNot Nothing) Or (dtTable.Rows.Count > 0) Then
                gridDocs.DataSource = dtTable
                gridDocs.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Caches CSI code and name lists in Session for the autocomplete boxes wired up in PreRender.
    ''' </summary>
    Private Sub fp_FillSessions()
        Try
            'For Additional fields in Contact Detail
            Dim varCode As String = ""
            ' The preference value picks which value list supplies the CSI entries: 0 chooses list
            ' 13 and "1" chooses list 26.
            varCode = "Select flag_csi_format FROM preferences;"
            varCode = gf_ExecuteQueryScalar(varCode, Session("cnGlobal"))

            Dim csiListID As String
            If varCode = 0 Then
                csiListID = 13
            ElseIf varCode = "1" Then
                csiListID = 26
            End If


            ' Each entry reads "code |. id : description", for example "A1 |. <id> : Sample", so
            ' the script can split out the id after "|. ".
            varCode = "SELECT distinct code, code + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))+ ' : ' + description  as ID From value_lists_values where vl_id='" & csiListID & "';"
            Session("CSI_Code_ajax") = gf_GetDataTable(Session("cnGlobal"), varCode, 0, 4, Session("MaximumRecords"), True)

            varCode = ""
            ' The name list swaps the parts to "description |. id : code" so users can search by
            ' name.
            varCode = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))+ ' : ' + code  as ID From value_lists_values where vl_id='" & csiListID & "';"
            Session("CSI_Name_ajax") = gf_GetDataTable(Session("cnGlobal"), varCode, 0, 4, Session("MaximumRecords"), True)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Binds the type, status, responsible-user and submitted-by drop-downs; each list gets a blank
    ''' first row whose value is Guid.Empty.
    ''' </summary>
    Private Sub fp_fillCombo()
        Try
            Dim pid As String = Me.ViewState("Project_ID")
            '************* Filling Submittal Type drop down
            Dim sqlGetTypes As String = ""
            ' Value list 12 supplies submittal types, and list 17 below supplies statuses.
            sqlGetTypes = "SELECT DISTINCT vl_values_id,description From value_lists_values where vl_id='12';"
            Dim dtable As New DataTable
            Dim drow As DataRow
            dtable = gf_GetDataTable2(Session("cnGlobal"), sqlGetTypes)
            ' Column 0 is the id and column 1 the text, matching the SELECT, so the blank row has
            ' an empty-GUID value and empty text.
            drow = dtable.NewRow
            drow(0) = Guid.Empty
            drow(1) = ""
            dtable.Rows.InsertAt(drow, 0)
            ddlType.DataSource = dtable
            ddlType.DataTextField = "description"
            ddlType.DataValueField = "vl_values_id"
            ddlType.DataBind()
            dtable.Dispose()
            '********************  Filling Status 
            sqlGetTypes = "SELECT DISTINCT vl_values_id,description From value_lists_values where vl_id='17';"
            dtable = gf_GetDataTable2(Session("cnGlobal"), sqlGetTypes)
            drow = dtable.NewRow
            drow(0) = Guid.Empty
            drow(1) = ""
            dtable.Rows.InsertAt(drow, 0)
            ddlStatus.DataSource = dtable
            ddlStatus.DataTextField = "description"
            ddlStatus.DataValueField = "vl_values_id"
            ddlStatus.DataBind()
            dtable.Dispose()
            '**** Responsible users
            sqlGetTypes = "SELECT pm.user_id,u.clc_user_name FROM project_member pm LEFT JOIN [user_table] u ON pm.user_id = u.user_id " & _
                            "WHERE pm.ol_client_id = 1 "
            ' Without a project, only member rows that have no project are listed.
            If pid = "" Then
                sqlGetTypes = sqlGetTypes & " AND pm.project_id is null "
            Else
                sqlGetTypes = sqlGetTypes & " AND pm.project_id = '" & pid & "'"
            End If
            sqlGetTypes = sqlGetTypes & " ORDER BY u.clc_user_name Asc;"
            dtable = gf_GetDataTable2(Session("cnGlobal"), sqlGetTypes)
            drow = dtable.NewRow
            drow(0) = Guid.Empty
            drow(1) = ""
            dtable.Rows.InsertAt(drow, 0)
            ddlResponsibleuser.DataSource = dtable
            ddlResponsibleuser.DataTextField = "clc_user_name"
            ddlResponsibleuser.DataValueField = "user_id"
            ddlResponsibleuser.DataBind()
            dtable.Dispose()
            'FILLING SUBMITAL BY 
            sqlGetTypes = "SELECT vl_values_id,description  " & _
                          "FROM value_lists_values " & _
                          "WHERE vl_id='23' AND ol_client_id = 1 " & _
                          "ORDER BY description Asc;"
            dtable = gf_GetDataTable2(Session("cnGlobal"), sqlGetTypes)
            drow = dtable.NewRow
            drow(0) = Guid.Empty
            drow(1) = ""
            dtable.Rows.InsertAt(drow, 0)
            ddlSubmittedby.DataSource = dtable
            ddlSubmittedby.DataTextField = "description"
            ddlSubmittedby.DataValueField = "vl_values_id"
            ddlSubmittedby.DataBind()
            dtable.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new submittal in this order: its event first, then the submittal row carrying the
    ''' event's numeric id, its project link, an optional contact link and a first status history
    ''' row; finally it stores the new ids and reloads the form.
    ''' </summary>
    Private Sub fp_Create_New_Record()
        Dim submittal_proj_datatable As DataTable
        Try
            ' Insert mode keeps fp_VaidateEditSecurity and ddlStatus_SelectedIndexChanged from
            ' locking the form for a user who has no edit rights.
            Session("ActionMode") = "Insert"
            ' For users without edit rights the controls are enabled again and the current id is
            ' cleared, so the guard below never skips the insert for them.
            If Session("Submittal")(9) = "0" Then
                fp_EnableCtrls()
                Me.ViewState("SubmittalID") = Nothing
            End If

            ' An existing id means the record is already created; lnkNew_Click clears the id
            ' before calling, so a new row is inserted.
            If Not Me.ViewState("SubmittalID") Is Nothing AndAlso Me.ViewState("SubmittalID").ToString.Trim <> "" Then Exit Sub

            Dim submittals As New submittal
            Dim sEvent As New clsEvents
            Dim submittalproject As New submittal_project
            Dim submittalcontact As New submittal_contact
            Dim submittalStatusHistory As New submittal_status_history

            ' The GUID is made here so the event, submittal and link rows can all refer to it
            ' before anything is saved.
            submittals.submittal_id = Guid.NewGuid

            'SAVE PROJECT ASSOCIATIONS, if necessary.
            submittal_proj_datatable = New DataTable
            ' The project name and number are read once and reused for both the event and the
            ' submittal.
            If Me.ViewState("Project_ID") & "" <> "" Then
                submittal_proj_datatable = gf_GetDataTable2(Session("cnGlobal"), "SELECT project_name,project_number FROM project WHERE project_id='" & Me.ViewState("Project_ID") & "' ")
            End If

            'Used to insert todo before submittal is created

            'creating self todo record - start

            'Adding event of submittal to Calendar
            With sEvent

                ' The event date defaults to the client date, then TryParse below replaces it with
                ' the parsed created-date text when that succeeds.
                If Not Session("ClientDate") Is Nothing Then
                    sEvent.EventDate = Session("ClientDate").Date
                Else
                    sEvent.EventDate = Date.Now
                End If
                If Session("ClientDate") IsNot Nothing Then
                    txtCreatedDate.Text = Session("ClientDate").Date
                Else
                    txtCreatedDate.Text = System.DateTime.Now.ToString("MM/dd/yyyy")
                End If

                Date.TryParse(txtCreatedDate.Text, sEvent.EventDate)
                .create_date = CDate(txtCreatedDate.Text)
                .created_by_id = Guid.Parse(Session("gs_user_id"))

                ' The submittal's own event uses this type id; fp_Update_Existing_Record looks it
                ' up by the same type id.
                .Event_Type_ID = Guid.Parse("00000004-0000-0000-0000-000000000000")
                .submittal_id = submittals.submittal_id
                .name = "Submittal"
                .clc_eventstatus = "Pending"
                .StartDate = CDate(txtCreatedDate.Text)


                If Me.ViewState("Project_ID") & "" <> "" Then
                    .ProjectID = Guid.Parse(Me.ViewState("Project_ID"))
                Else
                    .ProjectID = Guid.Empty
                End If
                .EventType = "Submittal"
                .ol_client_id = 1


                If Not submittal_proj_datatable Is Nothing AndAlso submittal_proj_datatable.Rows.Count > 0 Then

                    .ProjectNumber = submittal_proj_datatable.Rows(0)("project_number").ToString
                    .ProjectName = submittal_proj_datatable.Rows(0)("project_name").ToString
                End If

                ' The event is saved with a new GUIDevent_id so the database's numeric event_id
                ' can be read back by that GUID.
                .GUIDevent_id = Guid.NewGuid()
                .EventStartTime = "12:00 AM"
                .EventEndTime = "12:00 AM"
                .duration = CType(24, Double)
                .EventAllDay = True

                .SaveRecord("", "")

            End With
            'creating self todo record - end

            'SAVE SUBMITTAL
            With submittals
                .submittal_id = submittals.submittal_id
                ' CLng fails if no event was saved under that GUID; the Catch then ends the whole
                ' creation before the submittal row exists.
                .event_id = CLng(gf_ExecuteQueryScalar("SELECT event_id FROM [event] " & _
                                                       "where GUIDevent_id = '" & sEvent.GUIDevent_id.ToString & "';", Session("cnGlobal")))
                .ol_client_id = 1
                ' The date part is joined with the time text, so the created date plus "09:30 AM"
                ' is stored as that day at 9:30.
                .create_date = CDate(txtCreatedDate.Text).Date + " " + txtCreateTime.Text
                .user_id = Guid.Parse(Session("gs_user_id"))
                .modify_date = Date.Now
                ' status_date uses the client's calendar day with the server's time of day; the
                ' same value goes into the first history row.
                If Not Session("ClientDate") Is Nothing Then
                    .status_date = New Date(CDate(Session("ClientDate")).Year, CDate(Session("ClientDate")).Month, CDate(Session("ClientDate")).Day,
                                            Date.Now.Hour, Date.Now.Minute, Date.Now.Second)
                Else
                    .status_date = Date.Now
                End If
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                If Not Session("ClientDate") Is Nothing Then
                    .clc_event_date = Session("ClientDate").Date
                Else
                    .clc_event_date = Date.Now
                End If
                Dim pid As String = Me.ViewState("Project_ID")

                'Default the status to 'Pending' (GUID = 0003D61B-0000-0000-0000-000000000000)
                .status_id = Guid.Parse("0003D61B-0000-0000-0000-000000000000")


                Dim strExec As String = ""

                ' The name is stored with a space between number and name, unlike the
                ' "number:name" form the label uses elsewhere.
                If pid <> "" AndAlso submittal_proj_datatable.Rows.Count > 0 Then
                    .clc_project_name = submittal_proj_datatable.Rows(0)("project_name").ToString
                    .clc_project_number = submittal_proj_datatable.Rows(0)("project_number").ToString
                    .clc_project_name_full = .clc_project_number & " " & .clc_project_name
                    txtclcprojectnamefull.Text = .clc_project_name_full

                End If
                ' If no status item reads "Pending", the text of the selected item is overwritten
                ' instead.
                If Me.ddlStatus.Items.FindByText("Pending") IsNot Nothing Then
                    Me.ddlStatus.SelectedValue = ddlStatus.Items.FindByText("Pending").Value
                Else
                    ddlStatus.SelectedItem.Text = "Pending"
                End If

                ' Insert_submittal runs only after the event is saved, so event_id is already
                ' known.
                .Insert_submittal()
            End With

            'Adding Project
            With submittalproject
                ' A submittal_project row is inserted even without a project; project_id is then
                ' left at its default.
                .submittal_project_id = Guid.NewGuid
                .submittal_id = submittals.submittal_id
                If Me.ViewState("Project_ID").ToString <> "" Then
                    .project_id = Guid.Parse(Me.ViewState("Project_ID"))
                End If
                .ol_client_id = 1
                .Insert_submittal_project()

            End With


            'SAVE CONTACT ASSOCIATIONS, if necessary
            With submittalcontact
                .submittal_contact_id = Guid.NewGuid
                .submittal_id = submittals.submittal_id
                ' A contact link is added only when the session holds a ContactId.
                If Session("ContactId") <> Nothing Then
                    .contact_id = Guid.Parse(Session("ContactId"))
                    .ol_client_id = 1
                    .Insert_submittal_contact()
                End If

            End With
            'Adding status history
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(submittal_id) FROM submittal_status_history Where submittal_id='" & submittals.submittal_id.ToString & "'", Session("cnGlobal"))) = 0 Then
                ' The first history row is marked as system-made (is_system = 1) and is added only
                ' if no history exists for the new id.
                With submittalStatusHistory
                    .submittal_status_history_id = Guid.NewGuid
                    .user_id = Guid.Parse(Session("gs_user_id"))
                    .submittal_id = submittals.submittal_id
                    .status_id = Guid.Parse("0003D61B-0000-0000-0000-000000000000") 'open
                    .status_date = submittals.status_date
                    .is_system = 1
                    .ol_client_id = 1
                    .Insert_submittal_status_history()
                End With
            End If


            ' Storing the new ids makes later postbacks update this row instead of creating
            ' another.
            Me.ViewState("SubmittalID") = submittals.submittal_id
            Me.ViewState("eventId") = submittals.event_id
            chkToDo.Checked = False

            chkToDo.Enabled = True
            'LOAD DATA
            fpfilldata()

            ' History and the submittal grid are bound after fpfilldata so they show the new row.
            fp_fillGridHistory()
            fp_FillGridSubmittals()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves the form to the submittal and, if found, to its own event; procName names a client
    ''' function to call with the submittal id after a successful save.
    ''' </summary>
    Private Sub fp_Update_Existing_Record(Optional ByVal procName As String = "")
        Dim strExec As String = ""
        Dim EventID As String
        Dim fullProject As String()

        Try
            Dim submittals As New submittal
            Dim sEvent As New clsEvents
            Dim submittals_project As New submittal_project

            ' The created date is formatted before gf_ConvertToSystemDate reads it and is stripped
            ' again at the end on success or failure.
            AOCulture.gf_ApplyFormat(Format.AODate, txtCreatedDate)
            ' The event is found by submittal id and the same type id fp_Create_New_Record used,
            ' and it is updated only if found.
            strExec = "SELECT event_id FROM event where event_type_id = '00000004-0000-0000-0000-000000000000' AND submittal_id='" & Me.ViewState("SubmittalID").ToString & "';"
            EventID = gf_ExecuteQueryScalar(strExec, Session("cnGlobal"))
            ' Planned date drives the event date; a blank planned date clears it.
            If EventID <> "" Then
                'To do should be updated when update submittal is done
                With sEvent
                    If txtCreatedDate.Text <> "" Then
                        .create_date = AOCulture.gf_ConvertToSystemDate(txtCreatedDate.Text)
                    End If
                    If txtPlanned.Text <> "" Then
                        .EventDate = AOCulture.gf_ConvertToSystemDate(txtPlanned.Text)
                    Else
                        .EventDate = Nothing
                    End If

                    'Description for todo updates to submittat title or vice versa
                    If ddlType.SelectedItem.Text <> "" Then
                        .name = ddlType.SelectedItem.Text
                    End If
                    .Event_Type_ID = Guid.Parse("00000004-0000-0000-0000-000000000000")
                    .EventType = "Submittal"
                    .EventDescription = txtdescription.Text
                    .Event_Title = txtdescription.Text
                    .submittal_id = Guid.Parse(Me.ViewState("SubmittalID").ToString)
                    If ddlStatus.SelectedItem.Text <> "" Then
                        .clc_eventstatus = ddlStatus.SelectedItem.Text
                    End If

                    .EventStartTime = "12:00 AM"
                    .EventEndTime = "12:00 AM"
                    .duration = CType(24, Double)
                    .EventAllDay = True
                    .ol_client_id = 1
                    ' Project number and name come from session when both are set; otherwise the
                    ' label is split on ":", and a label with no colon makes index 1 throw, which
                    ' sends control to the Catch and marks the save as failed.
                    If Session("pnum") <> Nothing AndAlso Session("pname") <> Nothing Then


                        .ProjectNumber = CStr(Session("pnum"))
                        .ProjectName = CStr(Session("pname"))

                    ElseIf txtclcprojectnamefull.Text <> "" Then

                        'For the submittals form, this field is used to link to the projects.
                        fullProject = txtclcprojectnamefull.Text.Split(":")
                        .ProjectNumber = fullProject(0)
                        .ProjectName = fullProject(1)
                    End If
                    If Me.ViewState("Project_ID") & "" <> "" Then
                        .ProjectID = Guid.Parse(Me.ViewState("Project_ID"))
                    End If
                    ' update_Start_DateTime_Anyways makes SaveRecord update the start date and
                    ' time along with the other fields.
                    .update_Start_DateTime_Anyways = True
                    .SaveRecord(EventID, "")    'Update Mode
                End With
            End If

            With submittals
                'SAVE SUBMITTAL
                .ol_client_id = 1
                If txtCSICode.Text <> "" Then
                    .csi_nr = txtCSICode.Text

                End If

                .color_selected = txtColorSel.Text
                .material_selected = txtMatSel.Text
                If txtReturned.Text <> "" Then
                    .date_returned = CDate(txtReturned.Text)
                End If
                If txtReferred.Text <> "" Then
                    .date_referred = CDate(txtReferred.Text)
                End If
                If txtReturnedGC.Text <> "" Then
                    .date_returned_to_gc = CDate(txtReturnedGC.Text)
                End If
                ' Non-numeric copy counts are stored as 0; a numeric value above 32767 makes
                ' CShort throw and fails the save.
                If IsNumeric(txtCopyReceived.Text) Then
                    .nr_copies_rcvd = CShort(txtCopyReceived.Text)
                Else
                    .nr_copies_rcvd = 0
                End If
                If IsNumeric(txtCopyReturned.Text) Then
                    .nr_copies_returned = CShort(txtCopyReturned.Text)
                Else
                    .nr_copies_returned = 0
                End If
                If IsNumeric(txtCopyReferred.Text) Then
                    .nr_copies_referred = CShort(txtCopyReferred.Text)
                Else
                    .nr_copies_referred = 0
                End If
                If IsNumeric(txtCopyGC.Text) Then
                    .nr_copies_returned_to_gc = CShort(txtCopyGC.Text)
                Else
                    .nr_copies_returned_to_gc = 0
                End If
                ' A blank planned date is saved as Nothing rather than keeping the old value.
                If txtPlanned.Text <> "" Then
                    .planned_submittal_date = CDate(txtPlanned.Text)
                Else
                    .planned_submittal_date = Nothing
                End If
                .user_id = Guid.Parse(Session("gs_user_id"))
                .referred_to = txtReferredto.Text
                .comments = txtComments.Text
                .submittal_nr = txtSbmittalno.Text

                .modify_date = Date.Now
                If txtCreatedDate.Text <> "" Then
                    .status_date = .create_date
                End If

                ' Empty drop-down text skips the assignment; the blank item's value is the empty
                ' GUID, so choosing it stores that GUID.
                If Me.ddlType.Text <> Nothing Then
                    .submittal_type_id = Guid.Parse(ddlType.SelectedItem.Value)
                End If

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                If txtCreatedDate.Text <> "" Then
                    .clc_event_date = .create_date
                End If

                .clc_project_name = sEvent.ProjectName
                .clc_project_number = sEvent.ProjectNumber

                If Me.ddlStatus.Text <> Nothing Then
                    .status_id = Guid.Parse(Me.ddlStatus.SelectedItem.Value)
                End If

                If txtclcprojectnamefull.Text <> "" Then
                    .clc_project_name_full = txtclcprojectnamefull.Text
                End If
                .clc_event_description = txtdescription.Text

                If Me.ddlSubmittedby.Text <> Nothing Then
                    .submitted_by = Me.ddlSubmittedby.Text
                End If
                If Me.ddlResponsibleuser.Text <> Nothing Then
                    .responsible_user_id = Guid.Parse(ddlResponsibleuser.SelectedItem.Value)
                End If
                If txtReceived.Text <> "" Then
                    .received_date = CDate(txtReceived.Text)
                End If
                ' The update is keyed by the stored submittal id, not by any value on the form.
                .Update_submittal(Guid.Parse(Me.ViewState("SubmittalID").ToString))
            End With
            ' For example "fp_AssignProject()" becomes "fp_AssignProject('<id>')" and runs once
            ' the page loads in the browser.
            If Not procName = "" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "callProcedures", procName.Replace("()", "('" & Me.ViewState("SubmittalID").ToString & "')"), True)
            End If
            gf_RemoveFormat(Format.AODate, txtCreatedDate, txtReceived)
        Catch ex As Exception
            ' Any failure above lands here; donBtn_Click checks mb_UpdateFailed and keeps the
            ' window open.
            gf_RemoveFormat(Format.AODate, txtCreatedDate, txtReceived)
            mb_UpdateFailed = True
            Alert.Show("The submittal could not be saved.")
        End Try

    End Sub

    ''' <summary>
    ''' Wires the autocomplete boxes, sets the return link parameters, and formats the date boxes
    ''' for display; Page_Load removes that formatting on the next postback.
    ''' </summary>
    Private Sub ProjectSubmittalDetailview_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Try

            ' A value holding "[" is cleared before lookup, and GetItems searches the Session list
            ' named in its third argument.
            Me.txtCSICode.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Code_ajax',false);")
            ' Browser autocomplete is turned off so its suggestions do not cover the custom list.
            Me.txtCSICode.Attributes.Add("autocomplete", "off")
            Me.txtCSICode.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Code_ajax',false);")

            Me.txtCSIName.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Name_ajax',false);")
            Me.txtCSIName.Attributes.Add("autocomplete", "off")
            Me.txtCSIName.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Name_ajax',false);")

        Catch ex As Exception

        End Try
        ' FromList adds a requestFrom target to the list page; otherwise only the LogPage value is
        ' passed on.
        If Not Request.QueryString("FromList") Is Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/SubmittalsList.aspx"
        ElseIf Not Request.QueryString("LogPage") Is Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage")
        End If

        AOCulture.gf_ApplyFormat(Format.AODate, txtCreatedDate, txtReceived, txtReferred, txtReturnedGC, txtPlanned, txtReturned)
    End Sub
    ''' <summary>
    ''' Saves and then closes the window and refreshes the opener; ActionMode is cleared first so
    ''' the next load applies normal edit locks.
    ''' </summary>
    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles donBtn.Click
        Session("ActionMode") = Nothing
        fp_Update_Existing_Record()
        ' On a failed save the window stays open so the alert from fp_Update_Existing_Record is
        ' seen.
        If mb_UpdateFailed Then Exit Sub
        Session("_currwindowLog") = "pnlSubmitals"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Submittal');}catch(e){}", True)
    End Sub

    ''' <summary>
    ''' Links the contact chosen in the hidden field once; the count check prevents duplicate links.
    ''' </summary>
    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddContact.Click
        Dim varCheck As Integer
        Try
            Dim submittalcontact As New submittal_contact
            ' A hidden value that is not a GUID makes Guid.Parse below throw, and the empty Catch
            ' ignores the click.
            varCheck = gf_ExecuteQueryScalar("SELECT COUNT(s.submittal_id) FROM  submittal_contact s WHERE s.ol_client_id = 1 AND s.submittal_id = '" & Me.ViewState("SubmittalID").ToString & "' AND s.contact_id = '" & fp_SqlSafe(Me.hdn_contact.Value) & "'", Session("cnGlobal"))
            If varCheck = 0 Then
                submittalcontact.submittal_contact_id = Guid.NewGuid
                submittalcontact.contact_id = Guid.Parse(hdn_contact.Value)
                submittalcontact.ol_client_id = 1
                submittalcontact.submittal_id = Guid.Parse(Me.ViewState("SubmittalID").ToString)
                submittalcontact.Insert_submittal_contact()
                'NOW BIND THE DATA, AGAIN
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
            End If

        Catch ex As Exception
            ' do nothing at this point
        End Try
    End Sub

    ''' <summary>
    ''' Links every contact from the stored drop-down query that is not yet linked to this
    ''' submittal.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddAllContact.Click
        Try
            Dim pid As String = Me.ViewState("Project_ID")
            Dim _SQLContact As String = ""
            Dim submittalcontact As New submittal_contact

            ' The query comes from ViewState, so fp_Fill_Project_Contact_Dropdownlist must have
            ' run for this project during an earlier request.
            _SQLContact = Me.ViewState("_SQLContacts")

            Dim dsTable2 As New DataTable
            dsTable2 = gf_GetDataTable2(Session("cnGlobal"), _SQLContact)

            If Not dsTable2 Is Nothing Or dsTable2.Rows.Count > 0 Then

                For intLoop As Integer = 0 To dsTable2.Rows.Count - 1
                    If dsTable2.Rows(intLoop)(0).ToString <> "" Then
                        _SQLContact = ""
                        ' Each contact is counted before insert, so running the command twice adds
                        ' nothing new.
                        _SQLContact = "SELECT COUNT(submittal_id) FROM submittal_contact WHERE submittal_id='" & Me.ViewState("SubmittalID").ToString & "' AND contact_id='" & dsTable2.Rows(intLoop)("contactid").ToString & "';"
                        _SQLContact = gf_ExecuteQueryScalar(_SQLContact, Session("cnGlobal"))

                        If CInt(_SQLContact) <= 0 Then
                            If dsTable2.Rows(intLoop)("contactid").ToString <> "" Then
                                submittalcontact.submittal_contact_id = Guid.NewGuid
                                submittalcontact.contact_id = dsTable2.Rows(intLoop)("contactid")
                                submittalcontact.ol_client_id = 1
                                submittalcontact.submittal_id = Guid.Parse(Me.ViewState("SubmittalID").ToString)
                                submittalcontact.Insert_submittal_contact()
                            End If

                        End If
                    End If
                Next

                'NOW BIND THE DATA, AGAIN
                fp_fillAssignedContacts()
                ' The drop-down is rebuilt after inserting, and the newly linked contacts drop out
                ' of it because of the NOT IN filter.
                fp_Fill_Project_Contact_Dropdownlist()
                fp_Fill_Project_Contact_Dropdownlist()
            End If

        Catch ex As Exception
            ' do nothing at this point
        End Try
    End Sub

    ''' <summary>
    ''' Binds the linked contacts; with a project, only contacts that also have a project_contact
    ''' row for that project are shown, along with their role.
    ''' </summary>
    Private Sub fp_fillAssignedContacts()
        Dim strExec As String = ""
        If Me.ViewState("SubmittalID") Is Nothing Then
        Else
            Dim dsTable As New DataTable
            strExec = "Select project_id from submittal_project where submittal_id = '" & Me.ViewState("SubmittalID").ToString & "';"
            Dim strproId As String = gf_ExecuteQueryScalar(strExec, Session("cnGlobal"))

            ' The project id is read from the database rather than from ViewState, so the grid
            ' follows the saved link.
            If Not String.IsNullOrEmpty(strproId) Then
                strExec = "SELECT distinct sc.submittal_contact_id,c.contact_name,c.company_name,PC.contact_role FROM submittal_contact sc " & _
                        "INNER JOIN contact c on sc.contact_id=c.contact_id " & _
                        "INNER JOIN project_contact PC on PC.contact_id = sc.contact_id " & _
                        "Where sc.submittal_id='" & Me.ViewState("SubmittalID").ToString & "' and PC.project_id = '" & strproId & "';"
            Else
                strExec = "SELECT distinct sc.submittal_contact_id,c.contact_name,c.company_name, null as contact_role FROM submittal_contact sc " & _
                        "INNER JOIN contact c on sc.contact_id=c.contact_id " & _
                        "Where sc.submittal_id='" & Me.ViewState("SubmittalID").ToString & "';"
            End If

            dsTable = gf_GetDataTable2(Session("cnGlobal"), strExec)
            gridContact.DataSource = dsTable
            gridContact.DataBind()
        End If

    End Sub


    ''' <summary>
    ''' The first grid cell must hold the submittal_contact_id; a non-GUID value throws and the
    ''' delete is skipped.
    ''' </summary>
    Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContact.DeleteCommand
        Try
            Dim varGUID As Guid
            varGUID = Guid.Parse(e.Item.Cells(0).Text)
            Dim submittalcontact As New submittal_contact
            submittalcontact.Delete_submittal_contact(varGUID)
            fp_fillAssignedContacts()
            fp_Fill_Project_Contact_Dropdownlist()


        Catch ex As Exception
            ' do nothing at this point
        End Try
    End Sub

    ''' <summary>
    ''' Lists all of the project's submittals when a project is set, otherwise only the current one.
    ''' </summary>
    Private Sub fp_FillGridSubmittals()
        Try
            Dim pid As String = Me.ViewState("Project_ID").ToString
            Dim strExec As String
            ' DISTINCT keeps rows with different event data apart, so one submittal can still show
            ' more than once.
            If pid <> "" Then
                strExec = "SELECT  DISTINCT(S.submittal_id),S.submittal_nr,S.clc_event_description,S.received_date,E.clc_eventstatus,S.submittal_nr, S.submittal_type_id," & _
                    "VLV.description as submittal_type,VLV2.description as status, S.csi_nr, E.description, S.status_id, S.status_date "
                strExec = strExec & "FROM submittal S "
                strExec = strExec & "INNER JOIN submittal_project SP  "
                strExec = strExec & "ON S.submittal_id = SP.submittal_id "
                strExec = strExec & "LEFT JOIN event E ON S.submittal_id = E.submittal_id "
                strExec = strExec & "LEFT JOIN value_lists_values VLV ON  S.submittal_type_id = VLV.vl_values_id "
                strExec = strExec & "LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id "
                strExec = strExec & "WHERE SP.project_id='" & pid & "' "
                strExec = strExec & "AND S.ol_client_id =1 "
                ' Events of the To Do type are left out, and submittals with no event are kept
                ' through the IS NULL test.
                strExec = strExec & " AND (E.event_type_id <> '00000002-0000-0000-0000-000000000000' OR E.event_type_id IS NULL);"
            Else
                strExec = "SELECT  DISTINCT(S.submittal_id),S.received_date,E.clc_eventstatus,S.submittal_nr,S.clc_event_description, S.submittal_type_id," & _
                    "VLV.description as submittal_type,VLV2.description as status, S.csi_nr, E.description, S.status_id, S.status_date "
                strExec = strExec & "FROM submittal S "
                strExec = strExec & "LEFT JOIN event E ON S.submittal_id = E.submittal_id "
                strExec = strExec & "LEFT JOIN value_lists_values VLV ON  S.submittal_type_id = VLV.vl_values_id "
                strExec = strExec & "LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id "
                strExec = strExec & "WHERE S.submittal_id ='" & Me.ViewState("SubmittalID").ToString & "' "
                strExec = strExec & "AND S.ol_client_id =1 "
                strExec = strExec & " AND (E.event_type_id <> '00000002-0000-0000-0000-000000000000' OR E.event_type_id IS NULL);"
            End If
            Dim dsTable As New DataTable
            dsTable = gf_GetDataTable2(Session("cnGlobal"), strExec)
            gridSubmittals.DataSource = dsTable
            gridSubmittals.DataBind()

        Catch ex As Exception
            ' do nothing at this point
        End Try
    End Sub

    ''' <summary>
    ''' Records a user status change as a history row; users without the status right are refused,
    ''' and the previous index is restored.
    ''' </summary>
    Protected Sub ddlStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlStatus.SelectedIndexChanged
        ' The check applies only outside insert mode; the index restored here was stored by
        ' Page_Load on first load.
        If Session("Submittal")(2) = 0 And (Session("ActionMode") Is Nothing Or Session("ActionMode") = "") Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SecurityCheck", "javascript:SecurityStatus();", True)
            index = Me.ViewState("index")
            ddlStatus.SelectedIndex = index
            Exit Sub
        End If
        ' User changes are stored with is_system = 0, unlike the creation row from
        ' fp_Create_New_Record.
        Dim submittalStatusHistory As New submittal_status_history

        'Adding status history
        With submittalStatusHistory
            .submittal_status_history_id = Guid.NewGuid
            .user_id = Guid.Parse(Session("gs_user_id"))
            .submittal_id = Guid.Parse(Me.ViewState("SubmittalID").ToString)
            .status_id = Guid.Parse(ddlStatus.SelectedItem.Value)
            ' As in creation, the date is the client's day with the server's time of day.
            If Not Session("ClientDate") Is Nothing Then
                .status_date = New Date(CDate(Session("ClientDate")).Year, CDate(Session("ClientDate")).Month, CDate(Session("ClientDate")).Day, Date.Now.Hour, Date.Now.Minute, Date.Now.Second)
            Else
                .status_date = Date.Now
            End If
            .is_system = 0
            .ol_client_id = 1
            .Insert_submittal_status_history()
        End With
        fp_fillGridHistory()
    End Sub

    ''' <summary>
    ''' Deletes a history row, reselects a status that still exists in history, and saves the
    ''' submittal so its status matches.
    ''' </summary>
    Protected Sub Gridhistory_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles Gridhistory.DeleteCommand
        Try
            Dim varGUID As Guid
            varGUID = Guid.Parse(e.Item.Cells(0).Text)
            Dim submittal_status_history As New submittal_status_history
            submittal_status_history.Delete_submittal_status_history_Byissystem(varGUID)
            fp_fillGridHistory()

            ' With one row left, that row's status becomes current; the second cell is read as a
            ' status id.
            If Gridhistory.Items.Count = 1 Then
                Me.ddlStatus.SelectedValue = Gridhistory.Items(0).Cells(1).Text
            End If
            Dim varCheck As String
            ' If the selected status no longer appears in history, the first row's status is
            ' chosen; an empty result is treated as a count of 0.
            varCheck = "SELECT status_id from submittal_status_history WHERE submittal_id='" & Me.ViewState("SubmittalID") & "' and status_id='" & ddlStatus.SelectedValue & "'"
            varCheck = gf_ExecuteQueryScalar(varCheck, clsEvents.Connection)
            If varCheck = "" Then varCheck = "0"
            If CInt(varCheck) = 0 Then
                Me.ddlStatus.SelectedValue = Gridhistory.Items(0).Cells(1).Text
            End If


            ' Saving here writes the chosen status and the rest of the form back to the submittal.
            fp_Update_Existing_Record()


        Catch ex As Exception
            ' do nothing at this point
        End Try
    End Sub

    ''' <summary>
    ''' Assigning a project first saves and closes through donBtn_Click with no sender or event
    ''' arguments.
    ''' </summary>
    Protected Sub lnkbtnassignproject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnassignproject.Click
        donBtn_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Switches the form to the submittal id posted in the hidden field and reloads its contacts,
    ''' history and fields.
    ''' </summary>
    Protected Sub btnBindData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBindData.Click
        Me.ViewState("SubmittalID") = fp_SqlSafe(hdn_selected_subID.Value)
        fp_fillAssignedContacts()
        fp_fillGridHistory()
        fpfilldata()
    End Sub

    ''' <summary>
    ''' Closes this window and opens the project detail page in the opener's parent, only when a
    ''' project is set.
    ''' </summary>
    Protected Sub lnkbtnviewproject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnviewproject.Click
        If Me.ViewState("Project_ID").ToString <> "" Then
            Dim sJS As String = _
                "window.close(); window.opener.parent.location = '../Project/ProjectDetailView.aspx?"
            ' The project id is JavaScript-encoded because it goes inside a quoted script string.
            sJS += "pid=" & HttpUtility.JavaScriptStringEncode(Me.ViewState("Project_ID").ToString) & "&Page=Project';"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", sJS, True)
        End If
    End Sub
    ''' <summary>
    ''' Deletes the submittal, its contact and project links, and each event tied to it, then asks
    ''' the parent window to refresh.
    ''' </summary>
    Private Sub LnkDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkDel.Click
        Dim sub1 As New submittal
        Dim subcontct As New submittal_contact
        Dim subprj As New submittal_project
        ' This repeats the hdnDelSubmittal rules on the server: users without the own-record or
        ' other-record delete right are stopped according to whether they created the submittal.
        If (Session("Submittal")(4) = "0" And Session("gs_user_id") = Me.ViewState("created_by_id")) Or (Session("Submittal")(5) = "0" And Not (Session("gs_user_id") = Me.ViewState("created_by_id"))) Then Exit Sub

        sub1.Delete_submittal(Guid.Parse(Me.ViewState("SubmittalID").ToString))
        subcontct.Delete_submittal_contact_By_SubmittalID(Guid.Parse(Me.ViewState("SubmittalID").ToString))
        subprj.Delete_submittal_project_BySubmittalID(Guid.Parse(Me.ViewState("SubmittalID").ToString))

        Dim strexec As String
        ' Every event with this submittal id is deleted, the submittal's own event and any To Do
        ' alike.
        strexec = "SELECT event_id FROM event WHERE submittal_id='" & Me.ViewState("SubmittalID").ToString & "';"
        Dim dsTable As New DataTable
        dsTable = gf_GetDataTable2(Session("cnGlobal"), strexec)
        If Not dsTable Is Nothing AndAlso dsTable.Rows.Count > 0 Then
            Dim sEvent As New clsEvents
            For intRow As Integer = 0 To dsTable.Rows.Count - 1
                sEvent.DeleteEntry(dsTable.Rows(intRow)("event_id"))
            Next
        End If

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "_RefreshParent()", True)
    End Sub

    ''' <summary>
    ''' Sets the delete button on each contact row to either a rights message or a confirm prompt,
    ''' based on the flag at position 6.
    ''' </summary>
    Protected Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridContact.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
            If Session("Submittal")(6) = 0 Then
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal Contacts','Submittal');return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this Contact?');")
            End If
        End If
    End Sub

    Protected Sub lnkCreateToDo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCreateToDo.Click
        If lnkCreateToDo.Text = "Create Todo" Then
            fp_CreateToDo("ToDo")
        End If
    End Sub
    ''' <summary>
    ''' Creates a To Do or Submittal event for the submittal when none is stored in sEventID,
    ''' assigns the responsible user as attendee, saves the form, and links the current documents to
    ''' the new event.
    ''' </summary>
    Private Sub fp_CreateToDo(ByVal _type As String)
        ' A stored sEventID means an event already exists, so the whole method does nothing.
        If Not Me.ViewState("sEventID") & "" <> "" Then
            ' Both a planned date and a responsible user are required; without them the click does
            ' nothing.
            If txtPlanned.Text = "" Or (ddlResponsibleuser.SelectedItem.Text = "") Then
                Exit Sub
            End If
            Dim sEvent As New clsEvents
            Dim strExec As String

            With sEvent
                ' Project name and number are split from the "number:name" label; a label with no
                ' colon throws here, and this method has no Catch.
                If Me.ViewState("Project_ID") & "" <> "" Then
                    .ProjectID = Guid.Parse(Me.ViewState("Project_ID"))
                    .ProjectName = txtclcprojectnamefull.Text.Split(":")(1)
                    .ProjectNumber = txtclcprojectnamefull.Text.Split(":")(0)
                    .clc_project_name = .ProjectName        '<- Ugly fix
                    .clc_project_number = .ProjectNumber        '<- Ugly fix
                    .clc_project_name_full = txtclcprojectnamefull.Text
                End If
                .clc_eventstatus = "Pending"
                .ol_client_id = Session("gs_ol_client")
                .userid = Guid.Parse(Session("gs_user_id"))
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .Event_Title = "Submittal:"

                If _type = "ToDo" Then
                    .EventType = "To Do"
                Else
                    .EventType = "Submittal"
                End If

                ' Client date is the fallback; TryParse replaces it with the planned date when
                ' that parses.
                If Not Session("ClientDate") Is Nothing Then
                    sEvent.EventDate = Session("ClientDate").Date
                Else
                    sEvent.EventDate = Date.Now
                End If
                Date.TryParse(txtPlanned.Text, sEvent.EventDate)
                .EventStartTime = TimeOfDay
                .EventEndTime = TimeOfDay.AddHours(1)
                .EventHrs = 1
                .EventAllDay = False
                .IsEventRepeating = False
                .submittal_id = Guid.Parse(Me.ViewState("SubmittalID").ToString)

                ' The type id is looked up by name, and Guid.Parse fails if no type has that name.
                strExec = "SELECT event_type_id from event_type WHERE [name]='" & .EventType & "'"
                strExec = gf_ExecuteQueryScalar(strExec, clsEvents.Connection)
                .Event_Type_ID = Guid.Parse(strExec)


                .create_date = Date.Now()
                .GUIDevent_id = Guid.NewGuid()
                .SaveRecord("", "")

                ' The numeric event id is read back by the new GUID and used for the attendee and
                ' the document links.
                Me.ViewState("sEventID") = gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & sEvent.GUIDevent_id.ToString & "';", clsEvents.Connection)

                chkToDo.Checked = True
                chkToDo.Enabled = False
            End With
            'created record in Events for this Project, with this Todo as Current Assignee
            With New clsEvent_Attendees
                ' The responsible user becomes the attendee; the list value is the user id.
                .Event_id_Attendee = Convert.ToInt32(Me.ViewState("sEventID"))
                .clc_user_name_Attendee = ddlResponsibleuser.SelectedItem.Text
                .user_id_Attendee = ddlResponsibleuser.SelectedItem.Value
                .ol_client_id_Attendee = Session("gs_ol_client")
                .Insert_AssignProjectContactstoAsAttendee("Team")
            End With
            lnkCreateToDo.Text = "View Todo"

            'Delete logic for self todo record - start
            If _type = "ToDo" AndAlso Me.ViewState("SubmittalID").ToString <> String.Empty Then
                ' For To Do creation, the event id that this query returns for the submittal is
                ' deleted.
                Dim objClsEvents As New clsEvents
                strExec = gf_ExecuteQueryScalar("SELECT event_id FROM [event] " & _
                            "where submittal_id = '" & Me.ViewState("SubmittalID").ToString & "'", Session("cnGlobal"))
                If strExec <> String.Empty Then
                    objClsEvents.Event_id = CLng(strExec)
                    objClsEvents.Delete_Event()
                End If
            End If
            ' Saving runs before documents are linked, so a failed save still lets the links below
            ' run.
            fp_Update_Existing_Record()
            'Delete logic for self todo record - end
            dtDocs = Me.ViewState("dtDocs")
            ' dtDocs comes from the ViewState copy made by fp_fillAssignedDocuments, and each
            ' document is linked to the new event.
            For Each docsRow As Object In dtDocs.Rows
                'Insert document id into event_document table to link documents
                Dim sEvent_document As New event_document
                With sEvent_document
                    .document_id = docsRow("document_id")
                    .event_document_id = Guid.NewGuid
                    .ol_client_id = 1
                    .event_id = Convert.ToInt64(Me.ViewState("sEventID"))
                    .Insert_event_document()
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Does nothing; navigation to the To Do is done by the onclick script set in Page_Load.
    ''' </summary>
    Private Sub fp_ViewToDo()
    End Sub
    Protected Sub lnkViewToDo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkViewToDo.Click
        fp_ViewToDo()
    End Sub
    ''' <summary>
    ''' Starts a new submittal from the open form.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click


        ' Clearing the id first is required, because fp_Create_New_Record exits when an id is
        ' already stored.
        Me.ViewState("SubmittalID") = Nothing
        clear_Ctrls()

        If Session("Submittal")(9) = "0" Then
            fp_EnableCtrls()
        End If


        fp_Create_New_Record()

    End Sub

    ''' <summary>
    ''' Enables every editable control and grid, then runs the client function that restores the
    ''' assign links hidden by hdndisablelink.
    ''' </summary>
    Sub fp_EnableCtrls()

        gridContact.Enabled = True
        Gridhistory.Enabled = True
        gridSubmittals.Enabled = True
        lnkbtnAssignDoc.Enabled = True
        lnkbtnassignproject.Enabled = True

        txtCreatedDate.Enabled = True
        txtCreateTime.Enabled = True
        txtSbmittalno.Enabled = True
        ddlType.Enabled = True
        ddlStatus.Enabled = True
        txtdescription.Enabled = True
        txtCSICode.Enabled = True
        txtCSIName.Enabled = True
        txtColorSel.Enabled = True
        txtMatSel.Enabled = True
        txtReceived.Enabled = True
        txtReturned.Enabled = True
        txtReferred.Enabled = True
        txtReturnedGC.Enabled = True

        txtCopyReceived.Enabled = True
        txtCopyReturned.Enabled = True
        txtCopyReferred.Enabled = True
        txtCopyGC.Enabled = True

        txtPlanned.Enabled = True
        ddlSubmittedby.Enabled = True
        ddlResponsibleuser.Enabled = True
        txtReferredto.Enabled = True
        txtComments.Enabled = True
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RestoreLinks", "javascript:fp_restorelinks(); return false;", True)

    End Sub
    ''' <summary>
    ''' Sets each history row's delete button to a rights message or to the client
    ''' check_issystemStatus, based on the flag at position 8.
    ''' </summary>
    Private Sub Gridhistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles Gridhistory.ItemDataBound
        If e.Item.ItemType <> ListItemType.Header And e.Item.ItemType <> ListItemType.Footer Then
            If (Session("Submittal")(8) = "0") Then
                CType(e.Item.FindControl("btnDelHistory"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal Contacts','Submittal');return false;")
            Else
                CType(e.Item.FindControl("btnDelHistory"), ImageButton).Attributes.Add("onclick", "javascript: check_issystemStatus();")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same creation path as the To Do link, but with the Submittal event type.
    ''' </summary>
    Protected Sub lnkreceived_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkreceived.Click
        fp_CreateToDo("Submittal")
    End Sub
    ''' <summary>
    ''' The second cell is read as the document id and passed to Delete_event_document.
    ''' </summary>
    Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
        Try
            Dim DocumentId As Guid
            DocumentId = Guid.Parse(e.Item.Cells(1).Text)
            Dim varEventDoc As New event_document
            varEventDoc.Delete_event_document(DocumentId)
            'NOW BIND THE DATA, AGAIN
            fp_fillAssignedDocuments()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Sets the delete and edit scripts on each document row; cell 0 is read as the document id,
    ''' cell 2 as its path and cell 7 as its file type.
    ''' </summary>
    Private Sub gridDocs_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridDocs.ItemDataBound
        If e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header Then
            Exit Sub
        End If
        Dim varDocID As String = e.Item.Cells(0).Text
        Dim varPath As String = e.Item.Cells(2).Text
        'Set the alert message for the link image
        If (Session("Submittal")(7) = 0) Then
            CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal Docs','Submittal');return false;")
        Else
            CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this document?');")
        End If


        ' Email documents open the email info page; all others open the document info page with
        ' the path URL-encoded.
        If (e.Item.Cells(7).Text.ToUpper = "EMAIL") Then
            CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.location='../DocumentManagement/EmailInfo.aspx?Id=" & varDocID & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & "&cancel=" & Request.QueryString("cancel") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=550,width=820,left=80,top=109.5';")
        Else
            CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & varDocID & "&Page=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("LogPage"))) & "&cancel=" & Request.QueryString("cancel") & "&docPath=" & HttpUtility.UrlEncode(varPath) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
        End If

    End Sub
    ''' <summary>
    ''' Saves the uploaded file under the project or contact document folder, records it as a
    ''' document, links it to that project or contact and to the submittal's event, then refreshes
    ''' the documents grid.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim strDestinationPath As String
        ' The project folder is used before the contact folder; with neither set the path stays
        ' Nothing, and the Replace below throws into Page_Load's Catch.
        If Not String.IsNullOrEmpty(Session("pid")) Then
            strDestinationPath = Document.get_DocumentPath(Session("pid"), DocumentType.Project) & "Attached Docs/"

        ElseIf Not String.IsNullOrEmpty(Session("ContactId")) Then
            strDestinationPath = Document.get_DocumentPath(Session("ContactId"), DocumentType.Contact) & Session("ContactId") & "/" & "Attached Docs/"
        End If
        ' Forward slashes from get_DocumentPath are turned into backslashes for the file system.
        strDestinationPath = strDestinationPath.Replace("/", "\")
        If Not System.IO.Directory.Exists(strDestinationPath) Then
            System.IO.Directory.CreateDirectory(strDestinationPath)
        End If
        Dim destinationInfo As New System.IO.DirectoryInfo(strDestinationPath)
        Try
            gp_ApplyFolderPermission(destinationInfo)
        Catch ex As Exception

        End Try
        ' Only a missing file with an empty name is refused; any other posted file goes on to
        ' SaveAs.
        If Not fileUploaddocument.HasFile Then
            If fileUploaddocument.FileName.ToString = "" Then

                Alert.Show("Please select a file.")
                Exit Sub
            End If
        End If

        ' A file with the same name in the folder is written over.
        fileUploaddocument.SaveAs(strDestinationPath & fileUploaddocument.FileName)
        fileUploaddocument.PostedFile.InputStream.Dispose()
        gp_ApplyFolderFilePermission(strDestinationPath & fileUploaddocument.FileName)


        Try

            Dim strProjectID As String = ""
            Dim strContactID As String = ""

            ' The same project-before-contact order decides which link row is made below.
            If Session("pid") <> Nothing Then
                strProjectID = Session("pid")
            ElseIf Session("ContactId") <> Nothing Then
                strContactID = Session("ContactId")
            End If
            Dim doc As New Document

            With doc
                .document_id = Guid.NewGuid
                .file_name = fileUploaddocument.FileName.ToString
                .create_date = Date.Now
                Try
                    .modify_date = AOCulture.gf_ConvertToSystemDate(System.IO.File.GetLastWriteTime(strDestinationPath & fileUploaddocument.FileName))
                Catch ex As Exception
                    .modify_date = Date.Now
                End Try
                .title = fileUploaddocument.FileName.ToString
                Try
                    .document_date = AOCulture.gf_ConvertToSystemDate(System.IO.File.GetLastWriteTime(strDestinationPath & fileUploaddocument.FileName))
                Catch ex As Exception
                    .document_date = Date.Now
                End Try

                Dim strDocPath As String
                strDocPath = strDestinationPath & fileUploaddocument.FileName
                If Not String.IsNullOrEmpty(strProjectID) Then
                    .clc_project_id = Guid.Parse(strProjectID)
                    .clc_project_number = Session("pnum")
                    .clc_project_name = Session("pname")
                End If

                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                .last_viewed_date = Date.Now
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = strDocPath.Replace("/", "\")
                .file_name = fileUploaddocument.FileName.ToString
                .file_unc_path = strDocPath.Replace("/", "\")
                .is_link = 0

                ' Only the extension is used, so "plan.pdf" gives "pdf" to the type lookup.
                Dim fi As System.IO.FileInfo = New System.IO.FileInfo(.file_name)
                Dim prefDocumentTypeId As String
                prefDocumentTypeId = pref_document_type.gf_GetDocType(fi.Extension.TrimStart("."c), False)

                ' An unknown extension stores the empty GUID instead of stopping the upload.
                If prefDocumentTypeId <> "" Then 'this line makes built-in defaults or erroneous prefix choices not abort the entire function
                    .clc_file_type_id = Guid.Parse(prefDocumentTypeId)
                    Dim strExec As String = "SELECT ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    Dim datatab As New DataTable

                    datatab = gf_GetDataTable2(Session("cnGlobal"), strExec)

                    'insert extension into document - WebClcFileType
                    If Not datatab Is Nothing Then
                        ' The type name and icon come from the matching pref_document_type row.
                        .clc_file_type = datatab.Rows(0)("ext_type")
                        'now insert IMAGE into document - WebClcFileTypeIcon
                        .clc_file_type_icon = datatab.Rows(0)("clc_image_scaled")
                    End If

                Else
                    .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                End If

                .clc_file_ext = System.IO.Path.GetExtension(strDestinationPath & fileUploaddocument.FileName)
                .is_folder = 0

                .Insert_document()
            End With

            ' A document gets a project link or a contact link, never both.
            If Not strProjectID = "" Then

                Dim varDocPro As New document_project
                With varDocPro
                    .document_project_id = Guid.NewGuid
                    .document_id = doc.document_id
                    .project_id = Guid.Parse(strProjectID)
                    .ol_client_id = doc.ol_client_id
                    .Insert_document_project()
                End With

            ElseIf strContactID <> "" Then

                Dim varDocContact As New document_contact
                With varDocContact
                    .document_contact_id = Guid.NewGuid
                    .document_id = doc.document_id
                    .contact_id = Guid.Parse(strContactID)
                    .ol_client_id = doc.ol_client_id
                    .Insert_document_contact()
                End With
            End If

            ' Every upload is also linked to the submittal's event, which makes it show in the
            ' grid that fp_fillAssignedDocuments binds.
            Dim varEventDoc As New event_document
            With varEventDoc
                .document_id = doc.document_id
                .event_id = Long.Parse(Me.ViewState("eventId"))
                .ol_client_id = 1
                .event_document_id = Guid.NewGuid
                .Insert_event_document()
            End With

            fp_fillAssignedDocuments()
        Catch ex As Exception
            'do nothing at this point
        End Try

    End Sub

End Class

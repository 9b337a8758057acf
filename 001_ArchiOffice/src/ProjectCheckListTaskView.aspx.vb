Imports System.Data.SqlClient
Imports ArchiOffice.AOCulture

''' <summary>
''' Code-behind for the task detail popup. On first load it fills the task fields and two assignment
''' grids for the task named in the query string. On postback it saves edits and assignment changes,
''' deletes the task, or creates or removes the task's calendar To Do.
''' </summary>
Public Class ProjectCheckListTaskView
    Inherits System.Web.UI.Page

#Region " Declarations "
    ''' <summary>
    ''' Holds user id text to employee name for each checked project team row. IsProjectTeamAssigned
    ''' fills it and fp_SaveToDo reads it to add attendees. A new page instance is built per
    ''' request, so it starts empty on every postback. Hashtable.Add throws if the same key is added
    ''' twice.
    ''' </summary>
    Private ListofUserID As New Hashtable
    ''' <summary>
    ''' Holds contact id text to contact name for each checked contact row, filled and read the same
    ''' way as ListofUserID.
    ''' </summary>
    Private ListofContactID As New Hashtable
    ''' <summary>
    ''' Only IsProjectTeamAssigned sets this, and only when a project team row is checked. Checked
    ''' contacts alone leave it False.
    ''' </summary>
    Public flag_assignedUser As Boolean = False
    Public todo_id As Integer

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored session ID and the live one means the session is gone.
        ' Response.End stops the request here, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack() = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on every request, postbacks included, so the client
        ' always has them.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then

            'Get current security - if pieces not here, go get 'em
            If Session("ProjectSec") Is Nothing Then Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)

            'get User rights
            If Session("ProjectSec")(15) = "0" Then
                ' Element 15 of the cached Projects security decides the hidden flag. "0" gives
                ' "0" and any other value gives "1".
                hdnDelTask.Value = "0"
            Else
                hdnDelTask.Value = "1"
            End If

            'Get the Task Id passed
            Me.ViewState("Task_Id") = Request.QueryString("Task_Id")
            ' Task_Id is stored in ViewState before the fill methods run, because every one of
            ' their queries is built from it. PhaseId is kept in a hidden field so it survives
            ' postbacks for the save and delete recalculations.
            hdnPhaseId.Value = Request.QueryString("PhaseId")
            ' The controls and grids are bound only on first load. On postback the grid rows and
            ' checkboxes are rebuilt from view state, which is what btdone_Click and
            ' IsProjectTeamAssigned read.
            fp_FillControls()
            fp_FillGrid()
            fp_FillGridproj()
            ' fp_IsToDoExists also writes the task's event id into hdnEventTODOID. That string is
            ' then passed to fp_MakeVisibleTODO, which implicitly converts it to Integer.
            If fp_IsToDoExists() Then
                fp_MakeVisibleTODO(hdnEventTODOID.Value)
            End If

            hdnNewDate.Value = Today.ToShortDateString()
        Else
            'Remove date format hidden value fields so pagemethod return works correctly.
            gf_RemoveFormat(AOCulture.Format.AODate, hdnActualEndDate, txtstart, txtend, txtactstart, txtactend, txtactend)
        End If
        ' Runs on every request. It pairs with gf_RemoveFormat above and gf_ApplyFormat in
        ' Page_PreRender.
        Call AOCulture.gf_AddDateFormatInfo(Me)

    End Sub

    ''' <summary>
    ''' Lists every contact on the current project, with chk 1 when a project_task_contact row links
    ''' that contact to this task and 0 otherwise. The task_id test sits in the ON clause, so
    ''' unlinked contacts still appear, with a NULL link id. Example: contacts A and B with only A
    ''' linked gives A chk 1 and B chk 0. Single quotes in Task_Id are doubled before concatenation.
    ''' </summary>
    Private Sub fp_FillGrid()

        Dim dt As New DataTable
        Dim selectSQL As String

        'Query to populate contacts in gridview
        selectSQL = "SELECT project_task_contact_id, project_contact.contact_id, project_contact.contact_role, " & _
                    "contact.contact_name, " & _
                    "CASE " & _
                    "WHEN project_task_contact.project_task_contact_id IS NULL " & _
                    "THEN 0 ELSE 1 END  As chk " & _
                    "FROM project_contact INNER JOIN contact ON project_contact.contact_id = contact.contact_id " & _
                    "LEFT OUTER JOIN project_task_contact " & _
                    "ON contact.contact_id = project_task_contact.contact_id " & _
                    "AND task_id = '" & Replace(CStr(Me.ViewState("Task_Id")), "'", "''") & _
                    "' WHERE project_id = '" & Session("pid") & "'"

        'Populate contacts in gridview
        dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), selectSQL)
        ' Rows of this grid are later read through chkAssign, lblContact_id and hdnPTCId in
        ' btdone_Click and IsProjectTeamAssigned.
        gridcontact.DataSource = dt
        gridcontact.DataBind()

    End Sub

    ''' <summary>
    ''' Same pattern as fp_FillGrid, but for project_member users. chk is 1 when a project_task_user
    ''' row links that user to this task, and unlinked members remain through the LEFT OUTER JOIN.
    ''' </summary>
    Private Sub fp_FillGridproj()

        Dim dt As New DataTable
        Dim selectSQL As String

        'Query to populate project team memeber in gridview
        selectSQL = "SELECT project_task_user.project_task_user_id,user_table.user_id,user_table.clc_user_name,project_member.member_role, " & _
                    "CASE " & _
                    "WHEN project_task_user.project_task_user_id IS NULL " & _
                    "THEN 0 ELSE 1 END As chk " & _
                    "FROM user_table INNER JOIN project_member " & _
                    "ON user_table.user_id = project_member.user_id " & _
                    "LEFT OUTER JOIN project_task_user " & _
                    "ON user_table.user_id =project_task_user.user_id " & _
                    "AND task_id = '" & Replace(CStr(Me.ViewState("Task_Id")), "'", "''") & _
                    "' WHERE project_id = '" & Session("pid") & "'"

        'Populate project team user in gridview
        dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), selectSQL)
        ' btdone_Click and IsProjectTeamAssigned read these rows through chkprjAssign, lbluser_id,
        ' lblproject_task_user_id and lblemployee.
        gridprojectteam.DataSource = dt
        gridprojectteam.DataBind()

    End Sub

    ''' <summary>
    ''' Loads one task row joined to its project, phase and type, plus per-task time_expense totals.
    ''' The totals are hours, amount, earliest slip date as actual start and latest slip date as
    ''' actual end. Variance days are DATEDIFF(dd, budget, actual), so a budget start of 1 March
    ''' with a first slip on 4 March gives 3.
    ''' </summary>
    Private Sub fp_FillControls()

        Dim sn As SQLNative
        sn = New SQLNative
        Dim sqlQuery As String
        Dim sqlReader As SqlClient.SqlDataReader

        sqlQuery = "SELECT project_task.task,project.project_id,project.project_number,project.project_name,project_task.status,project_phase.phase_name,project_task_type.description," & _
                   "project_task.budget_start_date,project_task.budget_complete_date,project_task.budget_amount,project_task.budget_hours," & _
                   "LSD As clc_actual_start_date, HSD As clc_actual_complete_date, a_hrs As clc_actual_hours, " & _
                   " CASE WHEN project_task.budget_start_date IS NULL OR LSD IS NULL THEN '' ELSE " & _
                   " Datediff (dd,  project_task.budget_start_date, LSD) END as clc_variance_start_date,  " & _
                   " CASE WHEN project_task.budget_complete_date IS NULL OR HSD IS NULL THEN '' ELSE " & _
                   " Datediff (dd,  project_task.budget_complete_date, HSD) END as clc_variance_complete_date," & _
                   " a_amt As clc_actual_amount, project_task.clc_variance_hours," & _
                   "project_task.clc_variance_amount,project_task.clc_percent_complete_actual," & _
                   "project_task.percent_complete_estimated,project_task.task_comment, project_task.parent_id " & _
                    "from project_task  LEFT JOIN project ON project_task.project_id=project.project_id LEFT JOIN " & _
                    "project_phase ON project_task.phase_id=project_phase.project_phase_id LEFT JOIN project_task_type ON " & _
                    "project_task.project_task_type_id=project_task_type.project_task_type_id LEFT JOIN (SELECT " & _
                    "task_id, SUM(ISNULL(hours, 0)) As a_hrs, SUM(ISNULL(total, 0)) As a_amt, MIN(slip_date) As LSD, " & _
                    "MAX(slip_date) As HSD FROM time_expense GROUP BY task_id) TE ON  project_task.project_task_id = " & _
                    "TE.task_id  where project_task.project_task_id='" & Replace(CStr(Me.ViewState("Task_Id")), "'", "''") & "';"
        ' The reader is opened before the Try. If ExecuteSqlReader throws there is nothing to
        ' close, and once it exists the Finally always closes it.
        sqlReader = sn.ExecuteSqlReader(sqlQuery)
        Try


        ' An unknown Task_Id returns no rows and leaves every control unchanged.
        If sqlReader.HasRows Then
            sqlReader.Read()
            ' The parent id is kept in ViewState so it is still available on later postbacks.
            Me.ViewState("Task_Parent_Id") = sqlReader("parent_id").ToString

            txtTask.Text = sqlReader("task").ToString
            ' Shown as "number: name", for example "2041: Library".
            txtProject.Text = sqlReader("project_number").ToString & ": " & sqlReader("project_name").ToString
            lblStatus.Text = sqlReader("status").ToString
            txtPhase.Text = sqlReader("phase_name").ToString
            txttype.Text = sqlReader("description").ToString

            ' A date shows only when the text parses as a date. .Date drops the time part, and
            ' anything else gives an empty box. The same rule applies to the other date fields.
            txtstart.Text = If(IsDate(sqlReader("budget_start_date").ToString), CDate(sqlReader("budget_start_date").ToString).Date, String.Empty)
            txtend.Text = If(IsDate(sqlReader("budget_complete_date").ToString), CDate(sqlReader("budget_complete_date").ToString).Date, String.Empty)
            txtamount.Text = sqlReader("budget_amount").ToString
            ' If() is short-circuiting, so CType never runs on a NULL. Non-empty hours are shown
            ' with two decimals, for example 7.5 becomes 7.50.
            txthrs.Text = If(IsDBNull(sqlReader("budget_hours")) Or sqlReader("budget_hours").ToString = String.Empty, String.Empty, Strings.FormatNumber(CType(sqlReader("budget_hours"), Decimal), 2).ToString)

            txtactstart.Text = If(IsDate(sqlReader("clc_actual_start_date").ToString), CDate(sqlReader("clc_actual_start_date").ToString).Date, String.Empty)
            ' The actual end date always goes to the hidden field. The visible box gets it only
            ' when the status is Completed.
            hdnActualEndDate.Value = If(IsDate(sqlReader("clc_actual_complete_date").ToString), CDate(sqlReader("clc_actual_complete_date").ToString).Date, String.Empty)

            If lblStatus.Text = "Completed" Then
                txtactend.Text = If(IsDate(sqlReader("clc_actual_complete_date").ToString), CDate(sqlReader("clc_actual_complete_date").ToString).Date, String.Empty)
            End If

            txtacthrs.Text = If(IsDBNull(sqlReader("clc_actual_hours")) Or sqlReader("clc_actual_hours").ToString = String.Empty, String.Empty, Strings.FormatNumber(CType(sqlReader("clc_actual_hours"), Decimal), 2).ToString)

            txtactamt.Text = sqlReader("clc_actual_amount").ToString
            txtvstrat.Text = sqlReader("clc_variance_start_date").ToString

            hdnVarianceEndDate.Value = sqlReader("clc_variance_complete_date").ToString
            ' As with the end date, the completion variance is always kept in the hidden field but
            ' shown only for Completed tasks.
            If lblStatus.Text = "Completed" Then
                txtvsend.Text = sqlReader("clc_variance_complete_date").ToString
            End If
            
            ' Hours variance is budget minus actual, so 10.00 budget and 7.50 actual gives 2.5.
            ' With no slips the actual box is empty, and the variance then equals the budget text.
            If IsNumeric(txtacthrs.Text) AndAlso IsNumeric(txthrs.Text) Then
                txtvhrs.Text = CDbl(txthrs.Text) - CDbl(txtacthrs.Text)
            Else
                txtvhrs.Text = txthrs.Text
            End If

            ' Amount variance follows the same rule. When the budget amount is not numeric,
            ' txtvamt is left as it was.
            If IsNumeric(txtactamt.Text) AndAlso IsNumeric(txtamount.Text) Then
                txtvamt.Text = CDbl(txtamount.Text) - CDbl(txtactamt.Text)
            ElseIf IsNumeric(txtamount.Text) Then
                txtvamt.Text = txtamount.Text
            End If


            ' Percentages are stored as fractions and shown scaled with a suffix, for example 0.25
            ' becomes "25 %". btdone_Click reverses this.
            If Not sqlReader("clc_percent_complete_actual").ToString = String.Empty Then
                If IsNumeric(sqlReader("clc_percent_complete_actual")) Then
                    txtactual.Text = CDbl(sqlReader("clc_percent_complete_actual")) * 100
                    txtactual.Text &= " %"
                End If
            End If
            If Not sqlReader("percent_complete_estimated").ToString = String.Empty Then
                If IsNumeric(sqlReader("percent_complete_estimated")) Then
                    txtestimated.Text = CDbl(sqlReader("percent_complete_estimated")) * 100
                    txtestimated.Text &= " %"
                End If
            End If
            txtdescription.Text = sqlReader("task_comment").ToString

        End If
        Finally
            ' Runs whether or not a row was read.
            sqlReader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Copies the edited fields into a project_task, saves it and recalculates the phase. It then
    ''' adds or removes task contact and user links to match the checkboxes, updates the task
    ''' status, and closes the popup while refreshing the opener's Tasks list.
    ''' </summary>
    Protected Sub btdone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btdone.Click

        Dim lclsTask As New project_task
        Dim iPercent As String
        'Populate the task with values from the checklist

        If Not txtTask.Text = "" Then
            ' The task's name is set only when the box is non-empty.
            lclsTask.task = txtTask.Text
        End If
        ' Dates are parsed only when the box has non-blank text. Blank boxes leave the task's date
        ' members untouched.
        If Not String.IsNullOrEmpty(txtstart.Text.Trim()) Then _
                                    Date.TryParse(txtstart.Text, lclsTask.budget_start_date)
        If Not String.IsNullOrEmpty(txtend.Text.Trim()) Then _
                                            Date.TryParse(txtend.Text.Trim(), lclsTask.budget_complete_date)

        ' Non-numeric or blank hours and amounts are saved as 0.
        If IsNumeric(txthrs.Text) Then
            lclsTask.budget_hours = CDbl(txthrs.Text)
        Else
            lclsTask.budget_hours = 0
        End If

        If IsNumeric(txtamount.Text) Then
            lclsTask.budget_amount = CDbl(txtamount.Text)
        Else
            lclsTask.budget_amount = 0
        End If

        ' The box holds the "25 %" form written by fp_FillControls. Removing "%" and trimming
        ' gives "25", which is stored as 0.25. Non-numeric text leaves the member unset.
        iPercent = txtestimated.Text
        iPercent = iPercent.Replace("%", "")
        iPercent = iPercent.Trim()
        If IsNumeric(iPercent) Then
            lclsTask.percent_complete_estimated = CDbl(iPercent) / 100
        End If

        ' hdnlabelChgd must hold text CBool accepts, such as "True", "False" or a number. Only
        ' then is the status taken from hdnStatus. Completed records the current user and today as
        ' the done date, and other statuses clear both. The task's event, if one exists, is passed
        ' to MarkProgressDone either way.
        If CBool(hdnlabelChgd.Value) Then
            Dim lclsEvent As New clsEvents
            lclsTask.status = hdnStatus.Value
            If lclsTask.status = "Completed" Then
                lclsTask.completed_by_id = System.Guid.Parse(Session("gs_user_id"))
                lclsEvent.progress_done_date = Today
            Else
                lclsTask.completed_by_id = Nothing
                lclsEvent.progress_done_date = Nothing
            End If
            Dim Pdoneid As String
            Pdoneid = lclsEvent.GetEventIdFromTaskId(Me.ViewState("Task_Id"))
            If Pdoneid <> String.Empty Then
                lclsEvent.MarkProgressDone(Pdoneid)
            End If
        End If

        ' The comment is always copied, so an emptied box clears it.
        lclsTask.task_comment = txtdescription.Text

        ' The save runs before the phase recalculations so they work from the new values.
        lclsTask.Update_project_task(Guid.Parse(Me.ViewState("Task_Id")))
        'Update phase
        If hdnPhaseId.Value.ToString() <> "" Then project_phase.fp_CalcProgress(hdnPhaseId.Value.ToString())
        ' Both phase recalculations are skipped when the page was opened without a PhaseId.
        If hdnPhaseId.Value.ToString() <> "" Then project_task.fp_RecalcTasks(hdnPhaseId.Value.Trim())

        'Add and remove project team contact and member role
        Dim row As GridViewRow
        Dim chk As CheckBox

        'Asssigned contact
        For Each row In gridcontact.Rows

            chk = CType(row.FindControl("chkAssign"), CheckBox)
            Dim dbClass = New project_task_contact

            ' A row is changed only when its checkbox disagrees with CheckRecExistance. Checked
            ' with no link inserts a link with a new GUID. Unchecked with a link deletes by the
            ' link id bound in hdnPTCId.
            If Not (chk.Checked = dbClass.CheckRecExistance(Me.ViewState("Task_Id"), CType(row.FindControl("lblContact_id"), Label).Text)) Then

                If chk.Checked Then
                    dbClass.project_task_contact_id = System.Guid.NewGuid
                    dbClass.contact_id = System.Guid.Parse(CType(row.FindControl("lblContact_id"), Label).Text)
                    dbClass.task_id = System.Guid.Parse(Me.ViewState("Task_Id"))
                    dbClass.ol_client_id = 1
                    dbClass.Insert_project_task_contact()
                Else
                    dbClass.Delete_project_task_contact(System.Guid.Parse(CType(row.FindControl("hdnPTCId"), HiddenField).Value))
                End If
            End If


        Next

        'Asssigned project team member
        For Each row In gridprojectteam.Rows

            Dim chk1 As CheckBox
            chk1 = CType(row.FindControl("chkprjAssign"), CheckBox)
            Dim dbClass = New project_task_user
            ' A user link is inserted only when the row is checked and CheckRecExistance returns
            ' True. It is deleted only when the row is unchecked and CheckRecExistance returns
            ' False. The delete uses the link id bound in lblproject_task_user_id.
            If chk1.Checked Then
                If dbClass.CheckRecExistance(System.Guid.Parse(Me.ViewState("Task_Id")), System.Guid.Parse((CType(row.FindControl("lbluser_id"), Label).Text))) Then
                    dbClass.project_task_user_id = System.Guid.NewGuid
                    dbClass.user_id = System.Guid.Parse(CType(row.FindControl("lbluser_id"), Label).Text)
                    dbClass.task_id = System.Guid.Parse(Me.ViewState("Task_Id"))
                    dbClass.ol_client_id = 1
                    dbClass.Insert_project_task_user()
                End If

            Else
                If Not dbClass.CheckRecExistance(System.Guid.Parse(Me.ViewState("Task_Id")), System.Guid.Parse(CType(row.FindControl("lbluser_id"), Label).Text)) Then
                    dbClass.Delete_project_task_user(System.Guid.Parse(CType(row.FindControl("lblproject_task_user_id"), Label).Text))
                End If
            End If
        Next
        ' Runs after the links are saved. The opener page must define refreshPage for the startup
        ' script to work.
        lclsTask.UpdateTaskStatus(Me.ViewState("Task_Id").ToString())
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();window.opener.window.refreshPage('Tasks');", True)
   
    End Sub

    ''' <summary>
    ''' Creates a To Do calendar event for this task and adds the checked team members and contacts
    ''' as attendees. The attendee lists come from IsProjectTeamAssigned, which both callers run
    ''' first. Any exception is caught and reported as one alert, and earlier writes are not undone.
    ''' </summary>
    Public Sub fp_SaveToDo()
        Try
            Dim lclsEvent As New clsEvents
            '-- Get max even_id. when there is no events in the database then 
            '-- event id is 1 or event_id=max+1
            Dim sMaxEventID As String = gf_ExecuteQueryScalar("Select MAX(event_id) from event", clsEvents.Connection())

            With lclsEvent
                ' The new id is the current maximum plus one, and an empty result from an empty
                ' table gives 1. For example, a maximum of 41 gives 42.
                .Event_id = If(sMaxEventID = String.Empty, 1, CInt(sMaxEventID) + 1)
                .ProjectID = System.Guid.Parse(Session("pid"))
                .ProjectName = Session("pname").ToString()
                .Event_Title = txtTask.Text
                .EventType = "To Do"
                ' The event type is looked up by the name 'To Do'. If no row matches, Guid.Parse
                ' throws and the Catch reports the failure.
                .Event_Type_ID = System.Guid.Parse(gf_ExecuteQueryScalar("select event_type_id from event_type where name='To Do'", clsEvents.Connection()))
                .task_id = System.Guid.Parse(Me.ViewState("Task_Id").ToString())
                ' Maps task status to event status: Not Applicable becomes Pending and the task
                ' itself is saved as Pending, Completed becomes Done, and any other status is
                ' copied as is.
                If lblStatus.Text IsNot Nothing AndAlso lblStatus.Text = "Not Applicable" Then
                    .clc_eventstatus = "Pending"
                    Dim lclsTask As New project_task
                    lclsTask.status = "Pending"
                    lclsTask.project_task_id = System.Guid.Parse(Me.ViewState("Task_Id"))
                    lclsTask.Update_project_task(System.Guid.Parse(Me.ViewState("Task_Id")))
                ElseIf lblStatus.Text IsNot Nothing AndAlso lblStatus.Text = "Completed" Then
                    .clc_eventstatus = "Done"
                Else
                    .clc_eventstatus = lblStatus.Text
                End If

                ' A blank or invalid start date is replaced with today and written back to the
                ' box. The event date and create date both come from it.
                If Not IsDate(txtstart.Text) Then _
                                        txtstart.Text = Today()
                .EventDate = CDate(txtstart.Text)
                .StartDate = Nothing
                .EndDate = Nothing
                .EventStartTime = "12:00 AM"
                .EventEndTime = "12:00 AM"
                .create_date = CDate(txtstart.Text)
                .IsEventRepeating = True
                .clc_flag_outlook = 1
                .ol_client_id = 1
                .duration = 24
                ' The event is an all-day entry on the start date, with midnight start and end
                ' times.
                .EventAllDay = True
                .created_by_id = System.Guid.Parse(Session("gs_user_id").ToString())
                .SaveRecord("", "")
            End With

            'Set attendees on calendar when attendee is assigned to task
            Dim listitem As DictionaryEntry
            ' Team members are added with "Team" and contacts with "". Both use the id text and
            ' display name collected from the grids.
            For Each listitem In ListofUserID
                Dim lclsEvent_Attendees As New clsEvent_Attendees With {.Event_id_Attendee = CInt(lclsEvent.Event_id)}

                With lclsEvent_Attendees
                    .user_id_Attendee = listitem.Key
                    .clc_user_name_Attendee = listitem.Value
                    .Insert_AssignProjectContactstoAsAttendee("Team")
                End With

            Next
            'Set attendees on calendar when attendee is assigned to task
            For Each listitem In ListofContactID
                Dim lclsEvent_Attendees As New clsEvent_Attendees With {.Event_id_Attendee = CInt(lclsEvent.Event_id)}

                With lclsEvent_Attendees
                    .contact_id_Attendee = listitem.Key
                    .clc_user_name_Attendee = listitem.Value
                    .Insert_AssignProjectContactstoAsAttendee("")
                End With
            Next
            ' Shows the link to the new event. Reloading the fields then picks up a status changed
            ' from Not Applicable to Pending.
            fp_MakeVisibleTODO(lclsEvent.Event_id)
            fp_FillControls()

        Catch ex As Exception
            Alert.Show("The To Do could not be created.")
        End Try

    End Sub

    ''' <summary>
    ''' Marks the To Do as present for the client, ticks the checkbox, and points the view link at
    ''' the calendar detail page for the given event id, opening in a new window. It has no return
    ''' type and returns nothing the callers use.
    ''' </summary>
    Public Function fp_MakeVisibleTODO(ByVal todo_id As Integer)
        hdnEventTOIDexits.Value = "true"
        chkbox.Checked = True
        lnkViewToDo.Visible = True
        lnkViewToDo.Attributes.Add("target", "_blank")
        lnkViewToDo.Attributes.Add("href", "../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & todo_id & "&Page=TaskDetailView")
    End Function

    ''' <summary>
    ''' Runs the given SQL as a scalar query on the events connection and returns its single value
    ''' as a string.
    ''' </summary>
    Public Function fp_GetUserName(ByVal sSql As String) As String
        fp_GetUserName = gf_ExecuteQueryScalar(sSql, clsEvents.Connection())
    End Function

    Protected Sub cmd_delete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmd_delete.Click
        fp_deleteTask()
    End Sub

    ''' <summary>
    ''' Refuses to delete a task that any time_expense row references. The count is compared as
    ''' text, so "3" shows the alert and exits before the closing script is registered, and the
    ''' popup stays open.
    ''' </summary>
    Public Sub fp_deleteTask()
        Dim lclsTask As New project_task
        Dim count As String = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM time_expense WHERE task_id = '" _
                                              & Replace(Me.ViewState("Task_Id").ToString, "'", "''") & "'", System.Web.HttpContext.Current.Session("cnGlobal"))

        If count <> "0" Then
            Response.Write("<script language='javascript'> { alert('This Task cannot be deleted as it is already in use by slips for this project.') } </script>")
            Exit Sub
        Else
            If lclsTask.Delete_project_task(System.Guid.Parse(Me.ViewState("Task_Id"))) Then
                ' Concatenating "" turns a Nothing value into "", so only a real phase id triggers
                ' the recalculation of its budget hours and progress.
                If Not hdnPhaseId.Value & "" = "" Then
                    project_phase.gf_SetPhaseTaskBudHours(System.Guid.Parse(hdnPhaseId.Value.ToString()))
                    project_phase.fp_CalcProgress(hdnPhaseId.Value.ToString())
                End If
                Response.Write("<script language='javascript'> { alert('Record Deleted Successfully') } </script>")
            End If
        End If
        ' The popup close and opener refresh are registered even when Delete_project_task returns
        ' False.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();window.opener.window.refreshPage('Tasks');", True)

    End Sub

    Protected Sub lnkdelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkdelete.Click
        fp_deleteTask()
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Formats are applied just before rendering. Page_Load strips the date formats on
        ' postback, so the server code works with plain values in between.
        gf_ApplyFormat(AOCulture.Format.AOCurrency, txtamount, txtactamt, txtvamt)
        gf_ApplyFormat(AOCulture.Format.AODate, hdnActualEndDate, txtstart, txtend, txtactstart, txtactend, txtactend)
    End Sub

    Protected Sub lnkToDo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkToDo.Click
        ' A To Do is created only when at least one project team member is checked. Checked
        ' contacts alone are not enough.
        If IsProjectTeamAssigned() Then
            fp_SaveToDo()
        Else
            Alert.Show("You need to make someone responsible for this task before a To Do can be created.")
        End If
    End Sub

    ''' <summary>
    ''' Walks both grids and fills ListofContactID and ListofUserID with the checked rows. It
    ''' returns True only when a team member row is checked. Calling it twice in one request would
    ''' add the same keys again and throw.
    ''' </summary>
    Public Function IsProjectTeamAssigned() As Boolean
        Dim row As GridViewRow

        For Each row In gridcontact.Rows
            If CType(row.FindControl("chkAssign"), CheckBox).Checked Then
                ListofContactID.Add(CType(row.FindControl("lblContact_id"), Label).Text, CType(row.FindControl("lblContact"), Label).Text)
            End If
        Next

        For Each row In gridprojectteam.Rows
            If CType(row.FindControl("chkprjAssign"), CheckBox).Checked Then
                flag_assignedUser = True
                ListofUserID.Add(CType(row.FindControl("lbluser_id"), Label).Text, CType(row.FindControl("lblemployee"), Label).Text)
            End If
        Next

        Return flag_assignedUser
    End Function

    ''' <summary>
    ''' Stores the task's event id in hdnEventTODOID as a side effect. An empty id means the task
    ''' has no To Do.
    ''' </summary>
    Public Function fp_IsToDoExists() As Boolean
        Dim lclsEvent As New clsEvents
        hdnEventTODOID.Value = lclsEvent.GetEventIdFromTaskId(Me.ViewState("Task_Id"))
        If hdnEventTODOID.Value = String.Empty Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Sub chkbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkbox.CheckedChanged
        ' And does not short-circuit, so IsProjectTeamAssigned runs even when the box is
        ' unchecked. Checked with a team member saves a To Do, unchecked deletes it, and checked
        ' with no one assigned reverts the box and alerts.
        If chkbox.Checked = True And IsProjectTeamAssigned() Then
            fp_SaveToDo()
        ElseIf Not chkbox.Checked Then
            fp_deleteToDO()
        Else
            chkbox.Checked = False
            Alert.Show("You need to make someone responsible for this task before a To Do can be created.")
        End If
    End Sub

    Protected Sub btnDelToDo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelToDo.Click
        fp_deleteToDO()
    End Sub

    ''' <summary>
    ''' Looks up the event id from the task again instead of trusting hdnEventTODOID. It then
    ''' deletes that event and resets the checkbox, link and hidden fields to the no-To-Do state.
    ''' </summary>
    Public Sub fp_deleteToDO()

        Dim lclsEvent As New clsEvents()

        'Delete the To Do of this task and hide its view link
        Dim sEventID As String = lclsEvent.GetEventIdFromTaskId(Me.ViewState("Task_Id"))
        lclsEvent.DeleteEntry(sEventID)
        chkbox.Checked = False
        lnkViewToDo.Visible = False

        hdnEventTODOID.Value = ""
        hdnEventTOIDexits.Value = "false"

    End Sub

End Class

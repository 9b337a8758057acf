Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO.File
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports BQTimeLock2016Netx64.TimeLock


Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page



#Region "fills the Text boxes for project misc record"

    ' *************************************************************************************************
    ' fp_FillMiscControls: Will fill out the Text box 
    '
    ' TABLES: project_misc
    '
    ' CREATED: 9/10/09
    ' MODIFIED: 06/11/09
    ' 
    ' *************************************************************************************************

    Private Sub fp_FillMiscControls()
        ' Loads the single project_misc row for the project in Session("pid") into the misc text
        ' boxes. Only the first row returned is read. Any exception ends the method, and boxes
        ' filled before it keep their values. When no row exists, ViewState("projectmiscid") is
        ' left unset, which is what makes fp_SaveProjectData take its insert branch later.
        Try
            Dim strProjID As String = Session("pid").ToString
            Dim strSQLString As String
            Dim cnOptions As SqlConnection
            Dim dt As DataTable

            strSQLString = "SELECT notes_secure,description_short,description_long,start_date,photo_folder_id,project_misc_id,completion_date,construction_cost,sitework_measurement,sitework_unit,construction_measure,construction_unit,misc FROM Project_misc"
            strSQLString = strSQLString & " WHERE project_id= "
            ' The project id is quoted as a string literal, with each single quote doubled, so a
            ' value like O'Brien becomes 'O''Brien' inside the SQL text.
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "' ;"
            cnOptions = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnOptions, strSQLString)
            ' A Nothing table ends the method without touching ViewState, so the page keeps
            ' whatever key it held from an earlier postback.
            If dt Is Nothing Then
                Exit Sub
            End If
            ' With no row for this project, a fresh Guid is kept under ViewState("id") and the
            ' controls stay blank; projectmiscid is not written here.
            If dt.Rows.Count = 0 Then
                Me.ViewState("id") = Guid.NewGuid()
                Exit Sub
            End If

            ' Each column is copied only when it is not DBNull, so a NULL column leaves the text
            ' box with its current content rather than clearing it.
            If dt.Rows(0)("notes_secure") IsNot DBNull.Value Then txtNotes.Text = dt.Rows(0)("notes_secure")
            If dt.Rows(0)("description_short") IsNot DBNull.Value Then txtDiscShort.Text = dt.Rows(0)("description_short")
            If dt.Rows(0)("description_long") IsNot DBNull.Value Then txtDiscLong.Text = dt.Rows(0)("description_long")
            ' Dates go through AOCulture.gf_ConvertToSystemDate as their ToString form before
            ' display, the same helper fp_SaveProjectData applies to the box text on the way back.
            If dt.Rows(0)("start_date") IsNot DBNull.Value Then txtDateStarted.Text = AOCulture.gf_ConvertToSystemDate(dt.Rows(0)("start_date").ToString())
            If dt.Rows(0)("completion_date") IsNot DBNull.Value Then txtComplete.Text = AOCulture.gf_ConvertToSystemDate(dt.Rows(0)("completion_date").ToString())
            If dt.Rows(0)("construction_cost") IsNot DBNull.Value Then txtConstrCost.Text = dt.Rows(0)("construction_cost")
            If dt.Rows(0)("sitework_measurement") IsNot DBNull.Value Then txtSiteArea.Text = dt.Rows(0)("sitework_measurement")
            If dt.Rows(0)("sitework_unit") IsNot DBNull.Value Then txtSiteAreaUnits.Text = dt.Rows(0)("sitework_unit")
            If dt.Rows(0)("construction_measure") IsNot DBNull.Value Then txtBuildArea.Text = dt.Rows(0)("construction_measure")
            If dt.Rows(0)("construction_unit") IsNot DBNull.Value Then txtBuildAreaUnits.Text = dt.Rows(0)("construction_unit")
            If dt.Rows(0)("misc") IsNot DBNull.Value Then txtMisc.Text = dt.Rows(0)("misc")
            ' The row key is kept in ViewState so a later fp_SaveProjectData on the same page
            ' updates this row instead of inserting another.
            ViewState("projectmiscid") = dt.Rows(0)("project_misc_id")
            ' The photo folder id is both remembered under the ViewState key ProectPhotoId and
            ' used straight away to fill the photo grid; with a NULL folder neither happens.
            If dt.Rows(0)("photo_folder_id") IsNot DBNull.Value Then
                ViewState("ProectPhotoId") = dt.Rows(0)("photo_folder_id").ToString()
                fp_FillProjectPhotoGrid(dt.Rows(0)("photo_folder_id").ToString())
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "bind the grid coz of the selected pid"

    ''' <summary>
    ''' Runs one query for the project's contacts, joined to contact for the name, and binds the
    ''' result to two grids, gridInfoprjcontacts and grid_active. A NULL is_default becomes 0 and an
    ''' empty or NULL role becomes a single space. Rows come back in sort_order, which the
    ''' Moveupdown swap in gridInfoprjcontacts_ItemCommand rewrites.
    ''' </summary>
    Protected Sub fb_bindGridContact()
        Dim strProjID As String
        Dim strSQLString As String
        Dim cnOptions As SqlConnection
        Try
            strProjID = Session("pid").ToString
            strSQLString = "SELECT PC.project_contact_id,ISNULL(PC.is_default, 0) as is_default,PC.contact_id,C.contact_name,ISNULL(NULLIF(PC.contact_role,''),' ') as contact_role,PC.is_active,PC.sort_order FROM project_contact PC"
            strSQLString = strSQLString & " INNER JOIN contact C on PC.contact_id=C.contact_id "
            strSQLString = strSQLString & " where PC.project_id= "
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "' ORDER BY PC.sort_order;"

            cnOptions = HttpContext.Current.Session("cnGlobal")
            ' gf_GetDataTable2 is called once per grid, so each grid gets its own table from a
            ' separate round trip with identical SQL.
            gridInfoprjcontacts.DataSource = gf_GetDataTable2(cnOptions, strSQLString)
            gridInfoprjcontacts.DataBind()
            cnOptions = HttpContext.Current.Session("cnGlobal")
            grid_active.DataSource = gf_GetDataTable2(cnOptions, strSQLString)
            grid_active.DataBind()
        Catch ex As Exception
            ' On failure only the contacts grid is stepped back one page and rebound. This covers
            ' a CurrentPageIndex left past the last page, for example index 2 after removing rows
            ' shrank the grid to two pages. grid_active is not rebound here.
            gridInfoprjcontacts.CurrentPageIndex = gridInfoprjcontacts.CurrentPageIndex - 1
            gridInfoprjcontacts.DataBind()
        End Try
    End Sub
#End Region

#Region "fills the custom field grid"

    ' *************************************************************************************************
    ' fp_FillCustomFieldGrid: Will fill the grid 
    '
    ' TABLES: project_custom_field, pref_project_custom_field
    '
    ' CREATED: 9/10/09 11:44
    ' MODIFIED: 
    ' 
    ' *************************************************************************************************

    Private Sub fp_FillCustomFieldGrid()
        ' Lists each custom field from pref_project_custom_field that has a value row in
        ' project_custom_field for this project, and binds the list to GridCustomfield. Because of
        ' the inner join, fields with no value row for the project are not listed.
        Try
            Dim strProjID As String = Session("pid").ToString
            Dim strSQLString As String
            Dim cnOptions As SqlConnection
            Dim dt As DataTable

            strSQLString = "SELECT PPC.pref_project_custom_field_id,PPC.field_name,PC.ol_client_id,PC.field_value from pref_project_custom_field PPC"
            strSQLString = strSQLString & " inner join project_custom_field PC on PPC.pref_project_custom_field_id=PC.pref_project_custom_field_id "
            strSQLString = strSQLString & " WHERE project_id= "
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "';"
            cnOptions = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnOptions, strSQLString)
            ' Nothing from the helper leaves the grid with its previous binding.
            If dt Is Nothing Then
                Exit Sub
            End If
            GridCustomfield.DataSource = dt
            GridCustomfield.DataBind()
        Catch ex As Exception
            ' Binding failures step the grid back one page and rebind, as with the contacts grid.
            GridCustomfield.CurrentPageIndex = GridCustomfield.CurrentPageIndex - 1
            GridCustomfield.DataBind()
        End Try
    End Sub
#End Region

#Region "bind the grid coz of the selected pid"

    Protected Sub fb_bindGridMilestone()
        ' Binds the project's events of one fixed event type id to the milestone grid. The LEFT
        ' JOIN keeps events that have no pref_milestones row; their sort_order is NULL, which SQL
        ' Server sorts ahead of every number in ascending order. So those events come first, then
        ' rows by sort_order, newest event_date and name.
        Try
            Dim dtEvents As New DataTable
            Dim strProjID As String
            Dim strSQLString As String
            Dim cnOptions As SqlConnection
            strProjID = Session("pid").ToString
            strSQLString = "SELECT PM.sort_order , event_date,[name],clc_eventstatus,event_id FROM event E LEFT JOIN "
            strSQLString = strSQLString & "pref_milestones PM ON E.pref_milestone_id = PM.pref_milestone_id where project_id = "
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "'"
            ' This event type id is the same constant that gridInfoprjMilestone_ItemCommand writes
            ' on every update, so edited rows stay in this list.
            strSQLString = strSQLString & " AND event_type_id='00000001-0000-0000-0000-000000000000'" & " ORDER BY sort_order ASC, event_date DESC,[name];"
            cnOptions = HttpContext.Current.Session("cnGlobal")
            dtEvents = gf_GetDataTable2(cnOptions, strSQLString)

            ' IsNothing is tested first with OrElse so Rows is never read on a Nothing table.
            If IsNothing(dtEvents) OrElse dtEvents.Rows.Count = 0 Then
                'If no record, don't try to show paging
                gridInfoprjMilestone.AllowPaging = False
            Else
                gridInfoprjMilestone.AllowPaging = True
            End If

            gridInfoprjMilestone.DataSource = dtEvents
            gridInfoprjMilestone.DataBind()

        Catch ex As Exception
            ' Steps back a page and rebinds, as with the other grids.
            gridInfoprjMilestone.CurrentPageIndex = gridInfoprjMilestone.CurrentPageIndex - 1
            gridInfoprjMilestone.DataBind()
        End Try
    End Sub

#End Region

#Region "save button"

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
    End Sub

#End Region

#Region "UPDATE OR INSERT PROJECT MISC"

    ''' <summary>
    ''' Saves only the secure notes. First it inserts a new project_misc row when ViewState holds no
    ''' key, or updates the existing one. It then reloads that row by id, sets project_id and
    ''' notes_secure, and updates again. Errors are caught and no message is shown.
    ''' </summary>
    Private Sub fp_SaveMisc()
        Try
            Dim strSQLString As String '5/12/04
            Dim strProjID As String
            Dim strUserInitials As String
            Dim projectmisc As New project_misc
            strProjID = Session("pid").ToString
            ' ViewState returns Object, and comparing it with Nothing treats an empty string as
            ' equal, so the "" written at the end of this method sends the next call down the
            ' insert branch.
            If ViewState("projectmiscid") = Nothing Then
                projectmisc.project_misc_id = Guid.NewGuid
                projectmisc.Insert_project_misc()
            Else
                projectmisc.project_misc_id = ViewState("projectmiscid")
                projectmisc.Update_project_misc(ViewState("projectmiscid"))
            End If
            ' Reloading by id gives an object read from the stored row, so the second update
            ' carries the row's other values alongside the new notes.
            projectmisc = New project_misc(projectmisc.project_misc_id.ToString())
            projectmisc.project_id = Guid.Parse(strProjID)
            projectmisc.notes_secure = txtNotes.Text.Trim
            projectmisc.Update_project_misc(Guid.Parse(projectmisc.project_misc_id.ToString()))
            ' Clearing the key means a following call to this method inserts a new row rather than
            ' updating this one.
            ViewState("projectmiscid") = ""
            'Display a message to the user
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Saved successfully.','MID'); </script>")
        Catch

        End Try
    End Sub
#End Region

#Region "UPDATE OR INSERT PROJECT DATA"

    ''' <summary>
    ''' Writes every misc text box to project_misc. The key comes from ViewState when
    ''' fp_FillMiscControls or an earlier save stored one; otherwise a new Guid is used. The
    ''' constructor loads any stored row for that key, and insert versus update is chosen by whether
    ''' ViewState held a key. A conversion error, such as non-numeric area text, is caught before
    ''' the insert or update, so nothing is saved and no message appears.
    ''' </summary>
    Private Sub fp_SaveProjectData()
        Try
            Dim strProjId As String
            Dim projectmisc As project_misc
            Dim misc_id As Guid = Guid.NewGuid()
            strProjId = Session("pid").ToString

            ' A ViewState key, when present, replaces the Guid generated above, so an existing row
            ' keeps its id.
            If Me.ViewState("projectmiscid") <> Nothing Then
                misc_id = Me.ViewState("projectmiscid")
            End If
            projectmisc = New project_misc(misc_id.ToString)
            ' When no stored row matches, the loaded object has an empty key, so the Guid chosen
            ' above is put back before saving.
            If projectmisc.project_misc_id = Guid.Empty Then
                projectmisc.project_misc_id = misc_id
            End If
            ' Guid.Parse throws if Session("pid") is not a Guid, which ends the save through the
            ' Catch.
            projectmisc.project_id = Guid.Parse(strProjId)
            projectmisc.notes_secure = txtNotes.Text.Trim
            projectmisc.description_short = txtDiscShort.Text
            projectmisc.description_long = txtDiscLong.Text
            ' Blank date boxes store Nothing; filled ones go through the same culture conversion
            ' used when loading.
            If txtDateStarted.Text <> "" Then
                projectmisc.start_date = AOCulture.gf_ConvertToSystemDate(txtDateStarted.Text)
            Else
                projectmisc.start_date = Nothing
            End If

            If txtComplete.Text <> "" Then
                projectmisc.completion_date = AOCulture.gf_ConvertToSystemDate(txtComplete.Text)
            Else
                projectmisc.completion_date = Nothing
            End If

            ' The cost box is converted from the application's currency display format to a system
            ' decimal, then to Double for the property.
            projectmisc.construction_cost = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtConstrCost.Text.Trim))

            ' A blank area is saved as 0 rather than left unset; a filled box is assigned as text
            ' and converted to the property's type.
            If txtSiteArea.Text.Trim <> "" Then
                projectmisc.sitework_measurement = txtSiteArea.Text
            Else
                projectmisc.sitework_measurement = 0
            End If

            projectmisc.sitework_unit = txtSiteAreaUnits.Text

            If txtBuildArea.Text.Trim <> "" Then
                projectmisc.construction_measure = txtBuildArea.Text
            Else
                projectmisc.construction_measure = 0
            End If
            projectmisc.construction_unit = txtBuildAreaUnits.Text
            projectmisc.misc = txtMisc.Text
            ' The branch depends on the ViewState key alone, not on whether the constructor above
            ' found a stored row.
            If ViewState("projectmiscid") = Nothing Then
                projectmisc.Insert_project_misc()
                'Display a message to the user
                Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('New record created successfully.','MID'); </script>")
            Else
                projectmisc.Update_project_misc(ViewState("projectmiscid"))
                'Display a message to the user
                Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Existing record updated successfully.','MID'); </script>")
            End If
            ' Storing the key after an insert makes the next save on this page an update of the
            ' same row.
            ViewState("projectmiscid") = projectmisc.project_misc_id
            projectmisc = Nothing
        Catch
        End Try

    End Sub
#End Region

#Region "DATAGRID EVENTS"

#Region "MILESTONES DATAGRID EVENTS"

    ''' <summary>
    ''' Deletes the milestone event whose id is in the row's cell 4, the same cell ItemDataBound
    ''' reads for the calendar link. It then rebinds the grid and refreshes the milestone drop-down.
    ''' Errors are caught and nothing further happens.
    ''' </summary>
    Private Sub gridInfoprjMilestone_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjMilestone.DeleteCommand

        Try
            Dim objEvent As New clsEvents
            objEvent.DeleteEntry(e.Item.Cells(4).Text)
            fb_bindGridMilestone()
            fp_fillDropDownPrefMilestones()
            ' When the remaining rows fit on one page, the index is reset to 0 and the grid bound
            ' again, so it shows its only page even if a later page was current before the delete.
            If gridInfoprjMilestone.PageCount = 1 Then
                gridInfoprjMilestone.CurrentPageIndex = 0
                fb_bindGridMilestone()
            End If
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Only the "Update" command is handled. It builds a clsEvents object for the row from its text
    ''' boxes, saves it by event id and rebinds. There is no Try here, so a missing or malformed
    ''' pid, or a non-numeric cell 4, raises the exception to the page.
    ''' </summary>
    Private Sub gridInfoprjMilestone_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjMilestone.ItemCommand

        If e.CommandName = "Update" Then
            Dim objEvent As New clsEvents
            Dim pid As Guid = Guid.Parse(CStr(Session("pid")))

            ' The project id is written to both clc_project_id and ProjectID.
            objEvent.clc_project_id = pid
            objEvent.ProjectID = pid
            objEvent.Event_id = CLng(e.Item.Cells(4).Text)
            objEvent.modify_date = Date.Now
            objEvent.name = CType(e.Item.FindControl("txtname"), TextBox).Text
            objEvent.Event_Title = CType(e.Item.FindControl("txtname"), TextBox).Text

            objEvent.clc_eventstatus = CType(e.Item.FindControl("txtEventStatus"), TextBox).Text
            ' A status of "ACHIEVED" in any letter case sets flag_progress_done to 1; any other
            ' text, or an empty box, sets 0.
            If (Not String.IsNullOrEmpty(objEvent.clc_eventstatus)) AndAlso objEvent.clc_eventstatus.ToUpper = "ACHIEVED" Then
                objEvent.flag_progress_done = 1
            Else
                objEvent.flag_progress_done = 0
            End If

            objEvent.Event_Type_ID = Guid.Parse("00000001-0000-0000-0000-000000000000")  '3/5/13
            objEvent.EventAllDay = False

            ' With a date entered, the event, start and end dates all take that day. The start
            ' time is the current time of day and the end is 30 minutes later, matching EventHrs
            ' of 0.5; a save at 14:10 gives 14:10 to 14:40. With the box empty, none of the date
            ' or time fields are set.
            If CType(e.Item.FindControl("txtdate"), TextBox).Text <> Nothing Then
                objEvent.EventDate = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("txtdate"), TextBox).Text)
                objEvent.StartDate = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("txtdate"), TextBox).Text)
                objEvent.EndDate = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("txtdate"), TextBox).Text)
                objEvent.EventStartTime = TimeOfDay
                objEvent.EventEndTime = TimeOfDay.AddMinutes(30)
                objEvent.EventHrs = 0.5
            End If

            ' SaveRecord is keyed by the event id read from cell 4, and the rebind then shows the
            ' stored values.
            objEvent.SaveRecord(objEvent.Event_id, "")
            fb_bindGridMilestone()

        End If

    End Sub

    ''' <summary>
    ''' Adds the header tooltip for the status column and wires the client-side behaviour of each
    ''' data row.
    ''' </summary>
    Private Sub gridInfoprjMilestone_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridInfoprjMilestone.ItemDataBound
        If (e.Item.ItemType = ListItemType.Header) Then
            e.Item.Cells(2).ToolTip = "Click the Status for a MileStone to change it"
        End If
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            Dim txteventstatus As TextBox = CType(e.Item.FindControl("txteventStatus"), TextBox)
            Dim txteventstatusvalue As String = txteventstatus.Text
            ' The status box calls the Eventstatus script with its own client id, and keypresses
            ' are refused. The value therefore changes only through that script, and ItemCommand
            ' reads the result as text.
            txteventstatus.Attributes.Add("onclick", "return Eventstatus('" & CType(e.Item.FindControl("txteventStatus"), TextBox).ClientID & "');")
            txteventstatus.Attributes.Add("onkeypress", "return false;")
            ' Cell 4 holds the event id. It is read with CInt here, so a non-numeric cell throws
            ' during binding.
            Dim calid As Integer = CInt(e.Item.Cells(4).Text)
            ' The edit button replaces the parent window's location with the calendar detail page
            ' for this event and returns false, so no postback happens.
            CType(e.Item.FindControl("cmd_EditMilestone"), ImageButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & calid & "'; return false;")
        End If
    End Sub

    Private Sub gridInfoprjMilestone_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridInfoprjMilestone.PageIndexChanged

        Try
            ' Moves to the requested page and reloads the milestone data from the database; errors
            ' leave the grid as it was.
            gridInfoprjMilestone.CurrentPageIndex = e.NewPageIndex
            Me.fb_bindGridMilestone()
        Catch
        End Try

    End Sub

#End Region

#Region "CONTACTS  DATAGRID EVENTS"

    ' *************************************************************************************************************
    ' sub Delete project_contact from the Grid
    '
    ' TABLES:
    '
    ' CREATED: 
    ' MODIFIED: 
    ' 
    ' *************************************************************************************************************

    Private Sub gridInfoprjcontacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjcontacts.DeleteCommand
        Try
            'Delete project_contact
            Dim objDelContact As New project_contact
            ' Cell 0 holds the project_contact_id, which is parsed as a Guid before that row is
            ' deleted; both contact grids are then rebound through fb_bindGridContact. A cell that
            ' is not a Guid makes the parse fail, and nothing is deleted.
            objDelContact.Delete_project_contact(Guid.Parse(e.Item.Cells(0).Text))
            'Bind the grid after delete
            fb_bindGridContact()

        Catch
        End Try
    End Sub

    ' *************************************************************************************************************
    ' Update the Grid
    '
    ' TABLES:
    '
    ' CREATED: 
    ' MODIFIED: 
    ' 
    ' *************************************************************************************************************
    '5/12/04

    Private Sub gridInfoprjcontacts_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjcontacts.ItemCommand

        '5/12/04
        If e.CommandName = "Update" Then
            ' Update builds a project_contact from the row's controls and saves it under the id in
            ' cell 0.
            Dim objEditContact As New project_contact
            Dim strProjId As Guid = Guid.Parse(CStr(Session("pid")))

            objEditContact.project_id = strProjId

            ' When this row is marked default, Unchecked_project_contact runs for the whole
            ' project first. The update of this row with is_default 1 is written after it.
            If (CType(e.Item.FindControl("chkisdefault"), CheckBox)).Checked = True Then
                objEditContact.is_default = CShort(1)
                objEditContact.Unchecked_project_contact(strProjId)
            Else
                objEditContact.is_default = CShort(0)
            End If

            objEditContact.contact_role = CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Text

            If (CType(e.Item.FindControl("chkFlagActive"), CheckBox)).Checked = True Then
                objEditContact.is_active = CShort(1)
            Else
                objEditContact.is_active = CShort(0)
            End If

            ' The key comes from cell 0, the project_contact_id; project_id, role and the two
            ' flags set above are saved with it.
            objEditContact.Update_project_contact(Guid.Parse(e.Item.Cells(0).Text))
        ElseIf e.CommandName = "Moveupdown" Then
            'If the sort order for second is is null
            If hdnContactSortOrderSecond.Value = "" Then
                'if the same item is clicked 2 items are not dragged and dropped
                If hdnContactSortOrderFirst.Value.Split("^")(0) <> e.Item.Cells(2).Text Then
                    ' This click becomes the second pick, stored as
                    ' "sort_order^project_contact_id" from cells 2 and 0, in the same form as the
                    ' first pick. Clicking a row whose sort value matches the first pick instead
                    ' clears both fields and ends, so a row is never swapped with itself.
                    hdnContactSortOrderSecond.Value = e.Item.Cells(2).Text & "^" & e.Item.Cells(0).Text
                Else
                    'Reset to initial state
                    hdnContactSortOrderFirst.Value = ""
                    hdnContactSortOrderSecond.Value = ""
                    Exit Sub
                End If
            End If
            ' The swap runs only when both picks are present and different. The first row takes
            ' the second's sort_order and the second takes the first's, so first "3^A" and second
            ' "7^B" give A sort 7 and B sort 3. Each UPDATE is also limited to the current
            ' project.
            If hdnContactSortOrderSecond.Value <> "" AndAlso hdnContactSortOrderFirst.Value <> hdnContactSortOrderSecond.Value Then
                Dim str As String
                ' Index 0 of each split is the sort value and index 1 is the project_contact_id;
                ' quotes are doubled as in the other queries.
                str = "UPDATE project_contact SET sort_order='" & hdnContactSortOrderSecond.Value.Split("^")(0).Replace("'", "''") & "' WHERE project_id='" & Convert.ToString(Session("pid")).Replace("'", "''") & "' " & "AND project_contact_id='" & hdnContactSortOrderFirst.Value.Split("^")(1).Replace("'", "''") & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), str)

                str = "UPDATE project_contact SET sort_order='" & hdnContactSortOrderFirst.Value.Split("^")(0).Replace("'", "''") & "' WHERE project_id='" & Convert.ToString(Session("pid")).Replace("'", "''") & "' " & "AND project_contact_id='" & hdnContactSortOrderSecond.Value.Split("^")(1).Replace("'", "''") & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), str)
                'Reset to initial state
                hdnContactSortOrderFirst.Value = ""
                ' Both fields are cleared so the next click starts a new pair, and the rebind
                ' shows the new order.
                hdnContactSortOrderSecond.Value = ""

                fb_bindGridContact()

            End If
        End If

    End Sub

    Private Sub gridInfoprjcontacts_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridInfoprjcontacts.ItemDataBound

        ' Only data rows are wired; header, footer and pager rows are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            '5/12/04
            CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contacts',false)")
            'Disable autocomplete for the control
            CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Attributes.Add("autocomplete", "off")
            ' On focus, as on keyup, a role that contains '[' is cleared before the GetItems
            ' lookup for Project_Contacts runs; browser autocomplete is also turned off for this
            ' box.
            CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contacts',false)")
            '5/12/04
            'Newly added on 5/5/04
            If Not e.Item.FindControl("chkIsDefault") Is Nothing Then
                ' The default checkbox, when the row has one, runs SelectOnlyOneCheckboxInGrid
                ' with its client id, and the click returns that script's result.
                CType(e.Item.FindControl("chkisdefault"), CheckBox).Attributes.Add("onclick", "return SelectOnlyOneCheckboxInGrid('" & CType(e.Item.FindControl("chkisdefault"), CheckBox).ClientID & "');")
            End If

            ' Cell 4 holds the contact_id. It is parsed as a Guid before the link is built, so a
            ' malformed value throws here. The link sends the parent window to the contact edit
            ' page and returns false to cancel the postback.
            Dim CId As Guid = Guid.Parse(CType(e.Item.Cells(4).Text, String))
            CType(e.Item.FindControl("linkbtnContact_Name"), LinkButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & CId.ToString() & "'; return false;")
        End If

    End Sub

#End Region

#Region "CUSTOM FIELD DATAGRID EVENTS"

    '----------------------------

    Private Sub GridCustomfield_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridCustomfield.ItemCommand
        ' Only "Update" is handled. The typed value is saved for this project under the field id
        ' shown in lblid, with ol_client_id taken from Session("gs_ol_client"), and the grid is
        ' then reloaded.
        If e.CommandName = "Update" Then
            Dim objProjectDetail As New project_custom_field
            Dim strProjId As Guid = Guid.Parse(CStr(Session("pid")))

            objProjectDetail.field_value = CType(e.Item.FindControl("txtfieldvalue"), TextBox).Text
            ' CShort throws if the session value is not a whole number from -32768 to 32767, which
            ' ends the handler before the update.
            objProjectDetail.ol_client_id = CShort(Session("gs_ol_client").ToString)

            objProjectDetail.Update_project_custom_field(strProjId, Guid.Parse(CType(e.Item.FindControl("lblid"), Label).Text))
            Me.fp_FillCustomFieldGrid()

        End If
    End Sub

    Private Sub GridCustomfield_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridCustomfield.PageIndexChanged
        Try
            ' Changes page and reloads the custom field rows; errors are caught and the grid stays
            ' as it was.
            GridCustomfield.CurrentPageIndex = e.NewPageIndex
            Me.fp_FillCustomFieldGrid()
        Catch
        End Try
    End Sub


#End Region


#End Region

#Region " Searched by Team Datagrid Bind"

    ''' <summary>
    ''' Lists the project's team members, joined to user_table for the user name and ordered by
    ''' sort_order. A NULL flag_use_for_proposal is returned as 0. The rows are bound to gridTeam,
    ''' and any failure leaves the grid as it was.
    ''' </summary>
    Protected Sub fp_bindGridTeam()
        Try
            Dim strProjID As String
            Dim strSQLString As String
            Dim cn As New SqlClient.SqlConnection
            Dim ds As New DataSet
            strProjID = Session("pid").ToString
            'To search the user_id and user_name in project_member,user_id and derived values and sort order according user_id 
            strSQLString = "select a.project_member_id,a.user_id,b.clc_user_name,a.member_role,isnull(a.flag_use_for_proposal,0)as flag_use_for_proposal from project_member a"
            strSQLString = strSQLString & " inner join user_table b "
            strSQLString = strSQLString & "on a.[user_id]=b.user_id"
            strSQLString = strSQLString & " where a.project_id= "
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "' ORDER BY  sort_order ;"


            Dim dt As New DataTable
            Dim cnOptions As SqlConnection
            cnOptions = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnOptions, strSQLString)
            'the specified data is bind in the grid
            gridTeam.DataSource = dt
            gridTeam.DataBind()
        Catch
        End Try
    End Sub
#End Region

#Region " Searched by Publications Datagrid Bind"

    ''' <summary>
    ''' Binds the project's publications to gridPublications, highest project_publication_id first;
    ''' any failure leaves the grid as it was.
    ''' </summary>
    Protected Sub fp_bindPublications()
        Try
            Dim strProjID As String
            Dim strSQLString As String
            Dim cn As New SqlClient.SqlConnection
            Dim ds As New DataSet
            strProjID = Session("pid").ToString
            ' To search the project_publications in project_publication according to project_id
            strSQLString = "SELECT project_publication_id,publication_name,publication_year,flag_use FROM project_publication"
            strSQLString = strSQLString & " WHERE project_id= "
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "' ORDER BY project_publication_id desc;"
            Dim dt As New DataTable
            Dim cnOptions2 As SqlConnection
            cnOptions2 = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnOptions2, strSQLString)
            'the specified data is bind in the grid
            gridPublications.DataSource = dt
            gridPublications.DataBind()
        Catch
        End Try
    End Sub
#End Region

#Region " Searched by award(archives) Datagrid Bind"

    ''' <summary>
    ''' Binds the project's awards to gridAward, highest project_award_id first, by the same pattern
    ''' as the publications grid.
    ''' </summary>
    Protected Sub fp_bindAwards()
        Try
            Dim strProjID As String
            Dim strSQLString As String
            Dim cn As New SqlClient.SqlConnection
            Dim ds As New DataSet
            strProjID = Session("pid").ToString
            'To select the project_awards from project_award according to project_id
            strSQLString = "SELECT project_award_id,name,award_year,flag_use FROM project_award"
            strSQLString = strSQLString & " WHERE project_id= "
            strSQLString = strSQLString & "'" & strProjID.Replace("'", "''") & "' ORDER BY project_award_id desc;"

            Dim dt As New DataTable
            Dim cnOptions As SqlConnection
            cnOptions = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnOptions, strSQLString)
            'the specified data is bind in the grid
            gridAward.DataSource = dt
            gridAward.DataBind()
        Catch
        End Try
    End Sub
#End Region


End Class

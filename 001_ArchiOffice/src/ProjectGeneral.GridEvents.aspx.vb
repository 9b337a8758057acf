' Handles postback events for the project page's data grids, milestone creation, and the accrued
' profitability figures, working through session state and two parameterized query helpers. Grid
' row events read each row's key from the text of its first cell and send inserts, updates and
' deletes through data classes, then call the matching bind routine. The footer ItemDataBound
' handlers save the footer textbox ClientIDs in ViewState, and Page_PreRender, which runs after
' the postback events, reads them into the add buttons' onclick scripts. Milestone handlers save
' an event, look up its integer event_id by a fresh GUID, and attach attendees. Every query uses
' the connection stored in Session("cnGlobal") and the project key in Session("pid").
#Region "Imports"
Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Services
#End Region

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

#Region " RowEvent Functions"

    ''' <summary>
    ''' A DataGrid does not change its page by itself. The new index must be stored in
    ''' CurrentPageIndex before fb_bindGridContact runs, or the contacts grid binds the old page
    ''' again.
    ''' </summary>
    Private Sub gridInfoprjcontacts_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridInfoprjcontacts.PageIndexChanged
        Try
            gridInfoprjcontacts.CurrentPageIndex = e.NewPageIndex
            fb_bindGridContact()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The first cell of each function-code row holds the row's GUID key. If that text does not
    ''' parse, Guid.Parse throws, the Catch ends the handler, and nothing is deleted or rebound.
    ''' </summary>
    Private Sub gridFunctionCodes_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridFunctionCodes.DeleteCommand
        Try
            Dim oFunctionCode As New project_function_codes
            oFunctionCode.Delete_project_function_codes(System.Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridFunctionCode()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' A DataGrid raises ItemCommand for every command, including Delete and Update, before the
    ''' specific event. Checking CommandName for "Insert" keeps this handler to the footer's add
    ''' action.
    ''' </summary>
    Private Sub gridFunctionCodes_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridFunctionCodes.ItemCommand
        Try
            Dim oFunctionCode As New project_function_codes
            If e.CommandName = "Insert" Then
                'if footer
                Dim DescriptionValue As String = CType(e.Item.FindControl("HiddenFooterDescription"), WebControls.HiddenField).Value
                ' The hidden footer field holds the GUID of the chosen function code, set on the
                ' client by the lookup script. When the field is empty, no code was picked, and
                ' the handler returns without inserting.
                If DescriptionValue = "" Then Exit Sub
                ' The project comes from the session, not the grid. If Session("pid") is missing
                ' or is not a GUID, Parse throws and the insert is skipped.
                Dim ProjectID As System.Guid = System.Guid.Parse(Session("pid"))
                oFunctionCode.project_id = ProjectID
                ' Each insert gets a new primary key. Adding the same function code twice
                ' therefore makes two separate link rows.
                oFunctionCode.project_function_code_id = Guid.NewGuid()
                oFunctionCode.ol_client_id = 1
                oFunctionCode.function_code_id = System.Guid.Parse(CType(e.Item.FindControl("HiddenFooterDescription"), WebControls.HiddenField).Value)
                oFunctionCode.Insert_project_function_codes()
                fp_bindGridFunctionCode()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The Item, AlternatingItem and SelectedItem row types all get the same client-side lookup.
    ''' Header, pager and EditItem rows are left alone.
    ''' </summary>
    Private Sub gridFunctionCodes_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridFunctionCodes.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
                ' On each keystroke or focus, any text containing '[' is cleared, then GetItems
                ' runs with the 'Project_Function_Code' lookup name. Turning off the browser's
                ' autocomplete keeps its own suggestion list from appearing over that lookup.
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
            End If
            ' The footer row is the add row. Its textbox gets the same lookup script, and its
            ' ClientID is saved for Page_PreRender to build the add buttons' focus script.
            If e.Item.ItemType = ListItemType.Footer Then
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
                ' ViewState keeps this ID across postbacks. A later request that does not rebind
                ' the grid still has the ID from the last binding.
                ViewState("SetFunctionGridFocus") = CType(e.Item.Cells(1).FindControl("txtFooterDescription"), TextBox).ClientID
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' As with the contacts grid, the new index must be set before fp_bindGridFunctionCode, or the
    ''' grid stays on the current page.
    ''' </summary>
    Private Sub gridFunctionCodes_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridFunctionCodes.PageIndexChanged
        Try
            gridFunctionCodes.CurrentPageIndex = e.NewPageIndex
            fp_bindGridFunctionCode()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The edited row's hidden field supplies the new function code GUID, and the first cell
    ''' supplies the key of the row to update. A parse failure on either one skips the update and
    ''' the rebind.
    ''' </summary>
    Private Sub gridFunctionCodes_UpdateCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridFunctionCodes.UpdateCommand
        Try
            Dim oFunctionCode As New project_function_codes
            Dim DescriptionValue As String = CType(e.Item.FindControl("HiddenDescription"), WebControls.HiddenField).Value
            oFunctionCode.function_code_id = System.Guid.Parse(DescriptionValue)
            oFunctionCode.Update_project_function_codes(System.Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridFunctionCode()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' PreRender runs after all postback event handlers. The formatting here therefore applies to
    ''' values the handlers just wrote, such as the accrued totals, and the ViewState focus IDs set
    ''' during any binding in this request are already there.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            ' Applies currency formatting to the budget and accrued figures. txtProfitability is
            ' not in this list, so the "%" text built in fp_AccruedCalculations is left as it is.
            AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, Me.lblBBilledToDate, lblBCostToDate, lblBTotalBilled, lblATotBudHours, lblATotOverBudHours, lblATotTotalHours, txtTotalCostToDate, txtNetBillPlusMarkup, txtTotalAccuredProfit)
            AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, Me.txtComplete, txtDateStarted)
            AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, txtConstrCost)


            ' The add buttons move focus to the footer textbox of their grid. Returning false
            ' cancels the click's default action, so the button does not post back.
            btnAddFunctionCodes.Attributes.Add("onclick", "javascript: document.getElementById('" & ViewState("SetFunctionGridFocus") & "').focus(); return false;")
            linkbtnAddFunctioncodes.Attributes.Add("onclick", "javascript: document.getElementById('" & ViewState("SetFunctionGridFocus") & "').focus(); return false;")

            ' The profile-code buttons read the key that gridProfileCodes_ItemDataBound writes,
            ' separate from the function-code key above.
            btnAddProfileCodes.Attributes.Add("onclick", "javascript: document.getElementById('" & ViewState("SetProfileGridFocus") & "').focus(); return false;")
            lnkAddProfileCodes.Attributes.Add("onclick", "javascript: document.getElementById('" & ViewState("SetProfileGridFocus") & "').focus(); return false;")


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a profile-code row by the GUID in its first cell. A bad key throws inside the Try,
    ''' and the grid is not rebound.
    ''' </summary>
    Private Sub gridProfileCodes_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridProfileCodes.DeleteCommand
        Try
            Dim oProfileCode As New project_profile_code
            oProfileCode.Delete_project_profile_code(System.Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridProfileCode()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Works like the function-code insert handler. It reacts only to the footer's "Insert" command
    ''' and ignores the Delete and Update commands that also pass through ItemCommand.
    ''' </summary>
    Private Sub gridProfileCodes_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridProfileCodes.ItemCommand

        Try
            Dim oProfileCode As New project_profile_code
            If e.CommandName = "Insert" Then
                'if footer
                Dim DescriptionValue As String = CType(e.Item.FindControl("HiddenFooterDescription"), WebControls.HiddenField).Value
                ' An empty hidden field means no profile code was picked from the lookup, so
                ' nothing is inserted.
                If DescriptionValue = "" Then Exit Sub
                Dim ProjectID As System.Guid = System.Guid.Parse(Session("pid"))
                oProfileCode.project_id = ProjectID
                oProfileCode.project_profile_code_id = Guid.NewGuid()
                oProfileCode.ol_client_id = 1
                ' This field was already read into DescriptionValue above, so both reads give the
                ' same GUID text.
                oProfileCode.profile_code_id = System.Guid.Parse(CType(e.Item.FindControl("HiddenFooterDescription"), WebControls.HiddenField).Value)
                oProfileCode.Insert_project_profile_code()
                fp_bindGridProfileCode()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Attaches the 'Project_Profile_Code' lookup script to display-row and footer textboxes in the
    ''' same way as the function-code grid.
    ''' </summary>
    Private Sub gridProfileCodes_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridProfileCodes.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")
            End If
            If e.Item.ItemType = ListItemType.Footer Then
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")
                ' Saved under its own ViewState key, so the two grids' add buttons each focus
                ' their own footer textbox.
                ViewState("SetProfileGridFocus") = CType(e.Item.Cells(1).FindControl("txtFooterDescription"), TextBox).ClientID
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Updates the profile code of the row whose key is in the first cell, using the GUID from that
    ''' row's hidden field.
    ''' </summary>
    Private Sub gridProfileCodes_UpdateCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridProfileCodes.UpdateCommand
        Try
            Dim oProfileCode As New project_profile_code
            Dim DescriptionValue As String = CType(e.Item.FindControl("HiddenDescription"), WebControls.HiddenField).Value
            oProfileCode.profile_code_id = System.Guid.Parse(DescriptionValue)
            oProfileCode.Update_project_profile_code(System.Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridProfileCode()
        Catch ex As Exception
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Creates one Pending milestone event for each entry still in ddlMilestones, then attaches the
    ''' current user as an attendee of each one.
    ''' </summary>
    Protected Sub btnAddAllMilestone_Click(sender As Object, e As EventArgs) Handles btnAddAllMilestone.Click
        Try
            Dim ProjectID As String = Session("pid").ToString
            Dim ProjectName As String = Session("pnum").ToString & ": " & Session("pname").ToString
            Dim oEvent As New clsEvents
            Dim oEventAttendee As New clsEvent_Attendees
            Dim query As String
            Dim i As Integer
            Dim dtPrefMilestones As New DataTable
            ' The same oEvent and oEventAttendee objects are reused on every pass. Each property
            ' set below overwrites the previous pass's value, and GUIDevent_id is regenerated so
            ' each SaveRecord call is a separate event.
            For i = 0 To ddlMilestones.Items.Count - 1
                query = "SELECT pref_milestone_id,description from pref_milestones where add_flag<>0 AND pref_milestone_id=@pref_milestone_id;"
                ' Reads the milestone's description and id again from pref_milestones, filtered by
                ' add_flag<>0. If no row comes back, Rows(0) throws and the Catch ends the loop,
                ' so the milestones already saved stay saved but the grid and dropdown are not
                ' refreshed.
                dtPrefMilestones = fp_GetParamDataTable(query, New SqlParameter("@pref_milestone_id", ddlMilestones.Items(i).Value))
                oEvent.ol_client_id = 1
                oEvent.create_date = DateTime.Now
                oEvent.ProjectID = System.Guid.Parse(ProjectID)
                oEvent.clc_eventstatus = "Pending"
                oEvent.name = dtPrefMilestones.Rows(0)("description").ToString
                oEvent.Event_Title = dtPrefMilestones.Rows(0)("description").ToString
                oEvent.pref_milestone_id = System.Guid.Parse(dtPrefMilestones.Rows(0)("pref_milestone_id").ToString)
                oEvent.created_by_id = System.Guid.Parse(Session("gs_user_id"))
                ' This fixed GUID marks the event as a milestone. It must match the event_type_id
                ' in the NOT IN subquery of fp_fillDropDownPrefMilestones, or added milestones
                ' would stay in the dropdown.
                oEvent.Event_Type_ID = System.Guid.Parse("00000001-0000-0000-0000-000000000000")
                oEvent.EventType = "Milestone"
                oEvent.clc_project_name_full = ProjectName
                oEvent.clc_project_name = Session("pname").ToString
                oEvent.clc_project_number = Session("pnum").ToString
                oEvent.clc_eventstatus = "Pending"
                oEvent.sort_order = 0
                oEvent.EventAllDay = False
                oEvent.GUIDevent_id = Guid.NewGuid
                oEvent.SaveRecord("", "")
                query = ""
                ' The integer event_id is assigned by the database when the event is saved.
                ' Looking the event up by the GUID just generated gives that id for the attendee
                ' row, which is why the lookup must come after SaveRecord.
                query = "select event_id from event where GUIDevent_id = @GUIDevent_id;"
                oEventAttendee.Event_id_Attendee = CInt(fp_GetParamScalar(query, New SqlParameter("@GUIDevent_id", oEvent.GUIDevent_id.ToString)))
                oEventAttendee.contact_id_Attendee = Session("gs_user_id")
                oEventAttendee.user_id_Attendee = Session("gs_user_id")
                query = ""
                query = "SELECT clc_user_name FROM user_table where user_id=@user_id;"
                ' The attendee's display name is read from user_table for the logged-in user on
                ' each pass.
                oEventAttendee.clc_user_name_Attendee = fp_GetParamScalar(query, New SqlParameter("@user_id", Session("gs_user_id").ToString))
                oEventAttendee.ol_client_id_Attendee = 1
                oEventAttendee.Insert_AssignProjectContactstoAsAttendee("")
                dtPrefMilestones.Rows.Clear()
            Next
            ' The milestone grid is rebound first. The dropdown is then refilled, and its query
            ' leaves out the milestones that now have events.
            fb_bindGridMilestone()
            'REMOVE MILESTONES ADDED FROM THE DROPDOWN
            fp_fillDropDownPrefMilestones()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills ddlMilestones with preset milestones for the project's type that have add_flag set and
    ''' no milestone event yet on this project.
    ''' </summary>
    Protected Sub fp_fillDropDownPrefMilestones()
        Try

            Dim ProjectId As String = Session("pid").ToString.Trim
            Dim query As String
            Dim ProjectType As String = ""

            query = "SELECT project_type_display FROM project WHERE project_id=@project_id;"
            ' project_type_display is read as a display value and mapped through
            ' Project.gfgetProjectType, and the mapped result is compared with
            ' pref_project_types_id.
            ProjectType = fp_GetParamScalar(query, New SqlParameter("@project_id", Session("pid").ToString))

            ProjectType = Project.gfgetProjectType(ProjectType)

            query = ""

            query = "SELECT description, pref_milestone_id FROM pref_milestones WHERE pref_project_types_id = @pref_project_types_id AND add_flag <> 0 AND pref_milestone_id NOT IN "
            ' The IS NOT NULL filter matters. If the subquery returned a NULL, NOT IN would
            ' evaluate to unknown for every row and the dropdown would be empty. Events added with
            ' a typed name have no pref_milestone_id, so they never remove a dropdown entry.
            query += "(SELECT pref_milestone_id FROM event WHERE event_type_id = '00000001-0000-0000-0000-000000000000'  AND project_id = @project_id AND pref_milestone_id IS NOT NULL) "

            query += "ORDER BY sort_order ASC, "
            query += " description ASC "
            ddlMilestones.DataTextField = "description"
            ddlMilestones.DataValueField = "pref_milestone_id"
            ' If(ProjectType, "") passes an empty string when the mapping returns Nothing, so the
            ' parameter always has a value.
            ddlMilestones.DataSource = fp_GetParamDataTable(query, New SqlParameter("@pref_project_types_id", If(ProjectType, "")), New SqlParameter("@project_id", ProjectId))
            ddlMilestones.DataBind()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Adds a single milestone event. Its name is taken from the dropdown choice or, when filled,
    ''' from the typed text in hdntxtMilestoneName.
    ''' </summary>
    Protected Sub btnAddMilestones_Click(sender As Object, e As EventArgs) Handles btnAddMilestones.Click
        Try
            Dim ProjectID As String = Session("pid").ToString
            Dim ProjectName As String = Session("pnum").ToString & ": " & Session("pname").ToString
            Dim oEvent As New clsEvents
            oEvent.ol_client_id = 1
            oEvent.create_date = DateTime.Now
            oEvent.ProjectID = System.Guid.Parse(ProjectID)
            oEvent.clc_eventstatus = "Pending"
            ''Inserted as Milestone Name if added via quick add
            If hdntxtMilestoneName.Value = "" Then
                oEvent.name = hdnddlMilestoneName.Value.Trim
                oEvent.Event_Title = hdnddlMilestoneName.Value.Trim
                oEvent.pref_milestone_id = System.Guid.Parse(hdnMilestoneId.Value)
            Else
                oEvent.name = hdntxtMilestoneName.Value.Trim
                oEvent.Event_Title = hdntxtMilestoneName.Value.Trim
            End If
            oEvent.created_by_id = System.Guid.Parse(Session("gs_user_id"))
            oEvent.Event_Type_ID = System.Guid.Parse("00000001-0000-0000-0000-000000000000")
            oEvent.EventType = "Milestone"
            oEvent.clc_project_name_full = ProjectName
            oEvent.clc_project_name = Session("pname").ToString
            oEvent.clc_project_number = Session("pnum").ToString
            oEvent.clc_eventstatus = "Pending"
            oEvent.sort_order = 0
            oEvent.EventAllDay = False
            oEvent.GUIDevent_id = Guid.NewGuid
            oEvent.SaveRecord("", "")
            Dim oEventAttendee As New clsEvent_Attendees
            Dim query As String
            query = ""
            query = "select event_id from event where GUIDevent_id = @GUIDevent_id;"
            ' The integer key is fetched by the new GUID after the save, as in
            ' btnAddAllMilestone_Click, and kept in events for the second attendee row.
            oEventAttendee.Event_id_Attendee = fp_GetParamScalar(query, New SqlParameter("@GUIDevent_id", oEvent.GUIDevent_id.ToString))
            Dim events As Integer = oEventAttendee.Event_id_Attendee
            oEventAttendee.user_id_Attendee = Session("gs_user_id")
            oEventAttendee.clc_user_name_Attendee = HttpContext.Current.Session("UserName")
            oEventAttendee.ol_client_id_Attendee = 1
            oEventAttendee.Insert_AssignProjectContactstoAsAttendee("Team")

            query = ""
            ' Lists the project's contacts. Only the first row returned is added as an attendee,
            ' and a project with no contacts gets only the current user.
            query = "SELECT C.contact_id,contact_name FROM project_contact pc INNER JOIN Contact C ON C.Contact_ID=pc.Contact_ID where project_id=@project_id;"
            Dim dttable As New DataTable
            dttable = fp_GetParamDataTable(query, New SqlParameter("@project_id", ProjectID))


            If Not dttable Is Nothing AndAlso dttable.Rows.Count > 0 Then
                Dim oEventAttendee1 As New clsEvent_Attendees
                oEventAttendee1.Event_id_Attendee = events
                oEventAttendee1.ol_client_id_Attendee = 1
                oEventAttendee1.clc_user_name_Attendee = dttable.Rows(0)("contact_name").ToString
                oEventAttendee1.contact_id_Attendee = dttable.Rows(0)("contact_id").ToString
                oEventAttendee1.Insert_AssignProjectContactstoAsAttendee("")

            End If
            ' The refill of the dropdown afterwards removes the chosen preset, because it now has
            ' a milestone event on this project.
            fb_bindGridMilestone()
            'REMOVE MILESTONES ADDED FROM THE DROPDOWN
            fp_fillDropDownPrefMilestones()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub imgbtnSaveData_Click(sender As Object, e As ImageClickEventArgs) Handles imgbtnSaveData.Click
        ' The save button only calls fp_SaveProjectData.
        fp_SaveProjectData()
    End Sub

    ''' <summary>
    ''' Runs a parameterized query on the session connection and returns every row in a DataTable.
    ''' SqlDataAdapter.Fill opens a closed connection itself and closes it again afterwards, so no
    ''' explicit Open is needed here. A query that returns no rows gives an empty table, not
    ''' Nothing.
    ''' </summary>
    Private Function fp_GetParamDataTable(ByVal query As String, ByVal ParamArray parameters() As SqlParameter) As DataTable
        Dim dt As New DataTable
        ' The connection comes from Session("cnGlobal") and is not disposed here, so it stays
        ' available to later calls in the session.
        Using cmd As New SqlCommand(query, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.AddRange(parameters)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when there are no rows. The connection
    ''' is opened only if it was closed, and the Finally restores that closed state even when the
    ''' query throws, so a connection that was already open is left open.
    ''' </summary>
    Private Function fp_GetParamScalar(ByVal query As String, ByVal ParamArray parameters() As SqlParameter) As Object
        Dim cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
        Dim wasClosed As Boolean = (cn.State = System.Data.ConnectionState.Closed)
        If wasClosed Then cn.Open()
        Try
            Using cmd As New SqlCommand(query, cn)
                cmd.Parameters.AddRange(parameters)
                ' Returning inside Using still disposes the command, and the Finally still runs,
                ' before the value reaches the caller.
                Return cmd.ExecuteScalar()
            End Using
        Finally
            If wasClosed Then cn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Deletes a publication by the GUID in the row's first cell, then calls fp_bindPublications.
    ''' </summary>
    Private Sub gridPublications_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridPublications.DeleteCommand
        Try
            Dim oProjectPublicationID As System.Guid
            oProjectPublicationID = System.Guid.Parse(e.Item.Cells(0).Text)
            Dim oProjectPublication As New project_publication
            oProjectPublication.Delete_project_publication(oProjectPublicationID)
            fp_bindPublications()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes an award by the GUID in the row's first cell, then calls fp_bindAwards.
    ''' </summary>
    Private Sub gridAward_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridAward.DeleteCommand
        Try
            Dim oProjectAwardID As System.Guid
            oProjectAwardID = System.Guid.Parse(e.Item.Cells(0).Text)
            Dim oProjectAward As New project_award
            oProjectAward.Delete_project_award(oProjectAwardID)
            fp_bindAwards()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Handles only "Update" from the publication rows and saves name, year and flag_use back by
    ''' the row's key.
    ''' </summary>
    Private Sub gridPublications_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridPublications.ItemCommand
        Try
            If e.CommandName = "Update" Then
                Dim oProjectPublication As New project_publication
                oProjectPublication.project_publication_id = System.Guid.Parse(e.Item.Cells(0).Text)
                oProjectPublication.publication_name = CType(e.Item.FindControl("txtPublicationName"), TextBox).Text
                ' A blank year leaves publication_year unset. CShort throws on text that is not
                ' numeric or is outside -32768 to 32767, for example "2024a", and the Catch then
                ' skips the update entirely.
                If Not String.IsNullOrEmpty(CType(e.Item.FindControl("txtPublicationYear"), TextBox).Text) Then

                    oProjectPublication.publication_year = CShort(CType(e.Item.FindControl("txtPublicationYear"), TextBox).Text)
                End If
                oProjectPublication.sort_order = 0
                ' The checkbox maps to 1 when checked and 0 when not, so flag_use is always
                ' written as 0 or 1.
                If CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked = True Then
                    oProjectPublication.flag_use = 1
                Else
                    oProjectPublication.flag_use = 0
                End If

                oProjectPublication.Update_project_publication(System.Guid.Parse(e.Item.Cells(0).Text))
                fp_bindPublications()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works like the publication update, but the key is passed only as the argument to
    ''' Update_project_award and is not set on the object.
    ''' </summary>
    Private Sub gridAward_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridAward.ItemCommand
        Try
            If e.CommandName = "Update" Then
                Dim oProjectAward As New project_award
                oProjectAward.name = CType(e.Item.FindControl("txtAwardName"), TextBox).Text
                If Not String.IsNullOrEmpty(CType(e.Item.FindControl("txtAwardYear"), TextBox).Text) Then
                    oProjectAward.award_year = CShort(CType(e.Item.FindControl("txtAwardYear"), TextBox).Text)
                End If
                oProjectAward.sort_order = 0
                If CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked = True Then
                    oProjectAward.flag_use = 1
                Else
                    oProjectAward.flag_use = 0
                End If
                oProjectAward.Update_project_award(System.Guid.Parse(e.Item.Cells(0).Text))
                fp_bindAwards()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Every row other than the header and footer gets an edit button that opens
    ''' ProjectPublicationDetailView.aspx in a 1080 by 600 popup, with the row key from the first
    ''' cell passed as the second argument. The key text goes straight into the script string.
    ''' </summary>
    Private Sub gridPublications_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridPublications.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim ID As String = e.Item.Cells(0).Text
            CType(e.Item.FindControl("lnkEdit"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "_Open_Popup_Window('ProjectPublicationDetailView.aspx', '" + ID + "', 1080, 600)")
        End If


    End Sub

    ''' <summary>
    ''' Same popup wiring as the publication grid, pointing at ProjectAwardDetailView.aspx.
    ''' </summary>
    Private Sub gridAward_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridAward.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim ID As String = e.Item.Cells(0).Text
            CType(e.Item.FindControl("lnkEdit"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "_Open_Popup_Window('ProjectAwardDetailView.aspx', '" + ID + "', 1080, 600)")
        End If

    End Sub

#Region "AccuredToggle"
    ''' <summary>
    ''' Recalculates the profit fields for the selected basis and records the choice in
    ''' Session("radioAccured") as 1 for accrued or 0 for cash.
    ''' </summary>
    Private Sub refresh()
        If (radioAccured.Checked) Then
            fp_AccruedCalculations()
            Session("radioAccured") = 1
        Else
            fp_CashCalculations()
            Session("radioAccured") = 0
        End If
    End Sub
    ''' <summary>
    ''' Computes accrued profit as net invoiced amount minus cost of time and expenses, and
    ''' profitability as 1 minus cost over invoiced. For example, invoices net of tax of 1000 and
    ''' cost of 750 give a profit of 250 and "25%".
    ''' </summary>
    Private Sub fp_AccruedCalculations()
        Dim query As String
        Dim Value As Double = 0
        Dim InvoiceAmount As Double
        Dim ProfileTCE As Double
        Dim isDivideByZero As Boolean = False
        ' Each SUM is taken over ISNULL values, so NULL amounts count as zero. With no invoices at
        ' all, SUM returns NULL, which the DBNull check below turns into 0.
        query = "SELECT SUM(ISNULL(invoice_amount,0)) - SUM(ISNULL(tax_amount1, 0))- SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = @project_id"
        Dim ProfileBillAccruedNetandTaxPlusOOP As Double
        Dim InvoiceDT As New DataTable
        InvoiceDT = fp_GetParamDataTable(query, New SqlParameter("@project_id", Session("pid").ToString))
        If InvoiceDT.Rows.Count > 0 AndAlso InvoiceDT.Rows(0)("NetAccurued") IsNot DBNull.Value Then
            InvoiceAmount = InvoiceDT.Rows(0)("NetAccurued")
        Else
            InvoiceAmount = 0
        End If
        ' Cost is hours times cost_rate, with NULL treated as zero. Rows whose completion_image
        ' contains INCOMPLETE are excluded. Rows with a NULL completion_image are excluded too,
        ' because NOT LIKE on NULL is not true.
        query = "select SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = @project_id AND completion_image NOT LIKE '%INCOMPLETE%'"
        InvoiceDT = fp_GetParamDataTable(query, New SqlParameter("@project_id", Session("pid").ToString))
        If InvoiceDT.Rows.Count > 0 AndAlso InvoiceDT.Rows(0)(0) IsNot DBNull.Value Then
            ProfileTCE = InvoiceDT.Rows(0)(0)
        Else
            ProfileTCE = 0
        End If
        Value = InvoiceAmount - ProfileTCE
        Dim sign As Integer
        If (Value < 0) Then
            sign = -1
        Else
            sign = 1
        End If
        ' With no invoiced amount, the division is skipped and the ratio stays at its default of
        ' 0. The output then reads "0%" even when costs exist, while the profit shows the negative
        ' cost.
        If (InvoiceAmount = 0) Then
            isDivideByZero = True
        Else
            If (isDivideByZero = False) Then
                ' If cost equals the invoiced amount, for example 500 against 500, the ratio is
                ' exactly 0, and the Else branch below keeps it at 0.
                ProfileBillAccruedNetandTaxPlusOOP = 1 - ProfileTCE / InvoiceAmount

                If ProfileBillAccruedNetandTaxPlusOOP <> 0 Then
                    sign = 1

                Else
                    ProfileBillAccruedNetandTaxPlusOOP = 0
                    isDivideByZero = False
                End If
            End If
        End If

        ' Math.Round with two digits uses banker's rounding by default, so 2.345 becomes 2.34. The
        ' Double is then turned into text in the current culture, and Page_PreRender later
        ' reapplies currency format to these three boxes.
        txtTotalCostToDate.Text = Math.Round(ProfileTCE, 2)
        txtNetBillPlusMarkup.Text = Math.Round(InvoiceAmount, 2)
        txtTotalAccuredProfit.Text = Math.Round(Value, 2)
        ' The ratio is scaled to a percentage before rounding, so 0.25 becomes 25, and "%" is
        ' appended as text.
        txtProfitability.Text = Math.Round(ProfileBillAccruedNetandTaxPlusOOP * 100, 2)
        txtProfitability.Text += "%"
    End Sub
#End Region


End Class

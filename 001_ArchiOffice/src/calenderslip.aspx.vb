Imports System.Data.SqlClient
Imports System.Web.UI
Imports Jayrock.Json
Partial Public Class calenderslip
    Inherits System.Web.UI.Page

    Private ls_sql As String = ""

    ''' <summary>
    ''' Runs on every request: it checks the session first, registers the hidden fields and, only on
    ''' the first load, reads the "arguments" query value to prepare the form.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current session ID ends the response after writing the
        ' timeout message, so none of the code below runs for that request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on postbacks as well as on the first load.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' "arguments" is a comma-separated list: project id, event id and an optional third
            ' flag. For example, "P1,42,True" gives project "P1", event 42 and a visible team
            ' member list. With only two parts, the list stays hidden.
            Dim _array As Array = Request.Params("arguments").Split(",")
            Dim projectid As String = _array(0)
            ' The event id is kept in ViewState because fp_CreateSlip runs on a later postback.
            ' There it is converted with CLng, so it must be numeric.
            ViewState("event_id") = _array(1)
            If _array.Length() = 3 Then
                ' The string element is compared with a Boolean, so VB converts the text, such as
                ' "True" or "False", before comparing.
                If _array(2) = True Then
                    Me.Label3.Text = "Please select a Team Member, Project Phase, and Code to be used on the Time Sheet"
                    ' Setting display to block is the signal that fp_CreateSlip reads to build a
                    ' slip for the chosen member instead of for the event's attendees.
                    Me.lblTM.Style.Add("display", "block")
                    Me.ddTeamMembers.Style.Add("display", "block")
                    Dim ls_sql As String = "SELECT contact.contact_name, project_member.user_id "
                    ls_sql = ls_sql & "FROM project_member, [user_table] u, contact "
                    ' Single quotes in the project id are doubled so the value stays inside the
                    ' SQL string literal.
                    ls_sql = ls_sql & "WHERE project_member.project_id = '" & projectid.Replace("'", "''") & "' "
                    ls_sql = ls_sql & "AND u.user_id = project_member.user_id "
                    ls_sql = ls_sql & "AND contact.contact_id = u.contact_id "
                    ls_sql = ls_sql & "ORDER BY contact.contact_name ASC"
                    ' The list shows contact names and posts back the matching user_id, which
                    ' fp_CreateSlip looks up in user_table.
                    Me.ddTeamMembers.DataSource = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), ls_sql)
                    Me.ddTeamMembers.DataValueField = "user_id"
                    ddTeamMembers.DataTextField = "contact_name"
                    ddTeamMembers.DataBind()
                End If
            End If
            Hidden_Project_id.Value = projectid
        End If
    End Sub

    Private Sub calenderslip_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Registers a script block that closes the browser window once the response is rendered; both
    ''' close buttons and the save path end here.
    ''' </summary>
    Private Sub fp_Close()
        ClientScript.RegisterClientScriptBlock(GetType(calenderslip), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    Protected Sub LnkOk_Click(sender As Object, e As EventArgs) Handles LnkOk.Click
        fp_saverecord()
    End Sub

    Protected Sub cmdOk_Click(sender As Object, e As ImageClickEventArgs) Handles cmdOk.Click
        fp_saverecord()
    End Sub

    Protected Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' The window closes only after fp_CreateSlip returns normally; if it throws, fp_Close is
    ''' skipped and the exception propagates.
    ''' </summary>
    Private Sub fp_saverecord()
        fp_CreateSlip()
        fp_Close()
    End Sub

    ''' <summary>
    ''' Reads the target users and the event row, then builds and saves one Time_Expense per user.
    ''' The ParamList names every field that was set, and a flag records whether any needed data was
    ''' missing.
    ''' </summary>
    Public Sub fp_CreateSlip()
        Try
            'Creates the slips
            Dim ds_userlist As DataTable
            ' With the member list visible, only the selected member gets a slip; otherwise every
            ' attendee of the event with a non-null user id gets one.
            If Me.ddTeamMembers.Style("display").ToLower() = "block" Then
                ds_userlist = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), "select user_id, clc_user_name from user_table where user_id='" & Me.ddTeamMembers.SelectedValue.Replace("'", "''") & "';")
            Else
                ds_userlist = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), "SELECT event_attendee.user_id, user_table.clc_user_name FROM event_attendee INNER JOIN user_table ON event_attendee.user_id = user_table.user_id WHERE (event_attendee.user_id IS NOT NULL) AND event_id = " & CLng(ViewState("event_id")) & ";")
            End If
            ' The event row is read once and then indexed as row 0 for every user, so the event id
            ' must match an existing event.
            Dim ds_eventslip As DataTable = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), "select event_date," & _
                                                            "project_id,duration,start_time,end_time,description from event where event_id=" & CLng(ViewState("event_id")) & "")
            'Create a slip record for each user on each event
            For Each r As Object In ds_userlist.Rows 'For everyone that is working on project
                Dim lo_newslip As New Time_Expense
                Dim al_newslip As New ArrayList

                ' Each slip gets its own new GUID as its key.
                lo_newslip.time_expense_id = Guid.NewGuid()
                al_newslip.Add("time_expense_id")
                lo_newslip.ol_client_id = 1
                al_newslip.Add("ol_client_id")
                ' Missing data does not stop the save; this flag only decides which completion
                ' image the slip carries.
                Dim lb_incomplete As Boolean = False
                ' Appending "" turns a DBNull date into an empty string, so a missing date marks
                ' the slip incomplete instead of failing in CDate.
                If ds_eventslip(0)("event_date") & "" <> "" Then
                    lo_newslip.slip_date = CDate(ds_eventslip(0)("event_date")).Date
                    al_newslip.Add("slip_date")
                Else
                    lb_incomplete = True
                End If


                If Not IsDBNull(ds_eventslip(0)("project_id")) Then
                    lo_newslip.project_id = ds_eventslip(0)("project_id")
                    al_newslip.Add("project_id")
                Else
                    lb_incomplete = True
                End If

                ' An empty job code text marks the slip incomplete. The id comes from the hidden
                ' field: for "id|.name" only the part before the first "|" is parsed. If the text
                ' is filled but the hidden value is empty, no job code is set and the slip is not
                ' flagged.
                If Me.txt_jobcode.Text <> "" Then
                    If Me.Hidden_jobcode.Value <> "" Then
                        lo_newslip.job_code_id = Guid.Parse(IIf(Hidden_jobcode.Value.Contains("|."), Hidden_jobcode.Value.Split("|")(0), Hidden_jobcode.Value))
                        al_newslip.Add("job_code_id")
                    End If
                Else
                    lb_incomplete = True
                End If

                If Me.txt_projectphase.Text <> "" Then
                    If Me.Hidden_projectphase.Value <> "" Then
                        lo_newslip.phase_id = Guid.Parse(IIf(Hidden_projectphase.Value.Contains("|."), Hidden_projectphase.Value.Split("|")(0), Hidden_projectphase.Value))
                        al_newslip.Add("phase_id")
                    End If
                Else
                    lb_incomplete = True
                End If


                lo_newslip.user_id = r("user_id")
                al_newslip.Add("user_id")
                lo_newslip.slip_type_id = 1
                al_newslip.Add("slip_type_id")
                ' A null, empty or zero duration marks the slip incomplete; a duration of 1.5, for
                ' example, is stored as 1.5 hours.
                If ds_eventslip(0)("duration") & "" <> "" AndAlso ds_eventslip(0)("duration") <> 0 Then
                    lo_newslip.hours = ds_eventslip(0)("duration")
                    al_newslip.Add("hours")
                Else
                    lb_incomplete = True
                End If
                ' Start and end combine the event date with each time value. If a conversion
                ' fails, both fields, or only end_time, are left unset and unlisted, and the slip
                ' is not flagged.
                Try
                    lo_newslip.start_time = CDate(ds_eventslip(0)("event_date")).Date & " " & CDate(ds_eventslip(0)("start_time"))
                    al_newslip.Add("start_time")
                    lo_newslip.end_time = CDate(ds_eventslip(0)("event_date")).Date & " " & CDate(ds_eventslip(0)("end_time"))
                    al_newslip.Add("end_time")
                Catch ex As Exception

                End Try
                lo_newslip.rate_type_id = 1
                al_newslip.Add("rate_type_id")
                lo_newslip.charge_status_id = 1
                al_newslip.Add("charge_status_id")
                lo_newslip.description = ds_eventslip(0)("description") & ""
                al_newslip.Add("description")
                lo_newslip.flag_reimbursable = 0
                al_newslip.Add("flag_reimbursable")

                lo_newslip.create_date = Today()
                al_newslip.Add("create_date")
                lo_newslip.modify_date = Today()
                al_newslip.Add("modify_date")
                ' The cost rate is looked up per user in User_Hr; an empty result stores a rate of
                ' 0 and marks the slip incomplete.
                Dim ls_CostRate As String = gf_ExecuteQueryScalar("SELECT Cost_rate FROM User_Hr WHERE User_ID='" & r("user_id").ToString & "'", Session("cnGlobal"))
                al_newslip.Add("cost_rate")
                If ls_CostRate <> "" Then
                    lo_newslip.cost_rate = ls_CostRate
                    al_newslip.Add("cost_rate")
                Else
                    lb_incomplete = True
                    lo_newslip.cost_rate = 0
                    al_newslip.Add("cost_rate")
                End If


                ' These totals are copied before SetTotals and assigned again after it, so the
                ' saved values reflect the computed total.
                lo_newslip.clc_total = lo_newslip.total
                al_newslip.Add("clc_total")
                lo_newslip.clc_time_hours = lo_newslip.hours
                al_newslip.Add("clc_time_hours")
                lo_newslip.clc_time_total = lo_newslip.total
                al_newslip.Add("clc_time_total")
                lo_newslip.clc_display_phasename = Me.txt_projectphase.Text
                al_newslip.Add("clc_display_phasename")
                lo_newslip.clc_display_jobcodename = Me.txt_jobcode.Text
                al_newslip.Add("clc_display_jobcodename")
                lo_newslip.clc_display_user_name = r("clc_user_name")
                al_newslip.Add("clc_display_user_name")
                ' Job code rates and project details are applied only when the event has a
                ' project; a false result from gf_setProjectInfo marks the slip incomplete.
                If Not IsDBNull(ds_eventslip(0)("project_id")) Then
                    Call Time1.gf_SetJobCodeRate(lo_newslip, al_newslip, True, False, False)
                    If Not TimeAndExpense.gf_setProjectInfo(ds_eventslip(0)("project_id").ToString(), lo_newslip, al_newslip) Then
                        lb_incomplete = True
                    End If
                End If


                ' Tax fields are added to the saved field list only when the slip applies tax.
                If lo_newslip.ApplyTax Then
                    al_newslip.Add("tax_method")
                    al_newslip.Add("tax1")
                    al_newslip.Add("tax2")
                    al_newslip.Add("flag_tax1")
                    al_newslip.Add("flag_tax2")
                End If
                lo_newslip.SetTotals()
                al_newslip.Add("total")
                al_newslip.Add("total_with_tax")
                lo_newslip.clc_total = lo_newslip.total
                lo_newslip.clc_time_total = lo_newslip.total
                Session("IMAGE_PATH") = "../AO_Images/"
                If lb_incomplete = True Then
                    lo_newslip.completion_image = Session("IMAGE_PATH") & "slip_incomplete.png"
                    al_newslip.Add("completion_image")
                Else
                    lo_newslip.completion_image = Session("IMAGE_PATH") & "slip_complete.png"
                    al_newslip.Add("completion_image")
                End If
                ' ParamList is assigned after every field name has been added, so it covers all
                ' values set above.
                lo_newslip.ParamList = al_newslip
                ' A return of 0 counts as failure and ends the loop; slips saved in earlier
                ' iterations are not undone here.
                If lo_newslip.CreateUpdateTimeExpense(False, False) = 0 Then Throw New ApplicationException("The time slip could not be saved.")
            Next

        Catch ex As Exception
            ' The error is traced and rethrown, so the caller's fp_Close does not run and the
            ' window stays open.
            Trace.Write(ex.ToString)
            Throw
        End Try


    End Sub

    Protected Sub txt_projectphase_TextChanged(sender As Object, e As EventArgs) Handles txt_projectphase.TextChanged

    End Sub

End Class

' Fills the TEDetail page's filter dropdowns, the grid of one day's time and expense slips, and
' fixed lookup lists, then sets the status label and approval controls just before rendering.
' Session values tie the parts together: "gridDate" picks the day, "cnGlobal" supplies the
' connection, and "DVEMP" and "DVPRJ" carry the employee and project choices from one fill to the
' next. fp_FillProjectDD and fp_FillTEGrid both filter on ddEmployee.SelectedValue, so the
' employee list must be filled first. A user who lacks either the view_all or the view_hours_all
' right is held to their own records throughout.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class TEDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds one SQL query from the employee, project and date filters, binds its rows to
    ''' gridDetails, and saves the current dropdown choices to Session for the next fill. Any
    ''' exception ends the method silently, possibly after the grid is already bound.
    ''' </summary>
    Private Sub fp_FillTEGrid(Optional ByVal pChoice As String = "ALL")
        Try
            ' The grid is only filled for the ENTERPRISE product flavor. For any other flavor the
            ' grid keeps whatever it last held.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper <> "ENTERPRISE" Then
                Exit Sub
            End If

            ' Slip_Type_Id 1 gives a 'Time' row in blue and any other value an 'Expense' row in
            ' green. RowDataBound reads BackColor to paint each row, and a NULL Hours value shows
            ' as 0.
            Dim lsb_SQL As String = "SELECT "
            lsb_SQL &= "time_expense_id AS TEID,"
            lsb_SQL += "CASE Slip_Type_Id WHEN 1 THEN 'Time' ELSE 'Expense' END AS TE_Type,"
            lsb_SQL += "p.project_name as  Project,"
            lsb_SQL += "isnull( CONVERT(VARCHAR(10),Hours) ,0)AS Hours,"
            lsb_SQL += "CASE Slip_Type_Id WHEN 1 THEN '#B5D2EC' ELSE '#C0D8A8' END AS BackColor,"
            lsb_SQL += "isnull(total,0) as total, "
            lsb_SQL += " hours "
            lsb_SQL += "FROM Time_Expense TE"
            lsb_SQL += " left join project P on TE.project_id=P.project_id "
            ' A blank or Guid.Empty selection means no employee filter.
            If ddEmployee.SelectedValue <> "" Then
                If ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                    ' Both rights are needed to see other users. For example, a user with view_all
                    ' but not view_hours_all is held to their own user_id, whatever employee is
                    ' selected.
                    If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse _
                          Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                        lsb_SQL &= " WHERE TE.user_id ='" & Session("gs_user_id").ToString & "' "
                    Else
                        lsb_SQL &= " WHERE user_ID='" & Replace(ddEmployee.SelectedValue, "'", "''") & "' "
                    End If
                Else
                    ' "WHERE 1=1" opens the clause, so each later filter can always begin with
                    ' AND.
                    lsb_SQL += "WHERE 1=1 "
                End If
            Else
                lsb_SQL += "WHERE 1=1 "
            End If

            ' This repeats the own-records restriction even when no employee is chosen. Without
            ' it, a limited user picking the blank entry would see every user's slips.
            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse _
                  Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                lsb_SQL &= " and TE.user_id ='" & Session("gs_user_id").ToString & "' "
            End If

            ' The blank project entry inserted by fp_FillProjectDD means no project filter.
            If ddProject.SelectedValue <> "" Then
                lsb_SQL &= "AND te.project_id='" & Replace(ddProject.SelectedValue, "'", "''") & "' "
            Else
                lsb_SQL += "AND 1=1 "
            End If

            ' Only slips dated on Session("gridDate") are shown. The value goes through CDate and
            ' then gf_GetMeDate, so a missing or non-date session value throws and is swallowed by
            ' the Catch.
            lsb_SQL += "AND slip_date ='" & gf_GetMeDate(CStr(CDate(Session("gridDate")))) & "' "
            lsb_SQL += "ORDER BY Slip_Date "

            Dim ldt_Data As New DataTable
            ldt_Data = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), lsb_SQL)
            gridDetails.DataSource = ldt_Data

            ' The bound table is also kept in ViewState under "CommunicationDetails", so it
            ' travels with the page across postbacks.
            Me.ViewState("CommunicationDetails") = gridDetails.DataSource
            gridDetails.DataBind()

            ' fp_FillEmployeeDD and fp_FillProjectDD restore these values on the next fill, so the
            ' filters persist across reloads.
            Session("DVEMP") = ddEmployee.SelectedValue
            Session("DVPRJ") = ddProject.SelectedValue

            ' This runs only when the posted event source is "selctrowid". If that form field is
            ' absent, Trim throws, and the Catch ends the method after the grid and session values
            ' are already set.
            If Request.Form(postEventSourceID).Trim() = "selctrowid" Then
                If ldt_Data IsNot Nothing Then
                    If ldt_Data.Rows.Count > 0 Then

                        ' Each TEID is read as a Guid and wrapped in single quotes. Two rows give
                        ' a string like 'id1','id2', ready for an SQL IN list, and it is stored
                        ' under both session keys.
                        Dim teIDs As String = String.Join(",", (From d In ldt_Data Select "'" & Convert.ToString(d.Field(Of Guid?)("TEID")) & "'").ToArray())
                        If Not String.IsNullOrEmpty(teIDs) Then
                            Session("slipsid") = teIDs
                            Session("slipsNavigationID") = teIDs

                        End If
                    End If
                End If

            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Fills two employee lists: ddlteemployee from gf_GetTEEmployees, and ddEmployee (the grid
    ''' filter) through the session connection. Both hold active, non-deleted users only. Any
    ''' exception stops the remaining steps without notice.
    ''' </summary>
    Private Sub fp_FillEmployeeDD()
        'Purpose   : This Function is used  To Fill the Employee Dropdown 

        Try
            Dim ldt_Data As New DataTable
            Dim lsb_SQL As String

            '---Listing Entries in Employee Dropdown

            ldt_Data = gf_GetTEEmployees(Session("gs_user_id").ToString)
            ddlteemployee.DataSource = ldt_Data
            ddlteemployee.DataTextField = "User_Logon" 'clc_user_name
            ddlteemployee.DataValueField = "User_ID"
            ddlteemployee.DataBind()


            ' A limited user's list holds only themselves, so index 0 is selected. Users with both
            ' rights get a leading blank entry whose value is Guid.Empty, which the grid and
            ' project fill treat as no filter.
            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse _
                    Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                ddlteemployee.SelectedIndex = -1
                ddlteemployee.SelectedIndex = 0
            Else
                ddlteemployee.SelectedIndex = -1
                ddlteemployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))

            End If

            If Request.QueryString("Emp") = "" Then
                ' Index 1 is the first real user when the blank entry was inserted. For a limited
                ' user, Items.Count is 1, so Math.Min(1, 0) picks index 0. An empty list gives -1,
                ' which clears the selection.
                ddlteemployee.SelectedIndex = Math.Min(1, ddlteemployee.Items.Count - 1)
            Else
                ' An "Emp" value that is not in the list makes SelectedValue throw. The Catch then
                ' skips the whole ddEmployee fill.
                ddlteemployee.SelectedValue = Request.QueryString("Emp")
            End If


            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse _
              Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                ' This builds the same user query as gf_GetTEEmployees, but runs it on the session
                ' connection. Here the session user id is put in without quote escaping.
                lsb_SQL = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where user_id='" & Session("gs_user_id").ToString & "' and (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' order by User_Logon;"

            Else
                lsb_SQL = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' order by User_Logon ;  "

            End If

            ldt_Data = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), lsb_SQL)
            ddEmployee.DataSource = ldt_Data
            ddEmployee.DataTextField = "User_Logon" 'clc_user_name
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()

            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse _
                      Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                ddEmployee.SelectedIndex = -1
                ddEmployee.SelectedIndex = 0
            Else
                ddEmployee.SelectedIndex = -1
                ddEmployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
            End If

            If Request.QueryString("Emp") = "" Then
                ddEmployee.SelectedValue = Session("gs_user_id").ToString
            Else
                ddEmployee.SelectedValue = Request.QueryString("Emp")

            End If

            ' A remembered employee overrides both the query string and the default. If that value
            ' is no longer in the list, FindByValue returns Nothing, and the Catch leaves the
            ' selection cleared.
            If Session("DVEMP") IsNot Nothing Then
                ddEmployee.SelectedIndex = -1
                ddEmployee.Items.FindByValue(Session("DVEMP")).Selected = True
            Else
                Session("DVEMP") = ddEmployee.SelectedValue
            End If

        Catch ex As Exception
            '---No Error Management
        End Try


    End Sub
    ''' <summary>
    ''' Returns active, non-deleted users ordered by logon name, limited to loginuser unless the
    ''' caller has both view rights. It runs through TypeHelper rather than the session connection,
    ''' and returns Nothing on any failure.
    ''' </summary>
    Shared Function gf_GetTEEmployees(ByVal loginuser As String) As DataTable

        Try
            Dim ls_Sql As String

            Dim lt_DT_Data As New DataTable

            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") OrElse _
           Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                ls_Sql = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' and user_id='" & Replace(loginuser, "'", "''") & "' order by User_Logon ;"

            Else
                ls_Sql = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' order by User_Logon ;"

            End If

            '---Main Body 
            lt_DT_Data = TypeHelper.gf_GetDataTable(ls_Sql)
            '---Post Condition 

            Return lt_DT_Data

        Catch ex As Exception

            ' Callers bind this result directly, so a failure leaves the dropdown with no data
            ' source.
            Return Nothing

        End Try


    End Function
    ''' <summary>
    ''' For each data row, this paints the hours cell and records which grid index holds the slip
    ''' named by the "TEID" query string.
    ''' </summary>
    Private Sub gridDetails_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridDetails.RowDataBound
        Try

            If e.Row.RowType = DataControlRowType.DataRow Then
                ' BackColor comes from the CASE column in fp_FillTEGrid's query.
                CType(e.Row.FindControl("div_Hrs"), HtmlGenericControl).Style.Add("background-color", e.Row.DataItem("BackColor"))
                If Request.QueryString("TEID") <> "" Then
                    If e.Row.DataItem("TEID").ToString = Request.QueryString("TEID") Then
                        ' Only the first match is recorded, because HiddenIndexWanted is set only
                        ' while it is still empty.
                        If HiddenIndexWanted.Value = "" Then
                            HiddenIndexWanted.Value = e.Row.DataItemIndex
                        End If
                    End If
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Lists distinct projects that have at least one Project_Member row, because of the inner
    ''' join. The list is cut to the selected employee's projects when one is chosen. Like the grid,
    ''' it is only filled for the ENTERPRISE flavor.
    ''' </summary>
    Private Sub fp_FillProjectDD()
        'Purpose   : This Function is used  To Fill the Project Dropdown 

        Try
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper <> "ENTERPRISE" Then
                Exit Sub
            End If

            Dim ldt_Data As New DataTable
            Dim lsb_SQL As String

            '---Listing Entries in Project Dropdown

            lsb_SQL = "SELECT distinct project_name,Project.Project_ID From Project "
            lsb_SQL += "INNER JOIN Project_Member ON Project.Project_ID=Project_Member.Project_ID "

            ' Without a real employee (blank or Guid.Empty), no WHERE clause is added, and every
            ' project with a member is listed.
            If ddEmployee.SelectedValue <> "" Then
                If ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                    lsb_SQL += "WHERE Project_Member.user_id='" & Replace(ddEmployee.SelectedValue, "'", "''") & "'"
                End If
            End If
            lsb_SQL += " order by project_name"
            ldt_Data = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), lsb_SQL)
            ddProject.DataSource = ldt_Data
            ddProject.DataTextField = "project_name"
            ddProject.DataValueField = "Project_ID"
            ddProject.DataBind()

            Dim lsfi_Item As ListItem
            lsfi_Item = New ListItem("", "")
            ' The blank entry with an empty value tells fp_FillTEGrid not to filter by project.
            ddProject.Items.Insert(0, lsfi_Item)

            If Session("DVPRJ") IsNot Nothing Then
                ddProject.SelectedIndex = -1
                ' When the employee changes, the remembered project may not be in the new list.
                ' FindByValue then returns Nothing, and the Catch leaves no item explicitly
                ' selected.
                ddProject.Items.FindByValue(Session("DVPRJ")).Selected = True
            Else
                Session("DVPRJ") = ddProject.SelectedValue
            End If

        Catch ex As Exception
            '---No Error Management
        End Try


    End Sub

    ''' <summary>
    ''' Builds the rate-type list in memory with no database call: value 1 is "Employee" and 2 is
    ''' "Fixed Rate". The columns are untyped, so the values bind as strings.
    ''' </summary>
    Private Sub fp_FillRateTypeDD()
        Try

            Dim ldt_Data As New DataTable
            Dim lsb_SQL As String
            Dim ldr_Row As DataRow

            ldt_Data.Columns.Add("ID")
            ldt_Data.Columns.Add("Rate_Type")

            ldr_Row = ldt_Data.NewRow
            ldr_Row.Item(0) = 1
            ldr_Row.Item(1) = "Employee"
            ldt_Data.Rows.Add(ldr_Row)


            ldr_Row = ldt_Data.NewRow
            ldr_Row.Item(0) = 2
            ldr_Row.Item(1) = "Fixed Rate"
            ldt_Data.Rows.Add(ldr_Row)

            ddRateType.DataSource = ldt_Data
            ddRateType.DataTextField = "Rate_Type"
            ddRateType.DataValueField = "ID"
            ddRateType.DataBind()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Builds the charge-status list in memory: 1 is "Charge", 0 is "No Charge" and -1 is "Hold".
    ''' There is no blank entry, so the first item, "Charge", is selected by default.
    ''' </summary>
    Private Sub fp_FillChargeTypeDD()
        Try

            Dim ldt_Data As New DataTable
            Dim lsb_SQL As String
            Dim ldr_Row As DataRow

            ldt_Data.Columns.Add("ID")
            ldt_Data.Columns.Add("Charge_Type")

            ldr_Row = ldt_Data.NewRow
            ldr_Row.Item(0) = 1
            ldr_Row.Item(1) = "Charge"
            ldt_Data.Rows.Add(ldr_Row)


            ldr_Row = ldt_Data.NewRow
            ldr_Row.Item(0) = 0
            ldr_Row.Item(1) = "No Charge"
            ldt_Data.Rows.Add(ldr_Row)

            ldr_Row = ldt_Data.NewRow
            ldr_Row.Item(0) = -1
            ldr_Row.Item(1) = "Hold"
            ldt_Data.Rows.Add(ldr_Row)

            ddChargeStatus.DataSource = ldt_Data
            ddChargeStatus.DataTextField = "Charge_Type"
            ddChargeStatus.DataValueField = "ID"
            ddChargeStatus.DataBind()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_FillRolesDD()
        'Purpose : To Fill The Role Dropdown From the Table VL_VALUE based on Vl_ID

        Try
            Dim ldt_Data As New DataTable
            Dim lsb_SQL As String
            ' Reads the value-list entries for vl_id 4, ordered by description. A blank entry goes
            ' first, so no role is chosen by default.
            lsb_SQL = "SELECT vl_values_id, description From value_lists_values WHERE vl_id=4 order by description;"


            ldt_Data = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), lsb_SQL)
            ddRole.DataSource = ldt_Data
            ddRole.DataTextField = "description"
            ddRole.DataValueField = "vl_values_id"
            ddRole.DataBind()



            ddRole.Items.Insert(0, New ListItem("", ""))


        Catch ex As Exception

        End Try

    End Sub

    Private Sub fp_FillddExpenseTypeDD()

        Try

            Dim ldt_Data As New DataTable
            Dim lsb_SQL As String


            ' Lists account codes of type EXPENSE (matched case-insensitively through upper) for
            ' the session's client id. The client id is added without quotes, so it must be
            ' numeric for the query to run.
            lsb_SQL = "SELECT name,account_code_id AS ID From account_code " & _
                     " WHERE upper(account_type) = 'EXPENSE' AND ol_client_id = " & Session("gs_ol_client") & " order by name ASC;;"

            ldt_Data = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), lsb_SQL)
            ddExpenseType.DataSource = ldt_Data
            ddExpenseType.DataTextField = "name"
            ddExpenseType.DataValueField = "ID"
            ddExpenseType.DataBind()

            ddExpenseType.Items.Insert(0, New ListItem("", ""))

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs last before rendering, so the status label and panels reflect any slip loaded during
    ''' the postback.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            If _istime = True Then
                HiddenEntryType.Value = "TIME"
            Else
                HiddenEntryType.Value = "EXPENSE"
            End If


            '*********************************************************************
            '*********   CODE TO APPEND THE IMAGE TO DISPLAY AT UI   *************
            '*********************************************************************
            imgSlipstatus.ImageUrl = imgSlipstatus.ImageUrl.Replace("media:///", "../AO_Images/")

            ' The first match decides the status label, and an empty URL counts as Incomplete. A
            ' URL matching none of these names leaves the label text unchanged.
            If String.IsNullOrEmpty(imgSlipstatus.ImageUrl) Then
                lblTEStatus.Text = "Incomplete"

            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_COMPLETE") Then
                lblTEStatus.Text = "complete"

            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_INCOMPLETE") Then
                lblTEStatus.Text = "Incomplete"

            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_DRAFT") Then
                lblTEStatus.Text = "Draft"

            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_BILLED") Then
                lblTEStatus.Text = "Billed"

            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_APPROVED") Then
                lblTEStatus.Text = "Approved"

            End If

            '*********************************************************************

            Label1.Focus()

            '*********************************************************************
            '*************** CODE TO MAKE APPROVE CONTROLS VISIBLE ***************
            '*********************************************************************
            If _timeexpenseObj IsNot Nothing Then
                ' The approval panel is only ever turned on here. It needs a completion image, a
                ' non-zero State, a project that requires approval, and a slip that is not
                ' incomplete.
                If Not String.IsNullOrEmpty(_timeexpenseObj.completion_image) AndAlso _timeexpenseObj.State <> 0 AndAlso _timeexpenseObj.clc_project_requires_approval = 1 AndAlso Not _timeexpenseObj.completion_image.ToUpper.Contains("SLIP_INCOMPLETE") Then
                    pnlApprovedcontrols.Visible = True
                    pnlApprovedcontrols.Enabled = True
                End If
                ' This match is case-sensitive, unlike the upper-cased checks above. If
                ' completion_image is Nothing while flag_approved is 1, Contains throws and the
                ' Catch skips the label step below, though Finally still runs.
                If _timeexpenseObj.flag_approved = 1 AndAlso _timeexpenseObj.completion_image.Contains("slip_approved.png") Then
                    pnlTextFields.Attributes.Add("disabled", "disabled")

                Else
                    pnlTextFields.Attributes.Remove("disabled")

                End If
            End If
            '*********************************************************************

            '*********************************************************************
            '***************** CODE TO MAKE TIME EXPENSE APPROVED LABEL
            '*********************************************************************
            If _timeexpenseObj IsNot Nothing AndAlso _timeexpenseObj.flag_approved = 1 Then
                lblApprovedBy.Visible = True
            Else
                lblApprovedBy.Visible = False
            End If
            '*********************************************************************


            If String.IsNullOrEmpty(txtDate.Text) = False Then

            End If
        Catch ex As Exception
        Finally
            ' Runs in Finally, so the BASIC-flavor layout is applied even when an earlier step
            ' throws.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                txttask.Visible = False
                txtStartTime.ReadOnly = False
                txtEndTime.ReadOnly = False

                Dim state As String
                state = lblTEStatus.Text.ToString
                ' This is a substring test on the status text. "Draft", "Billed" and "Approved"
                ' lock the cost rate, while "complete" and "Incomplete" do not appear in the text.
                If ("Draft Billed Approved".Contains(state)) Then
                    txtusercostrate.Enabled = False
                End If

            End If
        End Try
    End Sub

    ''' <summary>
    ''' The project list is refilled before the grid, so the grid filters by the new employee's
    ''' projects and saves that choice back to Session("DVPRJ").
    ''' </summary>
    Private Sub ddEmployee_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmployee.SelectedIndexChanged
        Try

            fp_FillProjectDD()

            fp_FillTEGrid("ALL")

            fp_InitilizeControl()
            hdnBufferState.Value = "0"
            setUserName()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Selects the employee saved in the user's time_expense_slip_emp preference in ddlteemployee,
    ''' when that employee is present. It then copies the name to txtEmpName and the id to
    ''' HiddenEmpName. A Guid.Empty preference, or one not in the list, changes nothing.
    ''' </summary>
    Private Sub setUserName()
        Dim lgd_empid As Guid = Guid.Empty
        Try
            ' The preference is fetched twice, once for the check and once for the value.
            If TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_emp <> Guid.Empty Then
                lgd_empid = TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_emp

                ddlteemployee.SelectedIndex = -1
                If Not ddlteemployee.Items.FindByValue(lgd_empid.ToString) Is Nothing Then
                    ddlteemployee.Items.FindByValue(lgd_empid.ToString).Selected = True
                    txtEmpName.Text = ddlteemployee.SelectedItem.Text
                    HiddenEmpName.Value = ddlteemployee.SelectedValue
                    lgd_empid = Guid.Parse(HiddenEmpName.Value.Trim)
                End If

            End If

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' This is the same refresh as the employee handler, minus the project refill, since the
    ''' project list does not depend on the project choice.
    ''' </summary>
    Private Sub ddProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProject.SelectedIndexChanged
        fp_FillTEGrid("ALL")
        fp_InitilizeControl()
        hdnBufferState.Value = "0"
        setUserName()
    End Sub
    Private Sub cmdAddUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddUpdate.Click

        fp_CreateUpdate_TimeExpense(False)
    End Sub
End Class

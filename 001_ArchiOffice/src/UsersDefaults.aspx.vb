' Code-behind for a per-client user defaults preferences page: it loads and saves Skype use,
' charge and cost rates, and salary values, a list of users chosen for patch-update reminders, and
' the current user's event notification settings. Page_Load checks the session, then fills the
' controls through fp_fillControls on first load. cmdSave_Click writes the values back, inserting
' the defaults row if none exists yet. Currency formatting is stripped before saving and reapplied
' in Page_PreRender.
Imports ArchiOffice.AOCulture
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.mdlData
Imports ArchiOffice.preferences_user_defaults
Imports ArchiOffice.Security
Imports ArchiOffice.mdlGlobalFunctions
Imports ArchiOffice.TimeLockRegLic

#End Region

Partial Public Class UsersDefaults
    Inherits System.Web.UI.Page

#Region "Event Handlers"

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A mismatch between the stored ID and the live session ID is treated as an expired
        ' session, and Response.End stops the request before any other control is filled.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            hdnDecimalSeparator.Value = gf_getDecimalSeparator()
            fp_fillControls()
            ' In HOST mode the patch-reminder controls are hidden.
            If Current.Session("Mode") = "HOST" Then
                txtRemindersFor.Visible = False
                lblPatchUpdate.Visible = False
                Image1.Visible = False
            End If
        End If

        If Not IsPostBack Then gf_SaveUserPageView(Me, SecModules.Preferances, "Defaults:UsersDefaults", "")

        gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub

#End Region

#Region "Subs Procedures"

    Private Sub fp_fillControls()
        Dim dt As DataTable

        Dim qry As String = "SELECT use_skype," &
                  "charge_rate," &
                  "cost_rate," &
                  "dpe_salary," &
                  "dse_salary " &
                  "FROM preferences_user_defaults " &
                  "WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"

        dt = gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), qry)

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            chkUseSkype.Checked = CBool(dt.Rows(0).Item("use_skype"))
            txtChargeRate.Text = dt.Rows(0).Item("charge_rate") & ""
            txtCostRate.Text = dt.Rows(0).Item("cost_rate") & ""
            txtDPESalary.Text = dt.Rows(0).Item("dpe_salary") & ""
            txtDSESalary.Text = dt.Rows(0).Item("dse_salary") & ""
        End If

        ' The query returns only licensed, active users of client 1, with cSEL added as a
        ' selection flag that starts at 0 for every row.
        qry = "SELECT user_logon, user_id, 0 " &
              "AS cSEL FROM [user_table] u " &
              "WHERE u.ol_client_id = 1 " &
              "AND u.is_licensed = 1 " &
              "AND u.status = 'Active' " &
              "ORDER BY u.user_logon;"

        dt = gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), qry)

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            Dim users = gf_GetSettings("", "UsersForUpdatePatchNotification", "", "String")

            ' The saved setting lists user ids joined by the Chr(254) separator. Ids 5 and 9
            ' become '5','9' for the IN filter.
            If users.Trim() <> "" Then
                users = "'" & users & "'"
                users = users.Replace(Chr(254), "','")

                ' user_id is converted to a string so that it matches the quoted ids in the list.
                Dim dr = dt.Select("Convert(user_id, 'System.String') IN (" & users & ")")

                If Not dr Is Nothing AndAlso dr.Count > 0 Then
                    For Each row In dr
                        row.BeginEdit()
                        row("cSEL") = 1
                        row.EndEdit()
                    Next
                    ' AcceptChanges commits the cSEL edits before the table is bound to the grid.
                    dt.AcceptChanges()
                End If
            End If

            gridUsersForNotification.DataSource = dt
            gridUsersForNotification.DataBind()

            ' If no user is flagged, the summary reads "All Users". With two flagged users it
            ' reads "2 Selected", and CountHiddenField is set to 2.
            If dt.Select("cSEL <> 0").Length = 0 Then
                txtRemindersFor.Text = "All Users"
            Else
                txtRemindersFor.Text = dt.Select("cSEL <> 0").Length & " Selected"
                CountHiddenField.Value = dt.Select("cSEL <> 0").Length
            End If
        End If

        ' The notification settings are keyed by the current user id. Minutes default to 15, and
        ' the off flag defaults to False.
        txtEventNotify.Text = gf_GetSettings("", Session("gs_user_id") & "_EventNotificationMinutes", 15, "String")
        chkEventNotify.Checked = gf_GetSettings("", Session("gs_user_id") & "_EventNotificationOff", False, "String")
    End Sub

    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        ' Currency formatting is removed first so that the plain numbers are assigned below.
        ' Page_PreRender formats them again.
        gf_RemoveFormat(Format.AOCurrency, txtChargeRate, txtCostRate,
                        txtDPESalary, txtDSESalary)

        Dim go_PrefUserDefaults As New preferences_user_defaults
        With go_PrefUserDefaults
            .use_skype = CType(chkUseSkype.Checked, Integer)
            ' A blank box leaves its property unset rather than assigning an empty string.
            If txtChargeRate.Text <> "" Then .charge_rate = txtChargeRate.Text
            If txtCostRate.Text <> "" Then .cost_rate = txtCostRate.Text
            If txtDPESalary.Text <> "" Then .dpe_salary = txtDPESalary.Text
            If txtDSESalary.Text <> "" Then .dse_salary = txtDSESalary.Text

            Dim qry As String = "SELECT preferences_user_default_id " &
                      "FROM preferences_user_defaults " &
                      "WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"

            Dim sID = gf_ExecuteQueryScalar(qry, Current.Session("cnGlobal"))

            ' An empty scalar result means the client has no defaults row yet, so one is inserted
            ' under a new Guid. Otherwise the existing row is updated by its id.
            If sID = "" Then
                .ol_client_id = Session("gs_ol_client")
                .preferences_user_default_id = Guid.NewGuid()
                .Insert_preferences_user_defaults()
            Else
                .Update_preferences_user_defaults(Guid.Parse(sID))
            End If
        End With

        Dim sUserIDs = ""
        If gridUsersForNotification.Items.Count > 0 Then
            Dim dgItem As DataGridItem
            For Each dgItem In gridUsersForNotification.Items
                If CType(dgItem.FindControl("chkSelect"), CheckBox).Checked Then
                    ' Cells(2) holds the user id. Ids are joined with Chr(254), and the trailing
                    ' separator is cut off afterwards.
                    sUserIDs += dgItem.Cells(2).Text & Chr(254)
                End If
            Next
            If Len(sUserIDs) > 0 Then sUserIDs = sUserIDs.Substring(0, Len(sUserIDs) - 1)
        End If

        ' The summary text is rebuilt from CountHiddenField rather than from the checkboxes
        ' counted above.
        If CountHiddenField.Value = 0 Then
            txtRemindersFor.Text = "All Users"
        Else
            txtRemindersFor.Text = CountHiddenField.Value & " Selected"
        End If

        gf_WriteSettings("", "UsersForUpdatePatchNotification", sUserIDs)
        ' Non-numeric minutes fall back to 15.
        gf_WriteSettings("", Session("gs_user_id") & "_EventNotificationMinutes", IIf(IsNumeric(txtEventNotify.Text), txtEventNotify.Text, 15))
        gf_WriteSettings("", Session("gs_user_id") & "_EventNotificationOff", chkEventNotify.Checked)
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' Nothing is passed for both arguments, which cmdSave_Click never reads.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        ' hdnBufferState is reset to "0" after a save.
        hdnBufferState.Value = "0"
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' This reapplies the currency format on every render, including after a save has stripped
        ' it.
        gf_ApplyFormat(Format.AOCurrency, txtChargeRate, txtCostRate, txtDPESalary, txtDSESalary)
    End Sub

#End Region

End Class

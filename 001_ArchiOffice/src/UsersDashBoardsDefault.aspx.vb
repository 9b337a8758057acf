''' <summary>
''' The default home screens of one user (Preference/UsersDashBoardsDefault.aspx?UserID=), opened
''' from the users' dashboards: each of the user's home screens, ticked when it shows on the user's
''' dashboard (home.flag_system = 1, as the dashboard's own check boxes set it), saved with Save.
''' </summary>
Public Class UsersDashBoardsDefault
    Inherits System.Web.UI.Page

    Protected WithEvents gridHomeScreens As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Not IsPostBack Then
            fp_BindHomeScreens()
        End If
    End Sub

    Private Sub fp_BindHomeScreens()
        Dim userId As Guid
        Guid.TryParse(Request.QueryString("UserID"), userId)
        Dim cmd As New SqlClient.SqlCommand("SELECT home_id, home_name, flag_system FROM home WHERE user_id = @user ORDER BY home_name")
        cmd.Parameters.AddWithValue("@user", userId)
        gridHomeScreens.DataSource = TypeHelper.gf_GetDataTable(cmd)
        gridHomeScreens.DataBind()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        For Each item As DataGridItem In gridHomeScreens.Items
            Dim screen As New home
            screen.flag_system = If(CType(item.FindControl("chkDefault"), CheckBox).Checked, 1, 0)
            screen.Update_home(Guid.Parse(item.Cells(0).Text))
        Next
        fp_BindHomeScreens()
    End Sub
End Class

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' The window the General tab's awards grid opens (_Open_Popup_Window, query string id): an award
''' of the session's project (Session("pid")), new where no id is given. Save writes it and posts
''' the tab back as "Award", which shows its awards anew.
''' </summary>
Partial Public Class ProjectAwardDetailView
    Inherits System.Web.UI.Page

    Protected WithEvents txtName As TextBox
    Protected WithEvents txtAwardYear As TextBox
    Protected WithEvents txtDescription As TextBox
    Protected WithEvents txtAwardImage As TextBox
    Protected WithEvents chkFlagUse As CheckBox
    Protected WithEvents btnSave As Button

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsPostBack OrElse Request.QueryString("id") & "" = "" Then Exit Sub
        Dim cmd As New SqlCommand("SELECT * FROM project_award WHERE project_award_id = @id")
        cmd.Parameters.AddWithValue("@id", Guid.Parse(Request.QueryString("id")))
        For Each row As DataRow In TypeHelper.gf_GetDataTable(cmd).Rows
            txtName.Text = row("name") & ""
            txtAwardYear.Text = row("award_year") & ""
            txtDescription.Text = row("description") & ""
            txtAwardImage.Text = row("award_image") & ""
            chkFlagUse.Checked = row("flag_use") & "" = "1"
        Next
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Dim oAward As New project_award
            oAward.name = txtName.Text
            ' An empty year leaves award_year unset; one that is no whole number throws and nothing is saved, as on the grid.
            If txtAwardYear.Text <> "" Then oAward.award_year = CShort(txtAwardYear.Text)
            oAward.description = txtDescription.Text
            oAward.award_image = txtAwardImage.Text
            oAward.flag_use = If(chkFlagUse.Checked, 1, 0)
            oAward.modify_date = Date.Now
            oAward.modified_by_id = Guid.Parse(Session("gs_user_id").ToString)
            If Request.QueryString("id") & "" <> "" Then
                oAward.Update_project_award(Guid.Parse(Request.QueryString("id")))
            Else
                oAward.project_award_id = Guid.NewGuid()
                oAward.project_id = Guid.Parse(Session("pid").ToString)
                oAward.sort_order = 0
                oAward.ol_client_id = 1
                oAward.create_date = oAward.modify_date
                oAward.create_by_id = oAward.modified_by_id
                oAward.Insert_project_award()
            End If
            ClientScript.RegisterStartupScript(Me.GetType(), "saved", "_RefreshParent('Award');", True)
        Catch ex As Exception
        End Try
    End Sub
End Class

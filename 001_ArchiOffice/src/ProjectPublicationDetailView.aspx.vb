Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' The window the General tab's publications grid opens (_Open_Popup_Window, query string id): a
''' publication of the session's project (Session("pid")), new where no id is given. Save writes
''' it and posts the tab back as "Publication", which shows its publications anew.
''' </summary>
Partial Public Class ProjectPublicationDetailView
    Inherits System.Web.UI.Page

    Protected WithEvents txtPublicationName As TextBox
    Protected WithEvents txtTitle As TextBox
    Protected WithEvents txtAuthor As TextBox
    Protected WithEvents txtPageNumber As TextBox
    Protected WithEvents txtPublicationYear As TextBox
    Protected WithEvents txtUrl As TextBox
    Protected WithEvents txtDescription As TextBox
    Protected WithEvents chkFlagUse As CheckBox
    Protected WithEvents btnSave As Button

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Fills the form only on the first request and only when an id is given; on postback the
        ' controls keep what the user typed, and with no id the form stays blank for a new
        ' publication.
        If IsPostBack OrElse Request.QueryString("id") & "" = "" Then Exit Sub
        Dim cmd As New SqlCommand("SELECT * FROM project_publication WHERE project_publication_id = @id")
        ' A malformed id makes Guid.Parse throw here, outside any Try.
        cmd.Parameters.AddWithValue("@id", Guid.Parse(Request.QueryString("id")))
        ' If no row matches the id, every field stays empty.
        For Each row As DataRow In TypeHelper.gf_GetDataTable(cmd).Rows
            ' Appending "" turns a DBNull column into an empty string, so null columns show as
            ' blank text.
            txtPublicationName.Text = row("publication_name") & ""
            txtTitle.Text = row("title") & ""
            txtAuthor.Text = row("author") & ""
            txtPageNumber.Text = row("page_number") & ""
            txtPublicationYear.Text = row("publication_year") & ""
            txtUrl.Text = row("url") & ""
            txtDescription.Text = row("description") & ""
            ' Checked only when the stored value reads exactly 1, so 0 or null leaves it clear.
            chkFlagUse.Checked = row("flag_use") & "" = "1"
        Next
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Dim oPublication As New project_publication
            oPublication.publication_name = txtPublicationName.Text
            oPublication.title = txtTitle.Text
            oPublication.author = txtAuthor.Text
            oPublication.page_number = txtPageNumber.Text
            ' An empty year leaves publication_year unset; one that is no whole number throws and nothing is saved, as on the grid.
            If txtPublicationYear.Text <> "" Then oPublication.publication_year = CShort(txtPublicationYear.Text)
            oPublication.url = txtUrl.Text
            oPublication.description = txtDescription.Text
            oPublication.flag_use = If(chkFlagUse.Checked, 1, 0)
            oPublication.modify_date = Date.Now
            ' Throws if the session holds no user id, and then nothing is saved.
            oPublication.modified_by_id = Guid.Parse(Session("gs_user_id").ToString)
            ' Mirrors Page_Load: an id in the query string means update that row, none means
            ' insert a new one.
            If Request.QueryString("id") & "" <> "" Then
                oPublication.Update_project_publication(Guid.Parse(Request.QueryString("id")))
            Else
                ' A new publication gets its key here and its project from the session's pid, with
                ' sort_order 0 and ol_client_id 1.
                oPublication.project_publication_id = Guid.NewGuid()
                oPublication.project_id = Guid.Parse(Session("pid").ToString)
                oPublication.sort_order = 0
                oPublication.ol_client_id = 1
                ' Reuses the single timestamp taken above, so a new row gets equal create and
                ' modify dates.
                oPublication.create_date = oPublication.modify_date
                oPublication.created_by_id = oPublication.modified_by_id
                oPublication.Insert_project_publication()
            End If
            ' Reached only if every step above succeeded; on any exception the empty Catch leaves
            ' the window open with no message and the tab not refreshed.
            ClientScript.RegisterStartupScript(Me.GetType(), "saved", "_RefreshParent('Publication');", True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' The folder browser that the folder settings' and the new database's Browse buttons open
''' (folderlist.aspx?frm=...&amp;txtBox=...&amp;RootFolder=...&amp;SelMode=Folder): the sub-folders of
''' the current folder (RootFolder, else the drives), opened by choosing them, and Select, which
''' writes the current folder's full path into the opener's field txtBox and closes the window.
''' </summary>
Public Class folderlist
    Inherits System.Web.UI.Page

    Protected WithEvents lblFolder As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstFolders As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btnSelect As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            fp_ShowFolder(Request.QueryString("RootFolder") & "")
        End If
    End Sub

    ''' <summary>Shows a folder: its parent first (the drives above a drive) and its sub-folders.</summary>
    Private Sub fp_ShowFolder(ByVal pFolder As String)
        lblFolder.Text = pFolder
        lstFolders.Items.Clear()
        If pFolder = "" Then
            For Each drive As String In System.IO.Directory.GetLogicalDrives()
                lstFolders.Items.Add(New System.Web.UI.WebControls.ListItem(drive, drive))
            Next
            Exit Sub
        End If
        Dim parent As String = ""
        If pFolder <> System.IO.Path.GetPathRoot(pFolder) Then parent = System.IO.Directory.GetParent(pFolder.TrimEnd(System.IO.Path.DirectorySeparatorChar)).FullName
        lstFolders.Items.Add(New System.Web.UI.WebControls.ListItem("..", parent))
        Try
            For Each folder As String In System.IO.Directory.GetDirectories(pFolder).OrderBy(Function(f) f)
                lstFolders.Items.Add(New System.Web.UI.WebControls.ListItem(System.IO.Path.GetFileName(folder), folder))
            Next
        Catch ex As Exception
            ' A folder this program may not read shows no sub-folders.
        End Try
    End Sub

    Private Sub lstFolders_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFolders.SelectedIndexChanged
        fp_ShowFolder(lstFolders.SelectedValue)
    End Sub

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        ClientScript.RegisterStartupScript(Me.GetType(), "select", "window.opener.document.getElementById('" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("txtBox") & "") & "').value = '" &
                                           System.Web.HttpUtility.JavaScriptStringEncode(lblFolder.Text) & "'; window.close();", True)
    End Sub
End Class

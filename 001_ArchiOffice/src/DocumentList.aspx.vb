''' <summary>
''' The document list page (ListForms/DocumentList.aspx). DocumentsSearch builds its queries from
''' its shared SQL: gs_SQL &amp; "Document" &amp; gs_JoinClaus &amp; gs_WhereClaus.
''' </summary>
Public Class DocumentList
    Inherits System.Web.UI.Page
    Public Shared gs_SQL As String = "select distinct Document.document_id, Document.title, Document.file_name, Document.document_date, Document.document_status, Document.clc_file_type, user_table.clc_user_name, project.project_id, project.project_number, project.project_name from "
    ' The search adds conditions on document_project, project and user_table, so each is joined
    ' under its own name.
    Public Shared gs_JoinClaus As String = " left outer join document_project on document_project.document_id = Document.document_id left outer join project on project.project_id = document_project.project_id left outer join user_table on user_table.user_id = Document.created_by_id "
    ' Folders are not listed as documents.
    Public Shared gs_WhereClaus As String = " WHERE ISNULL(Document.is_folder, 0) = 0"

    Protected WithEvents grdDocuments As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Lists the rows a search left (requestFromSearch), else all rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Search.gf_BindGrid(Me, grdDocuments, "Document", Request.QueryString("requestFromSearch") Is Nothing, gs_SQL & "Document" & gs_JoinClaus & gs_WhereClaus)
    End Sub

    Private Sub grdDocuments_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdDocuments.PageIndexChanging
        grdDocuments.PageIndex = e.NewPageIndex
        grdDocuments.DataBind()
    End Sub
End Class

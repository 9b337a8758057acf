Option Explicit On

Imports System.IO
Imports System.IO.Directory
Imports System.IO.File
Imports System.Drawing
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.sqlclient
Imports System.String
Imports System.Collections
Imports System.Web
Imports System.Drawing.Color
Imports System.Math

''' <summary>
''' Code-behind for a project's documents page. It mirrors the project's storage folder as a tree
''' (tvDocuments) and lists files in a DataGrid, either for the selected folder or for the whole
''' project. Database rows in document and document_project are merged with files found on disk.
''' Files that exist only on disk get rows whose id is the empty Guid, so they can be shown as
''' unsaved and saved later. Most client actions arrive as postbacks whose event source names the
''' action, and Page_Load dispatches them after reloading dtDocumentIds.
''' </summary>
Public Class Project_Documents
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Pipe-joined names of folder nodes already added while ff_getTreeNodes rebuilds the tree for
    ''' a filter. fp_findParentNodes and fpChildNodes test it with String.Contains, so a name that
    ''' appears anywhere inside the string counts as already added. It lasts only for one request,
    ''' because a new page instance is created for each request.
    ''' </summary>
    Private treeNodeAdded As String = ""
    ''' <summary>
    ''' Ids and file_unc_path of every document record of the current project, reloaded at the start
    ''' of each Page_Load. CheckNodeIsSaved and fp_IsProjectOrSavedPath match paths against it, so
    ''' records inserted later in the same request are not in it.
    ''' </summary>
    Private dtDocumentIds As New DataTable

    ''' <summary>
    ''' Runs on every request. It checks the session and loads dtDocumentIds. On the first load it
    ''' also sets up permissions, the tree, an empty grid and the saved filter state. On postbacks
    ''' it sends the action named by the posted event source to the matching handler.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check the session is still valid
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            ' Must run before any tree or grid work below, because the saved/unsaved tests used
            ' while building nodes and rows read dtDocumentIds.
            fp_GetDocumentIds()
            If Not Me.Page.IsPostBack Then
                ' DocSec is an indexed permission array kept in session. Elsewhere, index 0 equal
                ' to "0" blocks deleting, and index 4 equal to "0" limits the grid to documents
                ' created by the current user.
                Session("DocSec") = Security.gf_getSecurity(Security.SecModules.Documents)

                hdnCreateFolder.Value = CType(Security.gf_GetOneSecurity(Security.SecModules.Projects, "create_folder"), String)


                ' Without delete rights the hidden flag is set to "0"; the server-side delete
                ' branch below checks index 0 again on its own.
                If Session("DocSec")(0) = "0" Then

                    hdnDeleteDoc.Value = "0"
                End If
                Session("contactid") = Nothing
                ' Cached so cmdAddRoot_Click can append a new folder name to it without
                ' recomputing the project path.
                Me.ViewState("StoragePathWin") = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)
                ' Flag read by the tree builders and grid_ItemDataBound. It decides whether
                ' unsaved folders and rows are shown green and rows with missing files red.
                Me.ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)

                ' The order matters: fp_checkTreehasNode reads tvDocuments.Nodes(0), which exists
                ' only after fp_PopulateRootLevel has added the root. The grid starts empty until
                ' a folder is chosen.
                fp_getDocumentTemplates()
                fp_PopulateRootLevel()
                fp_checkTreehasNode()
                fp_FillGridSchemaOnly()
                fp_fillCombo()
                lblUnsavedNode.Visible = False
                ' Restores the user's saved page size and the filter inputs that the change
                ' handlers keep in session. Any failure is caught here and skips the remaining
                ' restores, for example a stored page size that ddrowsel does not contain, or an
                ' unset Doc_chkUseFilter that Boolean.Parse cannot read.
                Try
                    ddrowsel.SelectedValue = gf_GetSettings("", "PROJECT_DOCUMENTS_" & grid.ID & "_" & Session("gs_user_Id"), "", "String")

                    If (Session("Doc_txtTitle") <> "") Then
                        txtTitle.Text = CStr(Session("Doc_txtTitle"))
                    End If
                    If (Session("Doc_ddlOperator") <> "") Then
                        ddlOperator.SelectedValue = CStr(Session("Doc_ddlOperator"))
                    End If
                    If (Session("Doc_txtContains") <> "") Then
                        txtContains.Text = CStr(Session("Doc_txtContains"))
                    End If
                    If (Session("Doc_ddlTypeFilter") <> "") Then
                        ddlTypeFilter.SelectedValue = Session("Doc_ddlTypeFilter").ToString
                    End If
                    ' Re-applies the filter only when it was left on, so a returning user sees the
                    ' same filtered grid and tree.
                    If Boolean.Parse(CStr(Session("Doc_chkUseFilter"))) Then
                        chkUseFilter.Checked = Boolean.Parse(CStr(Session("Doc_chkUseFilter")))
                        If chkUseFilter.Checked Then
                            chkUseFilter_CheckedChanged(Nothing, Nothing)
                        End If
                    End If

                Catch ex As Exception

                End Try
                If Not IsPostBack Then
                    'Save Page View Setup
                    AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectDocuments", CStr(Session("pid")))
                End If

            End If
            If Me.Page.IsPostBack Then
                ' The posted event-source value is compared against fixed action names; each If
                ' below handles one of them.
                If Not IsNothing(Request.Form(postEventSourceID)) Then


                    ' "All" creates folders for every template listed in ddlDocTemplate; "One"
                    ' does so only for the template whose id is in hdn_PrefDocId.
                    If Request.Form(postEventSourceID).Trim = "All" Then
                        CreateTemplateDirectory("All")

                    ElseIf Request.Form(postEventSourceID).Trim = "One" Then
                        CreateTemplateDirectory("One")

                    End If
                    ' "Link" removes only the database records and "Both" also deletes the file.
                    ' Either one is ignored when DocSec index 0 is "0".
                    If (Request.Form(postEventSourceID).Trim = "Link" Or Request.Form(postEventSourceID).Trim = "Both") AndAlso Session("DocSec")(0) <> "0" Then
                        fp_DeleteDocumentFromGrid(Request.Form(postEventSourceID).Trim)


                    End If
                    ' hdnStoreDocPath carries the path of the file to open; downLoadFile checks
                    ' that path before sending anything.
                    If Request.Form(postEventSourceID).Trim = "OpenDoc" Then
                        downLoadFile()
                    End If
                    ' With show-all on, the grid lists the whole project whatever node is
                    ' selected. Otherwise it shows the selected folder's files, or an empty grid
                    ' when nothing is selected.
                    If Request.Form(postEventSourceID).Trim = "tvDocuments_SelectedNodeChanged" Then
                        If chkShowAll.Checked Then
                            fp_FillGrid()
                        Else
                            If tvDocuments.SelectedNode IsNot Nothing Then
                                fp_LoadSelectedDocuments()
                            Else
                                fp_FillGridSchemaOnly()
                            End If

                        End If
                    End If

                    ' Both kinds of move go through fp_MoveDocuments. It reads the destination
                    ' from hdnNodePath and the items to move from taSelecedRowsinfo or
                    ' hdnSelectedMoveFolder.
                    If Request.Form(postEventSourceID).Trim = "MoveDoc" Or Request.Form(postEventSourceID).Trim = "MoveFolder" Then

                        fp_MoveDocuments(Request.Form(postEventSourceID).Trim)

                    End If
                    ' The event argument holds the path of a disk-only file to delete.
                    If Request.Form(postEventSourceID).Trim = "fp_deleteRedDocs" Then
                        fp_deleteRedDocs(Request.Form(postEventArgumentID).Trim)
                    End If

                    ' Removes records whose files no longer exist, limited to the rows currently
                    ' shown in the grid.
                    If Request.Form(postEventSourceID).Trim = "fp_deleteOrpDocs" Then
                        fp_DeleteOrphanDocuments()
                    End If
                End If
            End If


            ' Keeps the visible path box in step with the last path stored in the hidden field.
            If hdnStoreDocPath.Value <> "" Then
                txtDocPath.Text = hdnStoreDocPath.Value
            End If

        Catch ex As Exception

        End Try

    End Sub

#Region "Page Events"

    ''' <summary>
    ''' Sends the file named in hdnStoreDocPath to the browser. The path must lie inside the
    ''' project's storage folder or belong to a document record of this project; otherwise nothing
    ''' is sent. Errors are swallowed.
    ''' </summary>
    Private Sub downLoadFile()
        Try
            Dim path As String = hdnStoreDocPath.Value
            If Not fp_IsProjectOrSavedPath(path) Then
                Exit Sub
            End If
            Document.gf_DownloadFile(Me, path, "")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Tells the client whether the root has any folder under it. cmdAddChild_Click also refuses to
    ''' add a folder when the root has no children.
    ''' </summary>
    Private Sub fp_checkTreehasNode()
        If tvDocuments.Nodes(0).ChildNodes.Count > 0 Then
            hdnhasNode.Value = "true"
        Else
            hdnhasNode.Value = "false"
        End If
    End Sub
    ''' <summary>
    ''' Deletes documents chosen in the grid. hdnDocumentId holds "id^encodedPath"; an id of
    ''' "Multiple" means every row whose chkSelect box is ticked, with the id taken from cell 0. For
    ''' each id the document, document_project and document_contact rows are removed, and DocType
    ''' "Both" also deletes the file on disk. The Finally block refreshes the grid in the current
    ''' mode even when a delete failed.
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)

        Try
            Dim clObjDocument As New Document
            Dim clObjDocproj As New document_project
            Dim clObjDoccontact As New document_contact
            Dim docid As String = CType(hdnDocumentId.Value.Split("^")(0), String)
            Dim fileUNCpath As String
            If docid = "Multiple" Then
                For Each dr As DataGridItem In grid.Items
                    If CType(dr.FindControl("chkSelect"), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True Then
                        docid = dr.Cells(0).Text
                        ' The file path is looked up before the records are deleted and is used
                        ' afterwards only when DocType is "Both".
                        fileUNCpath = Document.getdocFileUNCPath(docid, False, "")
                        clObjDocument.Delete_document(Guid.Parse(docid))
                        clObjDocproj.Delete_document_project(Guid.Parse(docid), docid)
                        clObjDoccontact.Delete_document_contact(Guid.Parse(docid), docid)
                        If DocType = "Both" Then
                            If IO.File.Exists(fileUNCpath) Then
                                ' In multi-select mode a failed file delete is ignored, so the
                                ' remaining ticked rows are still processed. In single mode the
                                ' exception jumps straight to the Finally refresh.
                                Try
                                    IO.File.Delete(fileUNCpath)
                                Catch ex As Exception
                                End Try
                            End If


                        End If
                    End If
                Next
            Else
                fileUNCpath = Document.getdocFileUNCPath(docid, False, "")
                clObjDocument.Delete_document(Guid.Parse(docid))
                clObjDocproj.Delete_document_project(Guid.Parse(docid), docid)
                clObjDoccontact.Delete_document_contact(Guid.Parse(docid), docid)
                If DocType = "Both" Then
                    If IO.File.Exists(fileUNCpath) Then
                        IO.File.Delete(fileUNCpath)
                    End If


                End If
            End If

        Catch ex As Exception
        Finally
            ' Refresh follows the same rule as the other handlers. With the root selected the
            ' project-wide list is shown (filtered if the filter is on); any other node reloads
            ' that folder.
            If Not tvDocuments.SelectedNode Is Nothing Then
                If tvDocuments.Nodes(0).Selected Then
                    If chkUseFilter.Checked Then
                        ff_HandleFilters()
                    Else
                        fp_FillGrid()
                    End If

                Else
                    tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                End If

            End If

        End Try
    End Sub
    ''' <summary>
    ''' Fills ddlDocTemplate with folder templates that meet every condition of the query: flagged
    ''' for projects, with a path, of the fixed type id and not system folders. Templates already
    ''' used by a document of this project are left out. A leading "All" row with the empty Guid is
    ''' inserted, and when no templates are found the list is cleared.
    ''' </summary>
    Private Sub fp_getDocumentTemplates()
        Try
            Dim ls_Sql As String
            Dim dt As New DataTable
            ls_Sql = "SELECT file_title,pref_document_template_id FROM pref_document_template WHERE add_to_projects=1 AND file_unc_path IS NOT NULL AND clc_file_type_id='00000016-0000-0000-0000-000000000000' AND is_system_folder <>1 AND pref_document_template_id NOT IN (SELECT pref_document_template_id FROM document WHERE clc_project_id='" & Session("pid") & "' AND pref_document_template_id IS NOT NULL) order by create_date;"

            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)
            Dim dr As DataRow
            ' Because used templates are excluded, the list shrinks after CreateTemplateDirectory
            ' runs and rebinds it.
            If dt.Rows.Count > 0 Then

                dr = dt.NewRow
                dr(1) = System.Guid.Empty
                dr(0) = "All"
                dt.Rows.InsertAt(dr, 0)
                ddlDocTemplate.DataSource = dt
                ddlDocTemplate.DataTextField = "file_title"
                ddlDocTemplate.DataValueField = "pref_document_template_id"
                ddlDocTemplate.DataBind()
            Else
                ddlDocTemplate.Items.Clear()
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Creates project folders and their records from document templates. "One" handles the
    ''' template in hdn_PrefDocId and then its child templates. Any other value walks every entry in
    ''' ddlDocTemplate and copies each template's own physical subfolders. Afterwards the tree and
    ''' template list are rebuilt from scratch, so the new folders appear and used templates drop
    ''' out.
    ''' </summary>
    Private Sub CreateTemplateDirectory(ByVal DirLength As String)

        Try
            Dim ls_Sql As String
            Dim dt As New DataTable


            ls_Sql = "SELECT pref_document_template_id,parent_id,file_title,create_date,modify_date,file_description,sort_order,ol_client_id,file_unc_path,file_path_pc,file_name FROM pref_document_template WHERE pref_document_type_id='00000016-0000-0000-0000-000000000000';"

            Dim dr As DataRow
            Dim LnewFLag As String
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)
            If DirLength = "One" Then

                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' DataTable.Select with the quoted id returns the matching template row;
                        ' with no match the method ends without touching the tree.
                        If dt.Select("pref_document_template_id = '" & hdn_PrefDocId.Value & "'").Length > 0 Then
                            dr = dt.Select("pref_document_template_id = '" & hdn_PrefDocId.Value & "'")(0)
                            LnewFLag = ff_AddTemplatesDocs("", dr)
                        Else
                            Exit Sub
                        End If

                        ' An empty id comes back when ff_AddTemplatesDocs hit an exception, so no
                        ' child templates are attached.
                        If LnewFLag = String.Empty Then
                            Exit Sub
                        End If
                        'Add childLevels
                        fp_AddChildNodes(dt, LnewFLag)
                    End If
                End If


            Else

                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        For count As Integer = 0 To ddlDocTemplate.Items.Count - 1
                            If dt.Select("pref_document_template_id = '" & ddlDocTemplate.Items(count).Value & "'").Length > 0 Then
                                dr = dt.Select("pref_document_template_id = '" & ddlDocTemplate.Items(count).Value & "'")(0)
                                LnewFLag = ff_AddTemplatesDocs("", dr)
                                ' Only templates that point at a physical folder can contribute
                                ' subfolders.
                                Dim prefdocpath As String = dr("file_unc_path").ToString

                                If prefdocpath <> "" Then
                                    fp_CreatechildLevelTemplates(prefdocpath, dt, LnewFLag)

                                End If

                            End If
                        Next
                    End If
                End If


            End If
            ' fp_PopulateRootLevel adds a new root on each call, so the tree is cleared first. The
            ' template list is cleared and refilled in the same way.
            tvDocuments.Nodes.Clear()            'Populate only the root level
            fp_PopulateRootLevel()
            ddlDocTemplate.Items.Clear()
            fp_getDocumentTemplates()
            fp_checkTreehasNode()

        Catch ex As Exception

        End Try
    End Sub



    ''' <summary>
    ''' Walks each subfolder of a template's physical folder that is itself registered as a
    ''' template, matched on file_unc_path. For each one it creates the same-named folder beneath
    ''' the project folder of parentId, records it, and adds that template's child templates under
    ''' it. Subfolders with no template row are skipped, and a missing template folder ends the
    ''' method.
    ''' </summary>
    Private Sub fp_CreatechildLevelTemplates(ByVal prefDocpath As String, ByVal dtTemp As DataTable, ByVal parentId As String)
        Try
            Dim preDocDir As DirectoryInfo = New DirectoryInfo(prefDocpath)
            If Not preDocDir.Exists Then
                Exit Sub
            End If

            Dim currentPrefDocPath As String
            Dim currentPrefDocID As String

            For Each dir As DirectoryInfo In preDocDir.GetDirectories()

                ' Single quotes are doubled because the path is embedded in a DataTable.Select
                ' expression string.
                Dim dRows As DataRow() = dtTemp.Select("file_unc_path = '" & dir.FullName.Replace("'", "''") & "'")
                If dRows.Length = 0 Then
                    Continue For
                End If
                Dim dRow As DataRow = dRows(0)

                ' The new location is the parent record's path plus the template folder's name.
                ' For example, parent "C:\root\P1\Specs" and subfolder "Civil" give
                ' "C:\root\P1\Specs\Civil".
                currentPrefDocPath = Document.getdocFileUNCPath(parentId, False, Session("pid").ToString) & "\" & dir.Name

                currentPrefDocID = ff_AddTemplatesDocs(currentPrefDocPath, dRow)

                If currentPrefDocID <> "" Then
                    fp_AddChildNodes(dtTemp, currentPrefDocID)
                End If


            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recursively creates child template folders. It selects the rows whose parent_id equals
    ''' hdn_PrefDocId and builds each child path under the project folder of pParentId, using
    ''' file_name or, when that is empty, file_title. Each child is recorded with pParentId as its
    ''' parent. hdn_PrefDocId is then moved to the child's template id before the recursive call
    ''' with the new document id, so the next level selects that child's children.
    ''' </summary>
    Private Sub fp_AddChildNodes(ByVal dtTemp As DataTable, ByVal pParentId As String)

        Dim drs1 As DataRow()
        drs1 = dtTemp.Select("parent_id = '" & hdn_PrefDocId.Value & "' ")
        Dim currentPrefDocPath As String
        Dim currentPrefDocID As String
        For Each dr As DataRow In drs1
            ' getparent returns "id^name"; the child is processed only when the name part for its
            ' parent template is not empty.
            If getparent(dr("parent_id").ToString).Split("^")(1) <> "" Then
                If dr("file_name").ToString = "" Then
                    currentPrefDocPath = Document.getdocFileUNCPath(pParentId, False, CStr(Session("pid"))) & "\" & dr("file_title")

                Else
                    currentPrefDocPath = Document.getdocFileUNCPath(pParentId, False, CStr(Session("pid"))) & "\" & dr("file_name")
                End If

                currentPrefDocID = ff_AddTemplatesDocs(currentPrefDocPath, dr, pParentId)
                hdn_PrefDocId.Value = dr("pref_document_template_id").ToString
                fp_AddChildNodes(dtTemp, currentPrefDocID)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Looks up one template and returns "templateId^name", where name is file_name or, when that
    ''' is empty, file_title. For example, a row with an empty file_name and the title "Specs"
    ''' yields "&lt;id&gt;^Specs". If an exception occurs the result stays Nothing.
    ''' </summary>
    Private Function getparent(ByVal prefdocid As String) As String
        Try
            Dim str_Sql As String

            Dim dt As New DataTable
            str_Sql = "SELECT pref_document_template_id, file_title, file_name FROM pref_document_template WHERE  pref_document_template_id='" & prefdocid & "';"
            Dim ls_docFileName As String
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Sql)


            If dt.Rows(0)("file_name").ToString = String.Empty Then
                ls_docFileName = dt.Rows(0)("pref_document_template_id").ToString & "^" & dt.Rows(0)("file_title").ToString

            Else
                ls_docFileName = dt.Rows(0)("pref_document_template_id").ToString & "^" & dt.Rows(0)("file_name").ToString

            End If

            If dt.Rows.Count > 0 Then
                Return ls_docFileName
            Else
                Return Nothing
            End If


        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Deletes the template folder behind the selected node. The directory is removed recursively
    ''' unless its record is a link, and the template records of the node and every descendant node
    ''' are deleted by path. The tree and template list are then rebuilt. Nothing happens when there
    ''' is no selection, when the root is selected, or when the path is not an existing directory.
    ''' </summary>
    Private Sub delete_DocTemplate()
        Dim node As System.Web.UI.WebControls.TreeNode
        Try
            If tvDocuments.SelectedNode Is Nothing Then
                Exit Sub
            End If

            If tvDocuments.Nodes(0).Selected = True And tvDocuments.SelectedNode.Value = "Project Documents" Then
                Exit Sub
            End If

            Dim clObjDocument As New Document
            Dim docId As String
            ' Node values have the form "type^^path^name^date^0", so index 2 of a split on "^" is
            ' the folder path. For "folder^^C:\root\P1\Specs^Specs^..." it is "C:\root\P1\Specs".
            docId = CType(tvDocuments.SelectedNode.Value.Split("^")(2), String).Replace("/", "\")
            Dim docName As String = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project) & tvDocuments.SelectedNode.Text
            Dim nodeToexpand As System.Web.UI.WebControls.TreeNode
            If IO.Directory.Exists(docId) Then

                ' Linked folders stay on disk; only their records are deleted.
                If Not fp_checkIsLinkDoc(docId) Then
                    System.IO.Directory.Delete(docId, True)
                End If

                ' Quotes are doubled before the path is passed on for the record delete.
                docId = docId.Replace("'", "''")
                clObjDocument.Delete_document_Template(docId)
                nodeToexpand = tvDocuments.SelectedNode
                If tvDocuments.SelectedNode.ChildNodes.Count > 0 Then

                    ' Selecting each child makes it the tree's SelectedNode, which fp_FindChildren
                    ' relies on to walk that child's own descendants.
                    For Each node In tvDocuments.SelectedNode.ChildNodes
                        node.Selected = True
                        fp_DeleteDocTemplateNode(node.Value.Split("^")(2).Replace("/", "\"))
                        fp_FindChildren()
                    Next
                End If
                ' Makes the original node the selection again, so that it is the node removed from
                ' the tree.
                nodeToexpand.Selected = True
                node = tvDocuments.SelectedNode
                If node.Depth = 0 Then

                    tvDocuments.Nodes.Remove(node)
                Else
                    node.Parent.ChildNodes.Remove(node)
                End If


                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()
                fp_getDocumentTemplates()
                If tvDocuments.Nodes.Count > 0 Then
                    tvDocuments.Nodes(0).Selected = True
                End If
                fp_checkTreehasNode()
            End If

            fp_checkTreehasNode()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the record stored at docPath has is_link equal to 1. No record (an
    ''' empty scalar), the value 0, or any error all give False.
    ''' </summary>
    Private Function fp_checkIsLinkDoc(ByVal docPath As String) As Boolean
        Try
            Dim ls_Sql As String
            Dim ls_IsLinkDoc As String
            ls_Sql = "SELECT is_link  FROM document  WHERE file_unc_path = '" & docPath.Replace("'", "''") & "';"


            ls_IsLinkDoc = gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal"))
            If ls_IsLinkDoc = "" Then
                ls_IsLinkDoc = "0"
            End If
            If CType(ls_IsLinkDoc, Integer) = 1 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Depth-first walk. Selecting a child makes it SelectedNode, so the recursive call iterates
    ''' that child's children and deletes each template record by its path.
    ''' </summary>
    Private Sub fp_FindChildren()
        Dim node As Object

        For Each node In tvDocuments.SelectedNode.ChildNodes
            node.Selected = True
            fp_DeleteDocTemplateNode(node.Value.Split("^")(2).Replace("/", "\"))
            fp_FindChildren()
        Next
    End Sub

    Private Sub fp_DeleteDocTemplateNode(ByVal pdocId As String)
        Dim clObjDocument As New Document
        clObjDocument.Delete_document_Template(pdocId)
    End Sub
    Private Sub fp_getDefaultPath()
        Dim str_Sql As String
        Dim dt As DataTable
        str_Sql = "SELECT doc_storage_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac FROM [preferences] WHERE ol_client_id = '" & Session("gs_ol_client") & "';"

        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Sql)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Me.ViewState("StoragePathMac") = dt.Rows(0)("doc_storage_path_mac").ToString.Replace("/", "\")
            Me.ViewState("StoragePathWin") = dt.Rows(0)("doc_storage_path_win").ToString.Replace("/", "\")
        Else
            Me.ViewState("StoragePathMac") = ""
            Me.ViewState("StoragePathWin") = ""
        End If
    End Sub

    ''' <summary>
    ''' The condition 1=2 returns no rows but keeps the column schema, which gives an empty grid
    ''' with headers. Paging is turned off and the page index reset, so a later bind starts at the
    ''' first page.
    ''' </summary>
    Private Sub fp_FillGridSchemaOnly()
        Dim ProjectId As String = Session("pid").ToString
        Dim ls_SQLquery As String
        ls_SQLquery = "SELECT document_id FROM document WHERE 1=2;"
        Dim ChildDT As DataTable = New DataTable


        ChildDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQLquery)
        grid.CurrentPageIndex = 0
        grid.AllowPaging = False
        grid.DataSource = ChildDT

        grid.DataBind()
    End Sub
    ''' <summary>
    ''' Loads every active non-folder document linked to the project and adds unsaved files found
    ''' under any tree folder. It binds that table when show-all is on, or when the root is selected
    ''' without a filter, and returns it so ff_HandleFilters can filter it. Passing
    ''' "ff_HandleFilters" as lsCallFom stops the call back into chkShowAll_CheckedChanged, which
    ''' would otherwise clear the filter while filtering is under way.
    ''' </summary>
    Private Function fp_FillGrid(Optional ByVal lsCallFom As String = "") As DataTable
        Try
            Dim LsAdd As String
            grid.PageSize = Integer.Parse(ddrowsel.SelectedValue)

            grid.AllowPaging = True


            Dim ProjectId As String = Session("pid").ToString
            Dim ls_SQLquery As String
            ls_SQLquery = "SELECT  d.document_id ,isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            ' For emails the date column shows when the email was sent; for other documents it
            ' shows the document's own date.
            ls_SQLquery &= "d.clc_file_type ,CASE WHEN E.email_sent_on IS NULL THEN d.document_date ELSE  E.email_sent_on END as 'document_date', d.created_by_id,ut.clc_user_name, UT.initials "
            ls_SQLquery &= "FROM document d INNER JOIN document_project b  ON d.document_id = b.document_id LEFT JOIN user_table ut ON d.created_by_id= ut.user_id LEFT JOIN Email E ON d.document_id=E.document_id "
            ls_SQLquery &= "WHERE b.project_id = '" & ProjectId & "' "
            ls_SQLquery &= "and d.document_status = 'active' and (d.is_folder is null OR  d.is_folder='')AND isnull(d.clc_file_type,'')<>'Folder' "
            ' DocSec index 4 of "0" restricts the list to documents the current user created.
            If Session("DocSec")(4) = "0" Then
                ls_SQLquery += "and d.created_by_id='" + Session("gs_user_id") + "'"
            End If

            ' fp_getGridSortOrder loads OrderBy at the end of each fill, so the sort the user
            ' chose last is applied here on the next query.
            If Me.ViewState("OrderBy") <> "" Then
                ls_SQLquery += " ORDER BY  " & Me.ViewState("OrderBy") & ""

            Else

                ls_SQLquery += " ORDER BY d.parent_id asc "

            End If
            Dim ChildDT As DataTable = New DataTable
            ChildDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQLquery)
            ' Adds rows for files on disk that have no record, taken from every folder node in the
            ' tree, so the project-wide list also shows unsaved files.
            fp_GetTreeviewsNodesUNCPath(ChildDT)

            If chkShowAll.Checked Then
                If IsNothing(ChildDT) Or ChildDT.Rows.Count = 0 Then
                    grid.AllowPaging = False
                Else
                    grid.AllowPaging = True
                    grid.PageSize = CType(ddrowsel.SelectedValue, Integer)
                    fp_handleGridPaging(ChildDT.Rows.Count)

                End If
                grid.DataSource = ChildDT
                grid.DataBind()
            Else

                If tvDocuments.SelectedNode Is Nothing And tvDocuments.Nodes.Count > 0 Then
                    tvDocuments.Nodes(0).Selected = True
                End If
                If (Not tvDocuments.SelectedNode Is Nothing) Then
                    If tvDocuments.Nodes(0).Selected Then
                        If chkUseFilter.Checked Then
                            If lsCallFom <> "ff_HandleFilters" Then
                                ' With the filter on, the filter path rebuilds the grid instead of
                                ' binding the unfiltered table here.
                                chkShowAll_CheckedChanged(Nothing, Nothing)
                            End If
                        Else

                            grid.DataSource = ChildDT
                            grid.DataBind()
                        End If
                    Else
                        tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                    End If

                End If
            End If


            ' Holds the count passed to the client total; it stays 0 when no data source was
            ' bound.
            Dim totRecs As Single
            If Not grid.DataSource Is Nothing Then
                totRecs = ChildDT.Rows.Count
            End If
            fp_setGridtotalRecords(totRecs)
            Return ChildDT
        Catch ex As Exception
            ' On any error the grid steps back one page and rebinds its current source.
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            grid.DataBind()
        End Try
    End Function
    ''' <summary>
    ''' Walks every node under the root depth-first and lets Match_SPhysicalFiles append each
    ''' folder's unrecorded files to dtTemp. fp_GetTreeviesSubNodesUNCPath does the recursion for
    ''' deeper levels.
    ''' </summary>
    Private Sub fp_GetTreeviewsNodesUNCPath(ByVal dtTemp As DataTable)
        For Each tn As System.Web.UI.WebControls.TreeNode In tvDocuments.Nodes(0).ChildNodes

            Match_SPhysicalFiles(tn, CType(CType(tn.Value.Split("^")(2), String).ToString.Replace("/", "\"), String), dtTemp, False) 'PhysicalFiles
            fp_GetTreeviesSubNodesUNCPath(dtTemp, tn)
        Next
    End Sub

    Private Sub fp_GetTreeviesSubNodesUNCPath(ByVal dtTemp As DataTable, ByVal tn As TreeNode)
        For Each tvss As System.Web.UI.WebControls.TreeNode In tn.ChildNodes
            Match_SPhysicalFiles(tvss, CType(CType(tvss.Value.Split("^")(2), String).ToString.Replace("/", "\"), String), dtTemp, False) 'PhysicalFiles
            fp_GetTreeviesSubNodesUNCPath(dtTemp, tvss)
        Next
    End Sub

    ''' <summary>
    ''' Works out the new sort from the clicked column, stores it and refreshes the grid. A new
    ''' column starts DESC, and repeat clicks switch between ASC and DESC. The header loop then sets
    ''' the final order from the clicked column's header style (no-sort or ASC becomes DESC, DESC
    ''' becomes ASC) and resets every other sortable header.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Try
            If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                    Me.ViewState("OrderBy") = e.SortExpression.ToString + " DESC"
                    Me.ViewState("fs_LastSortOrder") = "DESC"

                Else
                    Me.ViewState("OrderBy") = e.SortExpression.ToString + " ASC"
                    Me.ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                Me.ViewState("OrderBy") = e.SortExpression.ToString + " DESC"
                Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
                Me.ViewState("fs_LastSortOrder") = "DESC"
            End If

            Dim gridHeader As String
            Dim allHdrSortStyle As String

            ' Loop thru the control to reset the sort order in other columns to "Non Sort" style
            For i As Integer = 1 To grid.Columns.Count - 1
                If grid.Columns(i).SortExpression <> "" Then
                    ' Column 0 is never restyled, because the loop starts at 1.
                    If e.SortExpression = grid.Columns(i).SortExpression Then  'found the sorted column

                        If grid.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                            grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            allHdrSortStyle = CStr(i) + "|" + "gridHeaderSortDESC"
                            Me.ViewState("OrderBy") = e.SortExpression.ToString + " DESC"

                        ElseIf grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            allHdrSortStyle = CStr(i) + "|" + "gridHeaderSortDESC"
                            Me.ViewState("OrderBy") = e.SortExpression.ToString + " DESC"

                        ElseIf grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                            allHdrSortStyle = CStr(i) + "|" + "gridHeaderSortASC"
                            Me.ViewState("OrderBy") = e.SortExpression.ToString + " ASC"
                        Else
                            grid.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If

                    Else

                        grid.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Next

            ' The saved setting has the form "columnIndex|headerClass|OrderBy", for example
            ' "3|gridHeaderSortDESC|Title DESC". fp_getGridSortOrder splits it again to restore
            ' both the header style and the ORDER BY text.
            Dim elemID As String
            elemID = "ProjectDocumentListSortOrder" + "|" + Session("gs_user_Id").ToString
            allHdrSortStyle = allHdrSortStyle & "|" & Me.ViewState("OrderBy")
            gf_WriteSettings("", elemID, allHdrSortStyle)
            If chkShowAll.Checked Then
                fp_FillGrid()
            Else
                If Not tvDocuments.SelectedNode Is Nothing Then
                    If tvDocuments.Nodes(0).Selected Then
                        ' In filter mode the stored filtered table is re-sorted in a DataView
                        ' instead of being queried again, so the filter survives sorting.
                        If chkUseFilter.Checked Then
                            Dim dview As DataView
                            dview = New DataView(CType(Me.ViewState("gridFilteredDatasource"), DataTable))
                            dview.Sort = CStr(Me.ViewState("OrderBy"))
                            grid.DataSource = dview
                            grid.DataBind()
                        End If

                    Else
                        tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                    End If
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Functions / Subs"

    ''' <summary>
    ''' Fills the grid with the files of the selected folder. It finds the folder's document record
    ''' by path, lists active non-folder records whose parent_id is that record, appends disk files
    ''' with no record, and sets paging. The root gives an empty grid, and show-all leaves the grid
    ''' as it is. hdnSelectedMoveFolder keeps the node value for a later folder move, and
    ''' hdnParentID keeps the parent folder's id for new folder inserts.
    ''' </summary>
    Private Sub fp_LoadSelectedDocuments()
        Try
            'Load the grid from the table for the selected node
            Dim LsAdd As String
            Dim Lnewdoc As Boolean

            If tvDocuments.SelectedNode Is Nothing Then
                Exit Sub
            End If

            If tvDocuments.Nodes(0).Selected Then
                fp_FillGridSchemaOnly()
                hdnSelectedMoveFolder.Value = ""
                Exit Sub
            Else
                hdnSelectedMoveFolder.Value = tvDocuments.SelectedNode.Value
            End If
            If chkShowAll.Checked Then
                Exit Sub
            End If

            ' A folder with no record is treated as new: its children are queried under the empty
            ' Guid, so its disk files appear as unsaved rows.
            If Not CheckNodeIsSaved(tvDocuments.SelectedNode, tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\"), dtDocumentIds) Then
                Lnewdoc = True
            Else
                Lnewdoc = False
            End If

            Dim pid As String
            Dim ls_SQL As String
            Dim ls_ParentId As String = ""
            Dim ls_docId As String
            Dim ls_isLink As String
            pid = Session("pid").ToString      'session uid
            Dim pmid As String
            pmid = tvDocuments.SelectedNode.Value.Split("^")(2).ToString.Replace("/", "\")
            ' Slashes in stored paths are normalised inside the SQL so records saved with "/"
            ' still match.
            ls_SQL = "SELECT document_id,is_link FROM document WHERE Replace(file_unc_path,'/','\')='" + pmid.Replace("'", "''") + "' AND clc_project_id='" & pid & "';"

            Dim dt As New DataTable
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)


            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ls_SQL = dt.Rows(0)("document_id").ToString
                ls_isLink = dt.Rows(0)("is_link").ToString
            Else
                ls_SQL = ""
                ls_isLink = "0"
            End If

            ls_docId = ls_SQL
            If ls_docId = "" Then
                ls_docId = System.Guid.Empty.ToString

            End If

            ' For a folder directly under the root the parent id is the empty Guid; deeper folders
            ' look up their parent's record by path.
            If tvDocuments.SelectedNode.Parent.Value <> "Project Documents" Then
                If Not tvDocuments.SelectedNode.Parent Is Nothing Then
                    ls_ParentId = tvDocuments.SelectedNode.Parent.Value.Split("^")(2).ToString.Replace("/", "\")

                    ls_ParentId = ls_ParentId.Replace("'", "''")
                    ls_SQL = "SELECT document_id FROM document WHERE Replace(file_unc_path,'/','\')='" + ls_ParentId + "' AND clc_project_id='" & pid & "';"

                    ls_ParentId = gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))
                    hdnParentID.Value = ls_ParentId

                    ' The document id is read again with an exact path match; if this finds
                    ' nothing, the empty Guid is used below.
                    ls_SQL = "SELECT document_id FROM document WHERE file_unc_path='" + pmid.Replace("'", "''") + "'  AND clc_project_id='" & pid & "';"


                    ls_SQL = gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))

                    ls_docId = ls_SQL
                Else
                    hdnParentID.Value = ""
                    ls_docId = System.Guid.Empty.ToString
                End If
            Else
                hdnParentID.Value = System.Guid.Empty.ToString
            End If

            If Lnewdoc = True Then
                ls_docId = System.Guid.Empty.ToString

            End If

            If ls_docId = "" Then
                ls_docId = System.Guid.Empty.ToString
            End If

            If ls_isLink = "" Then
                ls_isLink = "0"
            End If
            ' Only records whose parent_id is the folder's id and that are not folders are listed,
            ' so subfolders show in the tree but not in the grid.
            ls_SQL = "SELECT  d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            ls_SQL &= "d.clc_file_type ,CASE WHEN E.email_sent_on IS NULL THEN d.document_date ELSE E.email_sent_on END as 'document_date', d.created_by_id,ut.clc_user_name, UT.initials "
            ls_SQL &= "FROM document d "
            ls_SQL &= "INNER JOIN document_project b ON  d.document_id = b.document_id "
            ls_SQL &= "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            ls_SQL &= "LEFT JOIN Email E ON  d.document_id= E.document_id "
            ls_SQL &= "WHERE b.project_id = '" & pid & "' "
            ls_SQL &= "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0)"
            ls_SQL &= "AND d.parent_id='" & ls_docId & "'"


            If Session("DocSec")(4) = "0" Then
                ls_SQL += "and d.created_by_id='" + Session("gs_user_id") + "'"
            End If
            If Me.ViewState("OrderBy") <> "" Then   'Sort  = grid Sorting  
                ls_SQL += " ORDER BY  " & Me.ViewState("OrderBy") & ""
            End If

            Dim ChildDT As DataTable = New DataTable
            ChildDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)

            If Lnewdoc = True Then
                Match_SPhysicalFiles(tvDocuments.SelectedNode, pmid, ChildDT, "True")  'PhysicalFiles
            Else
                Match_SPhysicalFiles(tvDocuments.SelectedNode, pmid, ChildDT, "False") 'PhysicalFiles
            End If

            grid.PageSize = Integer.Parse(ddrowsel.SelectedValue)


            ' Paging applies only when there are rows; fp_handleGridPaging resets the page index
            ' when it no longer fits.
            If IsNothing(ChildDT) Or ChildDT.Rows.Count = 0 Then
                grid.AllowPaging = False
            Else
                grid.AllowPaging = True
                grid.PageSize = CType(ddrowsel.SelectedValue, Integer)
                fp_handleGridPaging(ChildDT.Rows.Count)
            End If
            grid.DataSource = ChildDT
            grid.DataBind()

            Dim totRecs As Single
            If Not grid.DataSource Is Nothing Then
                totRecs = ChildDT.Rows.Count
            End If
            fp_setGridtotalRecords(totRecs)

        Catch ex As Exception
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            grid.DataBind()
        End Try
    End Sub
    ''' <summary>
    ''' Appends one row to dt for each file in dirPath whose full path is not already in dt's
    ''' file_unc_path column. Each new row gets the empty Guid as id, the file name as title, the
    ''' type and icon found from the extension, the last write time as date and the current user as
    ''' creator. These rows are the ones the grid marks as unsaved. Hidden files are skipped, and a
    ''' missing folder throws inside the Try so nothing is added.
    ''' </summary>
    Private Sub Match_SPhysicalFiles(ByVal node As TreeNode, ByVal dirPath As String, ByVal dt As DataTable, Optional ByVal IsNodeUnsaved As String = "")
        Try

            Dim dir As New DirectoryInfo(dirPath)
            Dim tbl As DataTable
            Dim tempDIR As System.Data.DataRow
            Dim iRows As Integer
            iRows = dt.Rows.Count
            tbl = New DataTable

            ' DefaultIfEmpty turns an empty list into a single Nothing element, which is why the
            ' loop skips Nothing entries.
            Dim FullNameList As List(Of String) = (From row In dt Select row.Field(Of String)("file_unc_path")).DefaultIfEmpty().ToList()
            Dim uncPaths As List(Of FileInfo) = (From unc As FileInfo In dir.GetFiles() Where Not FullNameList.Contains(unc.FullName.Replace("/", "\")) Select unc).DefaultIfEmpty().ToList()

            For Each fi As FileInfo In uncPaths
                If fi Is Nothing Then
                    Continue For
                ElseIf fi.Attributes = (FileAttributes.Hidden Or FileAttributes.Archive) Or fi.Attributes = FileAttributes.Hidden Then
                    Continue For
                End If

                tempDIR = dt.NewRow
                Dim FileExtension As String = fi.Extension
                Dim ls_doctypeid As String
                If fi.Name.Contains(".") Then
                    ' FileInfo.Extension keeps the dot, so ".pdf" split on "." gives "pdf" at
                    ' index 1.
                    ls_doctypeid = pref_document_type.gf_GetDocType(fi.Extension.Split(".")(1), False)

                Else
                    ls_doctypeid = System.Guid.Empty.ToString
                End If


                If ls_doctypeid = "" Then
                    ls_doctypeid = System.Guid.Empty.ToString
                End If


                Dim ls_Sql As String = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & ls_doctypeid & "';"
                tbl = New DataTable
                tbl = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)


                tempDIR("document_id") = System.Guid.Empty
                ' Icon and type text are read from tbl only for a known type id; otherwise the
                ' fallback icon path is used and clc_file_type stays empty.
                If ls_doctypeid <> "00000000-0000-0000-0000-000000000000" AndAlso ls_doctypeid <> "" Then
                    tempDIR("clc_file_type_icon") = tbl.Rows(0)("clc_image_scaled")
                    tempDIR("clc_file_type") = tbl.Rows(0)("ext_type")
                Else
                    tempDIR("clc_file_type_icon") = "../AO_Images/Close.gif"
                End If
                tempDIR("title") = fi.Name
                tempDIR("description") = ""
                tempDIR("file_unc_path") = fi.FullName.Replace("/", "\")
                tempDIR("document_date") = File.GetLastWriteTime(tempDIR("file_unc_path").ToString)
                tempDIR("created_by_id") = Session("gs_user_id")
                tempDIR("clc_user_name") = ""

                dt.Rows.Add(tempDIR)

            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binds ddlTypeFilter to all document types, with a blank first row inserted so that no type
    ''' is selected by default. ff_HandleFilters treats the empty text as "no type filter".
    ''' </summary>
    Private Sub fp_fillCombo()
        'Fill the combo
        Try
            Dim dt As New DataTable
            Dim dr As DataRow
            Dim ls_SQL As String = "SELECT DISTINCT ext_type,pref_document_type_id FROM pref_document_type ORDER BY ext_type asc;"
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)
            dr = dt.NewRow
            dt.Rows.InsertAt(dr, 0)
            ddlTypeFilter.DataSource = dt
            ddlTypeFilter.DataTextField = "ext_type"
            ddlTypeFilter.DataValueField = "pref_document_type_id"

            ddlTypeFilter.DataBind()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Runs on every DataBind, including the rebinds on the error path, and passes the bound
    ''' source's document_id column to TypeHelper.gf_SetSessionListID under the key "DocumentIDs".
    ''' </summary>
    Private Sub grid_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.DataBinding
        Try
            With grid
                TypeHelper.gf_SetSessionListID(.DataSource, "document_id", "DocumentIDs", ",")
            End With

        Catch ex As Exception

        End Try
    End Sub
    Private Sub grid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.DeleteCommand

    End Sub


    ''' <summary>
    ''' In filter mode the filter result saved in ViewState is reused for paging, so the filter is
    ''' kept. Otherwise fp_FillGrid rebuilds the grid.
    ''' </summary>
    Private Sub grid_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid.PageIndexChanged
        Try

            grid.CurrentPageIndex = e.NewPageIndex

            If chkUseFilter.Checked Then
                grid.DataSource = Me.ViewState("gridFilteredDatasource")
                grid.DataBind()
            Else
                fp_FillGrid()

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets up each data row; cell 0 holds the document id and cell 1 the file path. Email rows
    ''' open the email view. Unsaved rows turn the edit icon into a save button and the delete icon
    ''' into a disk delete. Saved rows get a record delete, subject to DocSec index 0.
    ''' </summary>
    Protected Sub grid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid.ItemDataBound
        Try

            If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then

                Dim docid As String = CType(e.Item.Cells(0).Text, String)
                Dim docuncPath As String = CType(e.Item.Cells(1).Text, String)
                ' Prepares the path for use inside a JavaScript string and a URL: backslashes and
                ' quotes are doubled, then it is URL-encoded. For example, C:\a\b'c becomes
                ' C:\\a\\b''c before encoding.
                docuncPath = docuncPath.Replace("\", "\\").Replace("'", "''")
                docuncPath = HttpUtility.UrlEncode(docuncPath)

                ' Colouring applies only when the scheme flag is set, and never to email rows. A
                ' row whose path is not an existing file gets red, and a disk-only row (empty Guid
                ' id) gets green, which is set after the red test.
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If CType(CType(e.Item.FindControl("lblType"), Label).Text, String).ToUpper <> "EMAIL" Then
                        If System.IO.File.Exists(e.Item.Cells(1).Text) = False Then
                            e.Item.Style.Add("color", "red")
                        End If
                        Select Case docid
                            Case System.Guid.Empty.ToString
                                e.Item.Style.Add("color", "green")
                        End Select
                    End If
                End If
                If CType(CType(e.Item.FindControl("lblType"), Label).Text, String).ToUpper = "EMAIL" Then
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "window.open('../DocumentManagement/EmailInfo.aspx?Page=Project&cancel=documentsTab&requestFrom=../Project/ProjectDetailView.aspx&Id=" + docid + "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=50');return false;")
                Else
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "window.open('../Project/ProjectDocumentInfoView.aspx?Page=Project&cancel=documentsTab&requestFrom=../Project/ProjectDetailView.aspx" +
                                                                                                                                                       "&docId=" + docid + "&docPath=" + docuncPath + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');return false;")

                End If
                ' The empty Guid marks a row built from a disk file. Its save button raises the
                ' "Update" command, which grid_ItemCommand handles.
                If e.Item.Cells(0).Text = "00000000-0000-0000-0000-000000000000" Then
                    CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).CommandName = "DeleteRedDocs"
                    CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Remove("onclick")
                    If Session("DocSec")(0) = "0" Then
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document'); return false;")
                    Else
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "deleteReddocsAlert('" + e.Item.Cells(1).Text.Replace("\", "\\").Replace("'", "''") + "'); return false;")
                    End If
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Remove("onclick")
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.ImageButton).CommandName = "Update"
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/imagescss/icons_Small/bullet_disk.png"
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.ImageButton).ToolTip = "Save this file"
                Else
                    ' hdnDocumentId is overwritten for each bound row, so the row's own value is
                    ' also written into its onclick; that way BtnCallType receives the right id
                    ' and path.
                    hdnDocumentId.Value = docid + "^" + docuncPath
                    If Session("DocSec")(0) = "0" Then
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document');return false;")
                    Else
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Remove("onclick")
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:BtnCallType('" + hdnDocumentId.Value + "');return false;")
                    End If

                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the "Project Documents" root, selects it, makes sure the project folder exists, and
    ''' fills the tree with its subfolders. hdnDocPath receives "storagePath^templatePath" for the
    ''' client. Callers that rebuild the tree clear it first, since each call adds another root.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()

        Try

            Dim pnum As String
            Dim pname As String

            pnum = CStr(Session("pnum"))
            Dim localDocTemplatelist As String = ""
            Dim node As New System.Web.UI.WebControls.TreeNode("Project Documents")
            tvDocuments.Nodes.Add(node)
            tvDocuments.Nodes(0).Selected = True


            Dim dirPath As String = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)


            Document.gf_Create_Directory(dirPath)
            If dirPath = Nothing Then
                Exit Sub
            End If
            ' The second path is requested with type code 1 and is only passed to the client
            ' through hdnDocPath.
            localDocTemplatelist = Document.get_DocumentPath(CStr(Session("pid")), 1)
            ' When the folder is not found as given, slashes are converted to backslashes;
            ' FillChildNodes then uses the converted path if that one exists.
            If Not IO.Directory.Exists(dirPath) Then
                dirPath = dirPath.Replace("/", "\")
                localDocTemplatelist = localDocTemplatelist.Replace("/", "\")
            End If

            hdnDocPath.Value = dirPath & "^" & localDocTemplatelist
            If IO.Directory.Exists(dirPath) Then
                FillChildNodes(node, dirPath, False)
                tvDocuments.Nodes(0).Expanded = True
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Records a file or folder found under a linked folder as a document with is_link = 1 and
    ''' links it to the project. Parent_Id is the record at parentPath within the project, when one
    ''' exists. The file type comes from the text after the last dot of docName, so "plan.v2.pdf"
    ''' gives "pdf"; folders use the folder type. The method returns early when CheckNodeIsSaved
    ''' finds parentPath in dtDocumentIds. The new id is kept in ViewState("docId").
    ''' </summary>
    Private Sub fp_SaveLinkeddocs(ByVal docName As String, ByVal docDate As Date, ByVal fileUncPath As String, ByVal parentPath As String, ByVal docType As String)

        Try

            Dim currentNode As New System.Web.UI.WebControls.TreeNode(docName)
            currentNode.Value = docType & "^^" & fileUncPath & "^" & docName & "^" & docDate & "^0"
            lblUnsavedNode.Visible = False
            If CheckNodeIsSaved(currentNode, parentPath, dtDocumentIds) = True Then
                Exit Sub
            End If

            Dim ls_ProjId As String = ""
            Dim str_SQL As String
            Dim docSize As Decimal
            Dim ls_FilePath As String
            Dim ls_DocTypeId As String

            ls_ProjId = CStr(Session("pid"))

            Dim docRecObj As New document
            With docRecObj
                .document_id = Guid.NewGuid
                .file_name = docName
                .create_date = DateTime.Now
                ' If the file's write time cannot be read, both dates fall back to the current
                ' time.
                Try
                    .modify_date = AOCulture.gf_ConvertToSystemDate(CStr(File.GetLastWriteTime(fileUncPath)))
                    .document_date = docDate
                Catch ex As Exception
                    .modify_date = Date.Now
                    .document_date = Date.Now
                End Try

                .title = docName
                Dim lsCustomName As String = ""


                ls_FilePath = fileUncPath
                If ls_ProjId <> "" Then
                    str_SQL = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & ls_ProjId & "' AND d.file_unc_path='" & parentPath.Replace("/", "\").Replace("'", "''") & "';"
                    str_SQL = gf_ExecuteQueryScalar(str_SQL, HttpContext.Current.Session("cnGlobal"))
                    If str_SQL <> "" Then
                        .Parent_Id = Guid.Parse(str_SQL)

                    End If

                    .clc_project_id = Guid.Parse(ls_ProjId)
                    .clc_project_number = CType(Session("pnum"), String)
                    .clc_project_name = CType(Session("pname"), String)

                End If
                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                .last_viewed_date = Date.Now

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                ' Quotes are doubled in the stored path and in file_unc_path.
                .doc_path = ls_FilePath.Replace("/", "\").Replace("'", "''")
                .file_name = docName
                .file_unc_path = ls_FilePath.Replace("/", "\").Replace("'", "''")
                .is_link = 1
                Dim extName As String
                If docType = "Folder" Then
                    extName = pref_document_type.gf_GetDocType(docType, True)
                Else
                    Dim fileExt = System.IO.Path.GetExtension(fileUncPath)        ' = BOOK.XLS    
                    .clc_file_ext = fileExt

                    If docName.Contains(".") Then
                        extName = pref_document_type.gf_GetDocType(docName.Substring(docName.LastIndexOf(".") + 1), False)
                    Else
                        extName = pref_document_type.gf_GetDocType(docName, False)

                    End If
                End If
                If extName <> "" Then
                    .clc_file_type_id = Guid.Parse(extName)
                    Dim ls_Sql As String
                    ls_Sql = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    Dim tbl As New DataTable
                    tbl = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    If Not tbl Is Nothing Then
                        .clc_file_type = CType(tbl.Rows(0)("ext_type"), String)
                        .clc_file_type_icon = CType(tbl.Rows(0)("clc_image_scaled"), String)
                    End If

                Else
                    .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                End If

                If docType = "Folder" Then
                    .is_folder = 1
                Else
                    .is_folder = 0
                End If

                .Insert_document()
            End With

            If ls_ProjId <> "" Then
                Dim docprojRecObj As New document_project
                With docprojRecObj
                    .document_project_id = System.Guid.NewGuid
                    .document_id = docRecObj.document_id
                    .project_id = Guid.Parse(ls_ProjId)
                    .ol_client_id = New Nullable(Of Integer)(docRecObj.ol_client_id)
                    .Insert_document_project()
                End With
            End If


            Me.ViewState("docId") = docRecObj.document_id

        Catch ex As Exception

        End Try
    End Sub
    Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        Try
            'The parameter lsValuePath is the file directory
            Dim lsValueArray As String()
            Dim i As Integer
            Dim atn As System.Web.UI.WebControls.TreeNode
            If Not pIsParent Then
                lsValueArray = lsValuePath.Split("\")

                For i = 0 To lsValueArray.Length - 2
                    tvDocuments.FindNode(lsValueArray(0)).Expand()
                    lsValueArray(0) = lsValueArray(0) & "\" & lsValueArray((i + 1))
                Next
            End If

            atn = CType(tvDocuments.FindNode(lsValuePath), System.Web.UI.WebControls.TreeNode)
            If Not atn Is Nothing Then
                atn.Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True when dt has a row whose file_unc_path equals fileUncPath. As a side effect it
    ''' shows lblUnsavedNode when no row matches, and hides it when one does. A Nothing or empty
    ''' table gives False without touching the label, and an exception also returns False, the
    ''' function's default value. Quotes are doubled for the Select expression.
    ''' </summary>
    Private Function CheckNodeIsSaved(ByVal node As TreeNode, Optional ByVal fileUncPath As String = "", Optional ByRef dt As DataTable = Nothing) As Boolean
        Try

            If dt IsNot Nothing Then

                If dt.Rows.Count > 0 Then

                    Dim drs1 As DataRow()
                    drs1 = dt.Select("file_unc_path = '" & fileUncPath.Replace("'", "''").ToString & "'")
                    If drs1 IsNot Nothing Then
                        If drs1.Length > 0 Then
                            'Hide Unsaved Node msg on Tree
                            lblUnsavedNode.Visible = False
                            Return True
                        End If
                    End If
                    lblUnsavedNode.Visible = True
                    Return False
                End If

            End If
            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Loads the id and path of every document record of the project, whatever its status; on
    ''' failure dtDocumentIds keeps its empty table.
    ''' </summary>
    Private Sub fp_GetDocumentIds()
        Try

            Dim ls_SQL As String
            ls_SQL = "SELECT document_id,file_unc_path FROM document WHERE clc_project_id='" & Session("pid") & "';"
            dtDocumentIds = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds a node for each subfolder of fullpath that is not hidden and recurses through
    ''' fp_FillChildDirs. EmailAttachments (in any letter case), _Temp and Expense_Receipts are left
    ''' out. With the colour scheme on, folders without a record are wrapped in green FONT markup.
    ''' After each folder, fp_getlinkeddocInfo adds the linked folders recorded under it. With
    ''' IsLinkeddoc set, each folder and its files are also recorded as linked documents.
    ''' </summary>
    Private Sub FillChildNodes(ByVal node As TreeNode, ByVal fullpath As String, Optional ByVal IsLinkeddoc As Boolean = False)
        Try
            Dim strDocPath As String
            Dim path As DirectoryInfo = New DirectoryInfo(fullpath)

            For Each dir As DirectoryInfo In path.GetDirectories()
                If dir.Attributes = (FileAttributes.Hidden Or FileAttributes.Directory) Or dir.Attributes = FileAttributes.Hidden Then
                    Continue For
                End If
                Dim childDir As System.Web.UI.WebControls.TreeNode
                childDir = New System.Web.UI.WebControls.TreeNode(dir.Name)

                If childDir.Text.ToUpper = "EMAILATTACHMENTS" Or childDir.Text = "_Temp" Or childDir.Text = "Expense_Receipts" Then
                    Continue For
                End If
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If CheckNodeIsSaved(childDir, dir.FullName, dtDocumentIds) = False Then
                        childDir.Text = "<FONT COLOR='green'>" + dir.Name + "</FONT>"
                    Else
                        childDir.Text = dir.Name
                    End If
                Else
                    childDir.Text = dir.Name
                End If
                childDir.Value = "folder^^" & dir.FullName & "^" & dir.Name & "^" & dir.CreationTime & "^0"
                node.ChildNodes.Add(childDir)
                If IsLinkeddoc Then
                    ' The parent path is the full name with "\name" removed; for folder
                    ' "C:\root\P1\Specs\Civil" it is "C:\root\P1\Specs".
                    fp_SaveLinkeddocs(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "Folder")
                    fill_SubChildNodes(childDir, dir.FullName.Replace("/", "\"))
                End If
                ' The child path is built by plain concatenation, which needs fullpath to end with
                ' a separator; the trailing "\" added here keeps that true at each deeper level.
                fp_FillChildDirs(childDir, fullpath & dir.Name & "\", False)
                fp_getlinkeddocInfo(dir.FullName.Replace("/", "\"), childDir)
                strDocPath = fullpath & dir.Name & "\"
            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds the linked folder recorded under the folder at uncPath. It looks up that folder's id
    ''' and finds a record with is_link and is_folder set that has this id as parent. It adds a node
    ''' for that linked folder and records its files. Each of its subfolders is then added, recorded
    ''' and filled with IsLinkeddoc on. Only the first matching record is used.
    ''' </summary>
    Private Sub fp_getlinkeddocInfo(ByVal uncPath As String, ByVal node As TreeNode)
        Try
            Dim ls_Sql As String
            Dim ParenId As String
            Dim ls_ParentId As String
            Dim dt As DataTable

            ParenId = Document.gf_GetIdFromPath(uncPath, "")
            If ParenId = "" Then

                ParenId = System.Guid.Empty.ToString

            End If


            ls_Sql = "SELECT file_unc_path FROM document WHERE is_link=1 AND is_folder=1 AND clc_project_id='" & Session("pid") & "' AND parent_id='" & ParenId & "'"
            dt = New DataTable
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)


            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then

                    Dim DirInfo As New DirectoryInfo(CType(dt.Rows(0)("file_unc_path"), String))
                    Dim childDir As System.Web.UI.WebControls.TreeNode
                    childDir = New System.Web.UI.WebControls.TreeNode(DirInfo.Name)
                    childDir.Value = "folder^^" & DirInfo.FullName & "^" & DirInfo.Name & "^" & DirInfo.CreationTime & "^0"

                    node.ChildNodes.Add(childDir)
                    fill_SubChildNodes(childDir, DirInfo.FullName.Replace("/", "\"))

                    For Each dir As DirectoryInfo In DirInfo.GetDirectories()
                        Dim unlinkeddir As System.Web.UI.WebControls.TreeNode
                        unlinkeddir = New System.Web.UI.WebControls.TreeNode(dir.Name)
                        unlinkeddir.Value = "folder^^" & dir.FullName & "^" & dir.Name & "^" & dir.CreationTime & "^0"

                        childDir.ChildNodes.Add(unlinkeddir)
                        fp_SaveLinkeddocs(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "Folder")
                        fp_FillChildDirs(unlinkeddir, dir.FullName & "\", True) 'Fill sub child directories
                        fill_SubChildNodes(unlinkeddir, dir.FullName.Replace("/", "\"))

                        Dim strDocPath As String
                        strDocPath = dir.FullName & "\" & dir.Name & "\"

                    Next
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Recursive part of the tree build below each top-level folder. It uses the same hidden-folder
    ''' test and colouring as FillChildNodes, but without the name exclusions. IsLinkeddoc is passed
    ''' down unchanged; when it is set, each folder and its files are recorded through
    ''' fp_SaveLinkeddocs and fill_SubChildNodes.
    ''' </summary>
    Private Sub fp_FillChildDirs(ByVal node As TreeNode, ByVal fullpath As String, Optional ByVal IsLinkeddoc As Boolean = False)
        Try
            Dim strDocPath As String
            Dim path As DirectoryInfo = New DirectoryInfo(fullpath)

            For Each dir As DirectoryInfo In path.GetDirectories()
                If dir.Attributes = (FileAttributes.Hidden Or FileAttributes.Directory) Or dir.Attributes = FileAttributes.Hidden Then
                    Continue For
                End If

                Dim childDir As System.Web.UI.WebControls.TreeNode
                childDir = New System.Web.UI.WebControls.TreeNode(dir.Name)
                If Me.ViewState("ShowDocColorScheme") = True Then

                    If CheckNodeIsSaved(childDir, dir.FullName, dtDocumentIds) = False Then
                        childDir.Text = "<FONT COLOR='green'>" + dir.Name + "</FONT>"

                    Else
                        childDir.Text = dir.Name
                    End If
                Else
                    childDir.Text = dir.Name
                End If
                childDir.Value = "folder^^" & dir.FullName & "^" & dir.Name & "^" & dir.CreationTime & "^0"
                node.ChildNodes.Add(childDir)
                If IsLinkeddoc Then
                    fp_SaveLinkeddocs(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "Folder")
                End If
                fp_getlinkeddocInfo(dir.FullName.Replace("/", "\"), childDir)
                If IsLinkeddoc Then 'Check all unlinked Files and Folders
                    fp_FillChildDirs(childDir, fullpath & dir.Name & "\", True)
                Else
                    fp_FillChildDirs(childDir, fullpath & dir.Name & "\", False)
                End If
                If IsLinkeddoc Then
                    fill_SubChildNodes(childDir, dir.FullName.Replace("/", "\"))
                End If

                strDocPath = fullpath & dir.Name & "\"
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Records every file directly inside dirPath through fp_SaveLinkeddocs, with the folder as the
    ''' parent path.
    ''' </summary>
    Private Sub fill_SubChildNodes(ByVal node As TreeNode, ByVal dirPath As String)

        Try
            Dim path As DirectoryInfo = New DirectoryInfo(dirPath)
            For Each dir As FileInfo In path.GetFiles()

                Dim childDir As System.Web.UI.WebControls.TreeNode
                childDir = New System.Web.UI.WebControls.TreeNode(dir.Name)
                childDir.Text = dir.Name
                childDir.Value = dir.FullName

                Dim valuePathParts As String() = node.ValuePath.Split("^")
                Dim fileUncPath As String = If(valuePathParts.Length > 12, valuePathParts(12).Replace("/", "\"), "")
                fp_SaveLinkeddocs(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "File")
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Other handlers also call this directly with Nothing arguments to reload the grid for the
    ''' current selection.
    ''' </summary>
    Protected Sub tvDocuments_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvDocuments.SelectedNodeChanged
        fp_LoadSelectedDocuments()
    End Sub
    ''' <summary>
    ''' Turning show-all on rebuilds the tree and lists all project files. Turning it off shows the
    ''' selected folder's files, or an empty grid for the root or when nothing is selected. The
    ''' filter checkbox is cleared first, since the two modes exclude each other.
    ''' </summary>
    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAll.CheckedChanged
        Try
            chkUseFilter.Checked = False
            If chkShowAll.Checked Then
                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()
                fp_FillGrid()
                lblUnsavedNode.Visible = False
            Else
                If chkUseFilter.Checked Then
                    cmdFind_Click(Nothing, Nothing)
                Else
                    If tvDocuments.SelectedNode IsNot Nothing Then
                        If tvDocuments.Nodes(0).Selected Then
                            fp_FillGridSchemaOnly()
                        Else

                            fp_LoadSelectedDocuments()
                        End If

                    Else
                        fp_FillGridSchemaOnly()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates a folder directly under the project folder. The path is the cached storage path plus
    ''' hdnNewFolder; it must lie inside the project folder and must not exist yet. The node is
    ''' added and selected before the directory and its record are created.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddRoot.Click
        Try
            If tvDocuments.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If hdnNewFolder.Value.Trim = "" Then
                Exit Sub
            End If
            Dim pFolder As String


            Dim strSql As String
            Dim ls_cust As String
            Dim ls_FolderPath As String = Me.ViewState("StoragePathWin") & hdnNewFolder.Value.Trim
            If Not fp_IsInProjectFolder(ls_FolderPath) Then
                Exit Sub
            End If
            If IO.Directory.Exists(ls_FolderPath) Then

                Exit Sub
            End If


            ' With backslash paths LastIndexOf("/") is -1, so pFolder is the whole path. The next
            ' line keeps the text after the last dot, or all of it when there is no dot, before
            ' the type lookup.
            pFolder = ls_FolderPath.Substring(ls_FolderPath.LastIndexOf("/") + 1, ls_FolderPath.Length - ls_FolderPath.LastIndexOf("/") - 1)
            ls_cust = pFolder.Substring((pFolder.LastIndexOf(".") + 1), (pFolder.Length - pFolder.LastIndexOf(".") - 1))

            ls_cust = pref_document_type.gf_GetDocType(ls_cust, True)  'GET FOLDER ID

            Dim currentNode As New System.Web.UI.WebControls.TreeNode
            currentNode.Text = hdnNewFolder.Value
            currentNode.Value = "folder^^" & ls_FolderPath & "^" & Now & "^0"
            tvDocuments.Nodes(0).ChildNodes.Add(currentNode)
            currentNode.Selected = True

            IO.Directory.CreateDirectory(ls_FolderPath)


            ' Selecting the new node first runs fp_LoadSelectedDocuments, which sets hdnParentID
            ' (the empty Guid for a root-level folder) before InsertDocument reads it.
            tvDocuments_SelectedNodeChanged("dummy", Nothing)
            InsertDocument(ls_FolderPath.Replace("/", "\"), ls_cust)
            fp_checkTreehasNode()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates a subfolder under the selected folder. The root must have at least one folder. The
    ''' new path is the selected node's path plus hdnNewFolder, and it must not exist yet.
    ''' </summary>
    Protected Sub cmdAddChild_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddChild.Click
        Try
            Dim pFolder As String
            Dim currentParentNode As System.Web.UI.WebControls.TreeNode = tvDocuments.SelectedNode
            If tvDocuments.SelectedNode Is Nothing Then

                Exit Sub
            End If
            If tvDocuments.Nodes(0).ChildNodes.Count <= 0 Then
                Exit Sub
            End If
            If hdnNewFolder.Value.Trim = "" Then
                Exit Sub
            End If
            Dim strSql As String
            Dim ls_cust As String
            ' For example, selected path "C:\root\P1\Specs" and name "Civil" give
            ' "C:\root\P1\Specs/Civil", which is turned into "C:\root\P1\Specs\Civil" below.
            Dim ls_FolderPath As String = tvDocuments.SelectedNode.Value.Split("^")(2) & "/" & hdnNewFolder.Value.Trim

            If IO.Directory.Exists(ls_FolderPath) Then
                Exit Sub
            End If

            Dim ls_ParentId As String
            ls_ParentId = Document.gf_GetIdFromPath(tvDocuments.SelectedNode.Value.Split("^")(2), "")

            ls_FolderPath = ls_FolderPath.Replace("/", "\")
            pFolder = ls_FolderPath.Substring(ls_FolderPath.LastIndexOf("/") + 1, ls_FolderPath.Length - ls_FolderPath.LastIndexOf("/") - 1)
            ls_cust = pFolder.Substring((pFolder.LastIndexOf(".") + 1), (pFolder.Length - pFolder.LastIndexOf(".") - 1))

            ls_cust = pref_document_type.gf_GetDocType(ls_cust, True)   'GET FOLDER ID

            Dim currentNode As New System.Web.UI.WebControls.TreeNode
            currentNode.Text = hdnNewFolder.Value
            ' This value has an empty name part, so index 2 is still the path and the date sits at
            ' index 4.
            currentNode.Value = "folder^^" & ls_FolderPath & "^^" & Now & "^0"
            tvDocuments.SelectedNode.ChildNodes.Add(currentNode)
            currentNode.Selected = True

            IO.Directory.CreateDirectory(ls_FolderPath)


            tvDocuments_SelectedNodeChanged("dummy", Nothing)
            ' Set after the selection change, because fp_LoadSelectedDocuments overwrites
            ' hdnParentID; the parent must be the selected folder's record.
            hdnParentID.Value = ls_ParentId
            InsertDocument(ls_FolderPath, ls_cust)
            currentParentNode.Expanded = True
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub
    ''' <summary>
    ''' Inserts a folder record for uncpath together with its document_project row. Title and file
    ''' name come from hdnNewFolder, and the dates come from the folder on disk. The parent comes
    ''' from hdnParentID when it is set. The icon and the project folder are read with separate
    ''' queries.
    ''' </summary>
    Private Sub InsertDocument(ByVal uncpath As String, ByVal prefdoctypeid As String)

        Try


            Dim clDocument As New Document
            Dim projDocObj As New document_project


            Dim ls_Guid As Guid
            Dim ls_SQL As String
            With clDocument

                .document_id = Guid.NewGuid
                .create_date = Date.Now

                .modify_date = AOCulture.gf_ConvertToSystemDate(CStr(File.GetLastWriteTime(uncpath)))
                .document_date = AOCulture.gf_ConvertToSystemDate(CStr(File.GetCreationTime(uncpath)))
                .pref_document_type_id = Guid.Parse(prefdoctypeid)
                .title = hdnNewFolder.Value

                .ol_client_id = 1
                .clc_file_type_id = Guid.Parse(prefdoctypeid)
                .clc_file_type = "Folder"

                .created_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                .modified_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                .clc_project_number = CType(Session("pnum"), String)
                .clc_project_name = CType(Session("pname"), String)
                .clc_project_id = Guid.Parse(CType(Session("pid"), String))
                If hdnParentID.Value <> "" Then
                    .Parent_Id = Guid.Parse(hdnParentID.Value)
                End If

                ls_SQL = "SELECT  clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                .clc_file_type_icon = gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))
                .clc_project_name_full = .clc_project_number & ": " & .clc_project_name

                .document_status = "Active"
                .doc_path = uncpath
                .is_folder = 1
                .file_name = (hdnNewFolder.Value)

                ls_SQL = "SELECT  folder from project where project_id='" & Session("pid") & "';"
                .clc_project_folder = gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))

                .file_storage_structure = (uncpath)
                .file_unc_path = (uncpath)

                .Insert_document()

            End With


            With projDocObj
                .document_project_id = System.Guid.NewGuid
                .document_id = clDocument.document_id
                .ol_client_id = New Nullable(Of Integer)(1)
                .project_id = clDocument.clc_project_id
                .Insert_document_project()
            End With
            lblUnsavedNode.Visible = False 'Hide Unsaved Node msg on Tree

        Catch ex As Exception

        End Try
    End Sub
    Protected Sub lnkbtnDeleteDocTemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnDeleteDocTemplate.Click
        delete_DocTemplate()

    End Sub
    ''' <summary>
    ''' Handles the save button of an unsaved grid row (the "Update" command). The file's folder
    ''' must already have a record; otherwise an alert is shown. The new record takes its type from
    ''' the extension and its title from the name without extension ("test.htm" gives "test").
    ''' Parent_Id is the selected folder's record. The grid is then refreshed.
    ''' </summary>
    Private Sub grid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.ItemCommand
        Try
            If e.CommandName = "Update" Then    'saving the current grid row file
                ' In show-all or filter mode the selected node may not be the file's folder, so
                ' the folder node matching the file's directory is selected first.
                If chkShowAll.Checked Or chkUseFilter.Checked Then

                    fpSelectFileParent(e.Item.Cells(1).Text)  'select current file parent folder 


                End If

                If Not CheckNodeIsSaved(tvDocuments.SelectedNode, tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\"), dtDocumentIds) Then 'Check if parent is saved if not send Message
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ShowMsg", "alert('Selected document cannot be saved. Save its parent in left side first');", True)
                    Exit Sub
                End If
                Dim docRecObj As New Document
                Dim docprojRecObj As New document_project

                With docRecObj
                    .document_id = Guid.NewGuid
                    .create_date = Date.Now
                    .modify_date = AOCulture.gf_ConvertToSystemDate(CStr(File.GetLastWriteTime(e.Item.Cells(1).Text)))
                    .document_date = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("lbldocdate"), Label).Text)
                    .last_viewed_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                    .last_viewed_date = Date.Now

                    Dim ldocExtension As String
                    Dim ldocfileName As String
                    ldocfileName = CType(CType(e.Item.FindControl("hdnfileTitle"), HiddenField).Value, String)
                    ldocExtension = ldocfileName.Substring(ldocfileName.LastIndexOf(".") + 1)

                    Dim docTypeid As String = pref_document_type.gf_GetDocType(ldocExtension, False)
                    Dim ls_Sql As String = "SELECT  pref_document_type_id,ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & docTypeid & "';"
                    Dim tbl As New DataTable
                    Dim fileext As String
                    tbl = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)

                    If Not tbl Is Nothing Then
                        .pref_document_type_id = CType(tbl.Rows(0)("pref_document_type_id"), Guid)
                        .clc_file_type_icon = CType(tbl.Rows(0)("clc_image_scaled"), String)
                        .clc_file_type_id = .pref_document_type_id
                        .clc_file_type = CType(tbl.Rows(0)("ext_type"), String)
                    End If

                    .title = If(ldocExtension <> "", ldocfileName.Substring(0, ldocfileName.Length - ldocExtension.Length - 1), ldocfileName)  'string is "test.htm" and ldocExtension = "htm", return "test"

                    .ol_client_id = 1
                    .created_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                    .modified_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                    .clc_project_number = CType(Session("pnum"), String)
                    .clc_project_name = CType(Session("pname"), String)
                    .clc_project_id = Guid.Parse(CType(Session("pid"), String))
                    ls_Sql = "SELECT  document_id from document where file_unc_path='" + tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\").Replace("'", "''") + "' AND clc_project_id='" & Session("pid") & "';"
                    ' The check above makes the folder record a requirement; if the lookup still
                    ' returns nothing, Guid.Parse throws and the Catch ends the save.
                    .Parent_Id = Guid.Parse(gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")).ToString)
                    .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                    .document_status = "Active"
                    .doc_path = e.Item.Cells(1).Text
                    .file_name = CType(CType(e.Item.FindControl("lblFileTitle"), Label).Text, String)

                    ls_Sql = "SELECT  folder from project where project_id='" & Session("pid") & "';"
                    .clc_project_folder = gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal"))
                    .file_storage_structure = e.Item.Cells(1).Text
                    .file_unc_path = e.Item.Cells(1).Text
                    fileext = System.IO.Path.GetExtension(.file_unc_path)
                    .clc_file_ext = fileext

                    .Insert_document()
                End With

                With docprojRecObj
                    .document_project_id = System.Guid.NewGuid
                    .document_id = docRecObj.document_id
                    .ol_client_id = New Nullable(Of Integer)(1)
                    .project_id = docRecObj.clc_project_id
                    .Insert_document_project()
                End With

                If Not tvDocuments.SelectedNode Is Nothing Then
                    If chkUseFilter.Checked Then
                        ff_HandleFilters()
                    Else
                        fp_FillGrid()
                    End If

                End If
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Selects the tree node whose path equals the directory of pPath, checking each top-level
    ''' folder and then, recursively, its descendants.
    ''' </summary>
    Private Sub fpSelectFileParent(ByVal pPath As String)
        Dim ps As String
        Try
            ps = Path.GetDirectoryName(pPath)
            For Each tn As System.Web.UI.WebControls.TreeNode In tvDocuments.Nodes(0).ChildNodes

                If tn.Value.Split("^")(2).Replace("/", "\") = ps Then
                    tn.Selected = True
                    Exit For
                End If
                fpSelectFileSubNodesParent(ps, tn)
            Next
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fpSelectFileSubNodesParent(ByVal pPath As String, ByVal tnode As TreeNode)
        Try
            For Each tvss As System.Web.UI.WebControls.TreeNode In tnode.ChildNodes
                If tvss.Value.Split("^")(2).Replace("/", "\") = pPath Then
                    tvss.Selected = True
                    Exit For
                End If
                fpSelectFileSubNodesParent(pPath, tvss)


            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inserts a folder record for the selected tree node at its path, using the folder type for
    ''' the icon and type text. Parent_Id is set only if a record already exists at that same path.
    ''' </summary>
    Private Sub InsertUnsavedNode()
        Dim ls_Sql As String
        Try
            Dim clDocument As New Document
            clDocument.document_id = Guid.NewGuid
            clDocument.create_date = Date.Now
            clDocument.modify_date = Date.Now
            clDocument.document_date = Date.Now
            Dim docTypeId As String = pref_document_type.gf_GetDocType("Folder", True)
            ls_Sql = "SELECT pref_document_type_id,ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & docTypeId & "';"
            Dim tbl As New DataTable
            tbl = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)
            clDocument.pref_document_type_id = CType(tbl.Rows(0)("pref_document_type_id"), Guid)

            clDocument.clc_file_type_icon = CType(tbl.Rows(0)("clc_image_scaled"), String)
            clDocument.title = tvDocuments.SelectedNode.Text

            clDocument.ol_client_id = 1
            clDocument.clc_file_type_id = clDocument.pref_document_type_id
            clDocument.clc_file_type = CType(tbl.Rows(0)("ext_type"), String)
            clDocument.created_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
            clDocument.modified_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
            clDocument.clc_project_number = CType(Session("pnum"), String)
            clDocument.clc_project_name = CType(Session("pname"), String)
            clDocument.clc_project_id = Guid.Parse(CType(Session("pid"), String))

            ls_Sql = "SELECT  document_id from document where file_unc_path='" + tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\").Replace("'", "''") + "';"
            ls_Sql = gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal"))
            If ls_Sql <> "" Then
                clDocument.Parent_Id = Guid.Parse(ls_Sql)
            End If

            clDocument.clc_project_name_full = clDocument.clc_project_number & ": " & clDocument.clc_project_name
            clDocument.document_status = "Active"
            clDocument.doc_path = tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\")
            clDocument.file_name = clDocument.title

            ls_Sql = "SELECT  folder from project where project_id='" & Session("pid") & "';"
            clDocument.clc_project_folder = gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal"))
            clDocument.file_storage_structure = tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\")
            clDocument.file_unc_path = tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\")
            clDocument.Insert_document()

            Dim projDocObj As New document_project
            projDocObj.document_project_id = System.Guid.NewGuid
            projDocObj.document_id = clDocument.document_id
            projDocObj.ol_client_id = New Nullable(Of Integer)(1)
            projDocObj.project_id = clDocument.clc_project_id
            projDocObj.Insert_document_project()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Saves the selected folder when it has no record yet, strips the green markup from its text,
    ''' and reloads its files so the grid is bound to the new folder record.
    ''' </summary>
    Protected Sub lnkSaveNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveNode.Click
        Try
            If Not tvDocuments.SelectedNode Is Nothing Then

                If tvDocuments.SelectedNode.Text = "Project Documents" Then
                    Exit Sub
                End If
                If CheckNodeIsSaved(tvDocuments.SelectedNode, tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\"), dtDocumentIds) = False Then
                    InsertUnsavedNode()
                    tvDocuments.SelectedNode.Text = tvDocuments.SelectedNode.Text.Replace("<FONT COLOR='green'>", "")
                    tvDocuments.SelectedNode.Text = tvDocuments.SelectedNode.Text.Replace("</FONT>", "")
                    fp_LoadSelectedDocuments()
                End If
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows every project file; the tree is left as it is.
    ''' </summary>
    Protected Sub lnkViewAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewAll.Click
        chkShowAll.Checked = True
        fp_FillGrid()
    End Sub
    ''' <summary>
    ''' Filter and show-all exclude each other. The filter state is stored in session so Page_Load
    ''' can restore it on the next visit.
    ''' </summary>
    Protected Sub chkUseFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseFilter.CheckedChanged
        Try
            chkShowAll.Checked = False

            ff_HandleFilters()
            Session("Doc_chkUseFilter") = chkUseFilter.Checked

        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Stored in session for the next visit, and applied at once when filtering is on.
    ''' </summary>
    Protected Sub ddlTypeFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlTypeFilter.SelectedIndexChanged
        Session("Doc_ddlTypeFilter") = ddlTypeFilter.SelectedValue
        If chkUseFilter.Checked = True Then
            cmdFind_Click(Nothing, Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Applies the title, description and type filter. With show-all on, the full list is used;
    ''' with the filter off, the tree is rebuilt and the grid emptied. Otherwise it fetches all
    ''' project documents through fp_FillGrid, builds a DataView RowFilter from the inputs and binds
    ''' the view. The filtered table is kept in ViewState for paging and sorting, and the tree is
    ''' rebuilt to show only the folders of matching files.
    ''' </summary>
    Private Sub ff_HandleFilters()
        Dim dt As DataTable
        Dim SqlQuery As String

        Try
            If chkShowAll.Checked Then
                fp_FillGrid()
            Else
                If chkUseFilter.Checked = False Then
                    tvDocuments.Nodes.Clear()
                    fp_PopulateRootLevel()
                    If chkShowAll.Checked = True Then
                        fp_FillGrid()
                    Else

                        fp_FillGridSchemaOnly()
                    End If
                    Exit Sub

                End If

                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()

                fp_FillGridSchemaOnly()
                dt = New DataTable
                dt = fp_FillGrid("ff_HandleFilters")
                Dim dview As New DataView(dt)


                If dt Is Nothing Then
                    Exit Sub
                End If
                ' Example: title "Plan", text "roof", operator text "OR" and type "PDF" build
                ' "Title LIKE 'Plan%' OR Description LIKE 'roof%' AND  clc_file_type LIKE 'PDF%'".
                ' Each LIKE matches only at the start of the field.
                If txtTitle.Text.Trim <> String.Empty Then
                    SqlQuery = "Title LIKE '" & txtTitle.Text.Trim.Replace("'", "''") & "%'"
                    If txtContains.Text.Trim <> String.Empty Then
                        SqlQuery &= " " & ddlOperator.Text
                    End If
                End If
                If txtContains.Text.Trim <> String.Empty Then
                    SqlQuery &= " Description LIKE '" & txtContains.Text.Trim.Replace("'", "''") & "%'"
                End If

                If SqlQuery <> "" Then
                    If ddlTypeFilter.Text <> String.Empty Then
                        SqlQuery &= " AND "
                    End If
                End If

                If ddlTypeFilter.Text <> String.Empty Then
                    SqlQuery &= " clc_file_type LIKE '" & ddlTypeFilter.SelectedItem.Text & "%'"
                End If

                If SqlQuery <> "" Then
                    dview.RowFilter = SqlQuery
                    Session("DocFilter") = SqlQuery
                Else
                    Session("DocFilter") = Nothing
                End If

                ' With no criteria the tree keeps only the root and the grid is empty.
                If SqlQuery = Nothing Then
                    tvDocuments.Nodes(0).ChildNodes.Clear()
                    fp_FillGridSchemaOnly()
                    Exit Sub
                End If

                If IsNothing(dt) Or dt.Rows.Count = 0 Then
                    grid.AllowPaging = False
                Else
                    grid.PageSize = Integer.Parse(ddrowsel.SelectedValue)
                    grid.AllowPaging = True
                    fp_handleGridPaging(dt.Rows.Count)
                End If

                grid.DataSource = dview
                grid.DataBind()

                Me.ViewState("gridFilteredDatasource") = dview.ToTable  'Get filterd grid datasource in the view state to use when the paging and sorting events are fired

                ff_getTreeNodes()

            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the root's children from the filtered grid source. For each matching file it takes
    ''' the parent folder and lets fp_findParentNodes add the folder chain below the project folder.
    ''' If the root still has no child after that, the parent folder itself is added. An "Emails"
    ''' node is added and selected when the type filter is "EMail".
    ''' </summary>
    Private Sub ff_getTreeNodes()
        Try
            Dim lsunc As String
            Dim newrow As DataRow
            Dim uncpaths = New System.Collections.Generic.List(Of String)
            Dim folnode = New System.Web.UI.WebControls.TreeNode("Project Documents")
            Dim docnodes = New System.Collections.Generic.List(Of System.Web.UI.WebControls.TreeNode)

            For Each newrow In CType(grid.DataSource, DataView).ToTable.Rows
                uncpaths.Add(newrow("file_unc_path").ToString.Replace("/", "\"))
            Next
            Dim nodeCounntint As Integer = tvDocuments.Nodes(0).ChildNodes.Count - 1
            Dim selParentPath As String

            If uncpaths.Count < 1 Then
                tvDocuments.Nodes(0).ChildNodes.Clear()
                Exit Sub
            End If
            tvDocuments.Nodes(0).ChildNodes.Clear()
            For i As Integer = 0 To (uncpaths.Count - 1)

                If uncpaths(i).ToString <> "" Then

                    Dim FolderNameParentPhysPath As String = New DirectoryInfo(uncpaths(i)).Parent.FullName

                    ' Cutting at the last backslash gives the containing folder, so
                    ' "C:\root\P1\Specs\a.pdf" becomes "C:\root\P1\Specs".
                    selParentPath = uncpaths(i).Remove(uncpaths(i).LastIndexOf("\"))
                    Dim dif As DirectoryInfo = New DirectoryInfo(selParentPath)
                    If dif.Exists Then
                        Dim PardirNode = New System.Web.UI.WebControls.TreeNode(dif.Name)
                        PardirNode.Text = dif.Name

                        PardirNode.Value = "folder^^" & dif.FullName & "^" & dif.Name & "^" & dif.CreationTime & "^0"

                        fp_findParentNodes(PardirNode, dif.FullName)

                        If tvDocuments.Nodes(0).ChildNodes.Count = 0 Then

                            tvDocuments.Nodes(0).ChildNodes.Add(PardirNode)
                            treeNodeAdded = PardirNode.Text
                        End If

                    End If
                End If
            Next
            If ddlTypeFilter.SelectedItem.Text = "EMail" Then
                Dim emailnode As New System.Web.UI.WebControls.TreeNode("Emails")
                tvDocuments.Nodes(0).ChildNodes.Add(emailnode)
                emailnode.Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds to the root the top-level project folder that leads to uncPath, and beneath it the
    ''' subfolders whose names occur in uncPath. The top-level folder is the path segment right
    ''' after the one containing the project number; paths without the project number are ignored.
    ''' treeNodeAdded keeps a name from being added twice.
    ''' </summary>
    Private Sub fp_findParentNodes(ByVal tnode As TreeNode, ByVal uncPath As String)
        Try
            Dim splitPath As String()

            If uncPath.Contains(Session("pnum")) = False Then
                Exit Sub
            End If
            Dim diff As DirectoryInfo = New DirectoryInfo(uncPath)
            If IO.Directory.Exists(uncPath) Then
                Dim currNode = New System.Web.UI.WebControls.TreeNode(diff.FullName)

                If Me.ViewState("ShowDocColorScheme") = True Then
                    If CheckNodeIsSaved(currNode, diff.FullName, dtDocumentIds) = False Then
                        currNode.Text = "<FONT COLOR='green'>" + diff.Name + "</FONT>"
                    Else
                        currNode.Text = diff.Name
                    End If

                Else
                    currNode.Text = diff.Name
                End If

                ' Example: "\\fs\jobs\P100\Specs\Civil" with project number "P100" splits into "",
                ' "", "fs", "jobs", "P100", "Specs", "Civil". Empty parts are skipped, so
                ' ChildPath becomes "fs\jobs\P100\" and chNode becomes "Specs".
                splitPath = uncPath.Split("\")
                Dim ChildPath As String = ""
                Dim chNode As String

                For j As Integer = 0 To (splitPath.Length - 1)
                    If (splitPath(j).ToString <> "") Then
                        ChildPath = ChildPath & splitPath(j).ToString & "\"
                        If splitPath(j).ToString.Contains(Session("pnum")) Then
                            chNode = splitPath(j + 1).ToString


                            ' When the top-level folder is the file's own folder, that folder node
                            ' goes straight under the root.
                            If chNode = tnode.Text Then

                                currNode.Value = "folder^^" & diff.FullName & "^" & diff.Name & "^" & diff.CreationTime & "^0"
                                If treeNodeAdded.Contains(currNode.Text) = False Then
                                    tvDocuments.Nodes(0).ChildNodes.Add(currNode)
                                    treeNodeAdded += "|" & tnode.Text
                                End If
                            Else
                                ' Splitting dropped the leading empty parts of a UNC path, so the
                                ' "\\" prefix is put back; in the example this gives
                                ' "\\fs\jobs\P100\Specs".
                                ChildPath &= chNode
                                If uncPath.StartsWith("\\") Then
                                    If ChildPath.StartsWith("\\") = False Then
                                        ChildPath = "\\" & ChildPath
                                    End If
                                End If
                                Dim difChild As DirectoryInfo = New DirectoryInfo(ChildPath)
                                If difChild.Exists Then
                                    Dim chdnode = New System.Web.UI.WebControls.TreeNode
                                    If Me.ViewState("ShowDocColorScheme") = True Then
                                        If CheckNodeIsSaved(chdnode, difChild.FullName, dtDocumentIds) = False Then
                                            chdnode.Text = "<FONT COLOR='green'>" + difChild.Name + "</FONT>"
                                        Else
                                            chdnode.Text = difChild.Name
                                        End If

                                    Else
                                        chdnode.Text = difChild.Name
                                    End If
                                    chdnode.Value = "folder^^" & difChild.FullName & "^" & difChild.Name & "^" & difChild.CreationTime & "^0"
                                    If treeNodeAdded.Contains(chdnode.Text) = False Then
                                        tvDocuments.Nodes(0).ChildNodes.Add(chdnode)
                                        treeNodeAdded += "|" & chdnode.Text
                                    End If
                                    For Each childDir As DirectoryInfo In difChild.GetDirectories()
                                        If uncPath.Contains(childDir.Name) Then
                                            Dim childNode = New System.Web.UI.WebControls.TreeNode(childDir.FullName)
                                            If Me.ViewState("ShowDocColorScheme") = True Then
                                                If CheckNodeIsSaved(childNode, childDir.FullName, dtDocumentIds) = False Then
                                                    childNode.Text = "<FONT COLOR='green'>" + childDir.Name + "</FONT>"
                                                Else
                                                    childNode.Text = childDir.Name
                                                End If

                                            Else
                                                childNode.Text = childDir.Name
                                            End If

                                            childNode.Value = "folder^^" & childDir.FullName & "^" & childDir.Name & "^" & childDir.CreationTime & "^0"
                                            If treeNodeAdded.Contains(childNode.Text) = False Then
                                                ' With a text filter the subfolder goes under the
                                                ' node just built; otherwise it is attached to the
                                                ' root child that has the same value.
                                                If txtTitle.Text.Trim <> "" Or txtContains.Text.Trim <> "" Then
                                                    chdnode.ChildNodes.Add(childNode)
                                                    treeNodeAdded += "|" & childNode.Text
                                                    fpChildNodes(uncPath, childDir.FullName, childNode)
                                                Else
                                                    For Each tvFolder As System.Web.UI.WebControls.TreeNode In tvDocuments.Nodes(0).ChildNodes
                                                        If tvFolder.Value = chdnode.Value Then
                                                            tvFolder.ChildNodes.Add(childNode)
                                                            treeNodeAdded += "|" & childNode.Text
                                                            fpChildNodes(uncPath, childDir.FullName, childNode)
                                                        End If
                                                    Next
                                                End If

                                            End If
                                        End If
                                    Next
                                End If
                            End If

                        End If

                    End If
                Next

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Recursively adds under pNode each subfolder of pNodePath whose name occurs anywhere in
    ''' uncPath, so only the branch leading to the matched file is shown.
    ''' </summary>
    Private Sub fpChildNodes(ByVal uncPath As String, ByVal pNodePath As String, ByVal pNode As TreeNode)
        Try

            Dim _diff As DirectoryInfo = New DirectoryInfo(pNodePath)
            For Each ChildDir As DirectoryInfo In _diff.GetDirectories()
                If uncPath.Contains(ChildDir.Name) Then
                    Dim childNode = New System.Web.UI.WebControls.TreeNode(ChildDir.FullName)
                    If Me.ViewState("ShowDocColorScheme") = True Then
                        If CheckNodeIsSaved(childNode, ChildDir.FullName, dtDocumentIds) = False Then
                            childNode.Text = "<FONT COLOR='green'>" + ChildDir.Name + "</FONT>"
                        Else
                            childNode.Text = ChildDir.Name
                        End If

                    Else
                        childNode.Text = ChildDir.Name
                    End If

                    childNode.Value = "folder^^" & ChildDir.FullName & "^" & ChildDir.Name & "^" & ChildDir.CreationTime & "^0"
                    If treeNodeAdded.Contains(childNode.Text) = False Then
                        treeNodeAdded += "|" & childNode.Text
                        pNode.ChildNodes.Add(childNode)
                    End If

                    fpChildNodes(uncPath, ChildDir.FullName, childNode)

                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    Private Sub fp_RemoveRestNodes(ByVal pNode As TreeNode, ByVal sKeepNodes As List(Of String))

        Dim i As Integer
        Dim LstartCount As String
        Try
            LstartCount = (tvDocuments.Nodes(0).ChildNodes.Count - 1)
            For i = 0 To CInt(LstartCount)

                If i > CDbl(LstartCount) Then
                    Exit Sub
                End If
                If sKeepNodes.Contains(tvDocuments.Nodes(0).ChildNodes(i).Value.Split("^")(2)) = False Then
                    'sKeepNodes should always contain the path of the redocument selected in the grid
                    tvDocuments.Nodes(0).ChildNodes.Remove(tvDocuments.Nodes(0).ChildNodes(i))
                    LstartCount -= 1
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ff_HandleFilters()
    End Sub


    ''' <summary>
    ''' Creates a folder and its record for a template row and returns the new document id as text,
    ''' or Nothing on any error. When pPhysicalPath is empty the location is computed. A template
    ''' without a parent goes under the project's document path. A template with a parent goes under
    ''' the folder of that parent template in this project, or under the project path when that
    ''' folder is not found. pParentId, when given, replaces the template's parent as Parent_Id.
    ''' </summary>
    Private Function ff_AddTemplatesDocs(ByVal pPhysicalPath As String, ByVal dRow As DataRow, Optional ByVal pParentId As String = "") As String
        Try
            Dim clDocument As New Document
            Dim projDocObj As New document_project
            Dim ls_Guid As Guid
            Dim ls_SQL As String
            Dim prefdoctypeid As String
            Dim prefParentId As String = dRow("parent_id").ToString
            Dim DocumentParentPath As String
            If pPhysicalPath = "" Then
                If prefParentId = "" Then

                    ' The title is appended directly, so with a project path of "C:\root\P1\" and
                    ' title "Specs" the folder is "C:\root\P1\Specs".
                    DocumentParentPath = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)
                    pPhysicalPath = DocumentParentPath & dRow("file_title").ToString
                Else
                    DocumentParentPath = Document.getdocFileUNCPath(prefParentId, True, CStr(Session("pid")))
                    If DocumentParentPath <> "" Then
                        pPhysicalPath = DocumentParentPath & "\" & dRow("file_title").ToString
                    Else
                        DocumentParentPath = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)
                        pPhysicalPath = DocumentParentPath & dRow("file_title").ToString
                    End If
                End If
            End If


            With clDocument


                If pPhysicalPath <> "" Then
                    If Not IO.Directory.Exists(pPhysicalPath) Then
                        IO.Directory.CreateDirectory(pPhysicalPath)
                    End If

                End If
                .document_id = Guid.NewGuid
                .create_date = CDate(dRow("create_date"))

                .modify_date = CDate(dRow("modify_date"))
                .document_date = CDate(dRow("create_date"))
                prefdoctypeid = pref_document_type.gf_GetDocType("", True)
                .is_folder = 1
                .clc_file_type = "Folder"


                If prefdoctypeid <> String.Empty Then
                    .pref_document_type_id = Guid.Parse(prefdoctypeid)
                End If

                .pref_document_template_id = CType(dRow("pref_document_template_id"), Guid)
                .description = dRow("file_description").ToString
                .title = (dRow("file_title").ToString)
                .sort_order = CType(dRow("sort_order"), Integer)
                .ol_client_id = CType(dRow("ol_client_id"), Integer)

                .created_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                .modified_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                .clc_project_id = Guid.Parse(CType(Session("pid"), String))
                .document_status = "Active"
                .doc_path = CType(dRow("file_path_pc"), String)
                .file_name = CType(dRow("file_name"), String)

                .file_unc_path = pPhysicalPath

                If prefParentId <> "" Then
                    .Parent_Id = Guid.Parse(prefParentId)
                End If
                If IO.Directory.Exists(DocumentParentPath) Then
                    If Not IO.Directory.Exists(pPhysicalPath) Then
                        IO.Directory.CreateDirectory(pPhysicalPath)
                    End If
                End If
                ' Set after the template's parent, so the caller's parent takes precedence.
                If pParentId <> "" Then
                    .Parent_Id = Guid.Parse(pParentId)
                End If
                .Insert_document()

            End With

            'document_project
            With projDocObj

                .document_project_id = System.Guid.NewGuid
                .document_id = clDocument.document_id
                .project_id = Guid.Parse(CType(Session("pid"), String))
                .ol_client_id = New Nullable(Of Integer)(1)
                .Insert_document_project()

            End With
            ls_Guid = clDocument.document_id
            ff_AddTemplatesDocs = ls_Guid.ToString

        Catch ex As Exception

        End Try

    End Function
    Private Sub grid_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid.SortCommand
        fp_Sort(e)
    End Sub

    Protected Sub btnProjectFolderOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProjectFolderOk.Click
        fp_SetProjectFolderPath()
    End Sub

    ''' <summary>
    ''' Walks the whole project storage folder and records every folder and file that has no record
    ''' yet (with is_link false). The tree is then rebuilt so the unsaved markers are recomputed.
    ''' </summary>
    Protected Sub lnkSaveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveAll.Click

        Dim storagePathWin As String = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)
        fp_GetAllDocuments(storagePathWin)
        tvDocuments.Nodes.Clear()
        fp_PopulateRootLevel()
        If chkShowAll.Checked Then
            fp_FillGrid()
        End If


    End Sub

    ''' <summary>
    ''' Accepts a custom project folder only as a UNC path (starting with "\\"). The project record
    ''' is updated only if the folder exists, and the templates are then reloaded. The tree is
    ''' rebuilt for any non-empty UNC input.
    ''' </summary>
    Private Sub fp_SetProjectFolderPath()
        Dim lsFolderPath As String
        Try
            lsFolderPath = hdnProjectFolderPath.Value

            If lsFolderPath <> "" Then
                If Not lsFolderPath.StartsWith("\\") Then Exit Sub
                If Directory.Exists(lsFolderPath) Then

                    Document.gf_UpdateProjectCustomFolderPath(CStr(Session("pid")), lsFolderPath)

                    fp_getDocumentTemplates()
                End If

                tvDocuments.Nodes.Clear()

                fp_PopulateRootLevel()

            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_GetAllDocuments(ByVal StoragePathWin As String)
        Try

            fp_GetPhysicalParentFolders(StoragePathWin)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each top-level folder is saved before its subfolders and files, because fp_SaveAllDocuments
    ''' finds Parent_Id by looking up the record at the parent path.
    ''' </summary>
    Private Sub fp_GetPhysicalParentFolders(ByVal pPath As String)

        Dim _diff As DirectoryInfo = New DirectoryInfo(pPath)
        For Each dir As DirectoryInfo In _diff.GetDirectories()

            fp_SaveAllDocuments(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "Folder")
            fp_GetPhysicalSubFolders(dir.FullName.Replace("/", "\"))
            fp_GetFiles(dir.FullName.Replace("/", "\"))

        Next
    End Sub
    Private Sub fp_GetPhysicalSubFolders(ByVal pPath As String)
        Dim _diff As DirectoryInfo = New DirectoryInfo(pPath)


        ' The same parent-first order holds at every depth: the folder record, then its files,
        ' then the deeper folders.
        For Each dir As DirectoryInfo In _diff.GetDirectories()
            fp_SaveAllDocuments(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "Folder")
            fp_GetFiles(dir.FullName.Replace("/", "\"))
            fp_GetPhysicalSubFolders(dir.FullName.Replace("/", "\"))
        Next

    End Sub
    Private Sub fp_GetFiles(ByVal pPath As String)

        Try

            Dim _diff As DirectoryInfo = New DirectoryInfo(pPath)
            For Each dir As FileInfo In _diff.GetFiles()

                Dim childDir As System.Web.UI.WebControls.TreeNode

                childDir = New System.Web.UI.WebControls.TreeNode(dir.Name)

                fp_SaveAllDocuments(dir.Name, dir.CreationTime, dir.FullName.Replace("/", "\"), dir.FullName.Replace("\" + dir.Name, ""), "File")

            Next
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Records one folder or file as a non-linked document of the project, unless dtDocumentIds
    ''' already has its path. Both dates come from the last write time, falling back to the current
    ''' time or docDate. The type comes from the extension found by FileInfo: "plan.v2.pdf" gives
    ''' ".pdf" and then "pdf". Parent_Id is the record at parentPath when one is found.
    ''' </summary>
    Private Sub fp_SaveAllDocuments(ByVal docName As String, ByVal docDate As Date, ByVal fileUncPath As String, ByVal parentPath As String, ByVal docType As String)
        Try


            Dim currentNode As New System.Web.UI.WebControls.TreeNode(docName)
            currentNode.Value = docType & "^^" & fileUncPath & "^" & docName & "^" & docDate & "^0"
            lblUnsavedNode.Visible = False
            If CheckNodeIsSaved(currentNode, fileUncPath, dtDocumentIds) = True Then
                Exit Sub
            End If


            Dim ls_ProjId As String = ""
            Dim str_SQL As String
            Dim docSize As Decimal

            Dim ls_FilePath As String
            Dim ls_DocTypeId As String

            ls_ProjId = CStr(Session("pid"))


            Dim docRecObj As New document
            With docRecObj

                .document_id = Guid.NewGuid
                .file_name = docName
                .create_date = DateTime.Now
                Try
                    .modify_date = AOCulture.gf_ConvertToSystemDate(CStr(File.GetLastWriteTime(fileUncPath)))
                Catch ex As Exception
                    .modify_date = Date.Now
                End Try
                .title = docName
                Try
                    .document_date = AOCulture.gf_ConvertToSystemDate(CStr(File.GetLastWriteTime(fileUncPath)))
                Catch ex As Exception
                    .document_date = docDate
                End Try

                Dim lsCustomName As String = ""


                ls_FilePath = fileUncPath
                If ls_ProjId <> "" Then
                    str_SQL = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & ls_ProjId & "' AND d.file_unc_path='" & parentPath.Replace("/", "\").Replace("'", "''") & "';"
                    str_SQL = gf_ExecuteQueryScalar(str_SQL, HttpContext.Current.Session("cnGlobal"))
                    If str_SQL <> "" Then
                        .Parent_Id = Guid.Parse(str_SQL)

                    End If

                    .clc_project_id = Guid.Parse(ls_ProjId)
                    .clc_project_number = CType(Session("pnum"), String)
                    .clc_project_name = CType(Session("pname"), String)

                End If
                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                .last_viewed_date = Date.Now

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = ls_FilePath.Replace("/", "\")

                .file_name = docName
                .file_unc_path = ls_FilePath.Replace("/", "\")
                .is_link = False
                Dim extName As String
                If docType = "Folder" Then


                    extName = pref_document_type.gf_GetDocType(docType, True)
                Else
                    Dim fileExt = System.IO.Path.GetExtension(fileUncPath)        ' = BOOK.XLS
                    .clc_file_ext = fileExt
                    Dim fino As FileInfo = New FileInfo(.file_name)
                    Dim folderExt As String = fino.Extension
                    If folderExt <> "" Then
                        extName = pref_document_type.gf_GetDocType(folderExt.Split(".")(1), False)
                    Else
                        extName = pref_document_type.gf_GetDocType(docName, False)
                    End If
                End If
                If extName <> "" Then
                    .clc_file_type_id = Guid.Parse(extName)
                    Dim ls_Sql As String
                    ls_Sql = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    Dim tbl As New DataTable
                    tbl = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    If Not tbl Is Nothing Then
                        .clc_file_type = CType(tbl.Rows(0)("ext_type"), String)
                        .clc_file_type_icon = CType(tbl.Rows(0)("clc_image_scaled"), String)
                    End If

                Else
                    .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                End If

                If docType = "Folder" Then
                    .is_folder = 1

                Else
                    .is_folder = 0
                End If

                .Insert_document()
            End With

            If ls_ProjId <> "" Then
                Dim docprojRecObj As New document_project
                With docprojRecObj
                    .document_project_id = System.Guid.NewGuid
                    .document_id = docRecObj.document_id
                    .project_id = Guid.Parse(ls_ProjId)
                    .ol_client_id = New Nullable(Of Integer)(docRecObj.ol_client_id)
                    .Insert_document_project()
                End With
            End If

            Me.ViewState("docId") = docRecObj.document_id
            lblUnsavedNode.Visible = False

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Saves the page size under a per-user key, redraws the grid in the current mode, and re-runs
    ''' the filter when the session says it is on.
    ''' </summary>
    Private Sub ddrowsel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddrowsel.SelectedIndexChanged
        Dim elemID As String
        Dim elemValue As String
        elemID = "PROJECT_DOCUMENTS_" & grid.ID & "_" & Session("gs_user_Id")
        elemValue = ddrowsel.SelectedItem.Text
        gf_WriteSettings("", elemID, elemValue)

        If chkShowAll.Checked Then
            fp_FillGrid()
        Else
            If tvDocuments.SelectedNode IsNot Nothing Then
                If tvDocuments.Nodes(0).Selected Then
                    If chkUseFilter.Checked Then
                        chkShowAll_CheckedChanged(Nothing, Nothing)
                    End If
                Else
                    tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                End If

            End If
        End If
        Session("Doc_ddrowsel") = ddrowsel.SelectedValue
        If Not Session("Doc_chkUseFilter") Is Nothing Then
            If Boolean.Parse(CStr(Session("Doc_chkUseFilter"))) Then
                chkUseFilter.Checked = Boolean.Parse(CStr(Session("Doc_chkUseFilter")))
                If chkUseFilter.Checked Then
                    chkUseFilter_CheckedChanged(Nothing, Nothing)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves files or a folder into the folder named in hdnNodePath. The posted path is decoded by
    ''' dropping backslashes, turning "*|*" into "\" and URL-decoding, so "C:*|*root*|*P1*|*Plans"
    ''' becomes "C:\root\P1\Plans". For "MoveDoc", taSelecedRowsinfo lists "path*docId" entries
    ''' separated by "^". Each file is moved on disk if present, and its record gets the new path
    ''' and the destination's id as parent. Any other value moves the folder held in
    ''' hdnSelectedMoveFolder.
    ''' </summary>
    Private Sub fp_MoveDocuments(ByVal docType As String)

        Try
            Dim Pid As String = Session("pid").ToString
            Dim lsSql As String
            Dim docId As String = hdnDocumentId.Value.Split("^")(0)
            Dim olddocPath As String = hdnStoreDocPath.Value
            hdnNodePath.Value = hdnNodePath.Value.Replace("\", "")
            hdnNodePath.Value = hdnNodePath.Value.Replace("*|*", "\")
            hdnNodePath.Value = Server.UrlDecode(hdnNodePath.Value)  'handles selected folders with special characters
            Dim retstring() As String
            retstring = taSelecedRowsinfo.Value.ToString.Split("^")
            Dim parentid As String = fp_parentId(hdnNodePath.Value)

            If docType = "MoveDoc" Then
                For Each s As String In retstring
                    If s = "" Or s = "|" Or s = "^|^" Then
                        Continue For
                    End If
                    docId = s.Split("*")(1)
                    Dim fdoc As IO.FileInfo = New IO.FileInfo(s.Split("*")(0))
                    ' The source and the destination must each be inside the project folder or
                    ' known as project document paths; otherwise the entry is skipped.
                    If Not fp_IsProjectOrSavedPath(s.Split("*")(0)) OrElse Not (fp_IsProjectOrSavedPath(hdnNodePath.Value & "\" & fdoc.Name) OrElse fp_IsProjectOrSavedPath(hdnNodePath.Value)) Then
                        Continue For
                    End If
                    Dim newfilePath As String = hdnNodePath.Value & "\" & fdoc.Name
                    If fdoc.Exists Then
                        fdoc.MoveTo(hdnNodePath.Value & "\" & fdoc.Name)
                        newfilePath = hdnNodePath.Value & "\" & fdoc.Name
                    End If
                    lsSql = "UPDATE document set parent_id='" & parentid & "', " &
                                      "file_unc_path='" & newfilePath.Replace("'", "''") & "' WHERE document_id='" & docId.Replace("'", "''") & "';"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)


                Next

            Else


                ' Records are updated first because the helpers enumerate the folder at its old
                ' location; the directory itself is moved afterwards.
                fp_MoveFolderwithFiles(parentid, hdnNodePath.Value)
                If ViewState("InvalidMove") = True Then
                    ViewState("InvalidMove") = False
                    Exit Sub
                End If


                Dim Selecteddirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(hdnSelectedMoveFolder.Value.Split("^")(2))


                If Selecteddirectory.Exists Then
                    Selecteddirectory.MoveTo(hdnNodePath.Value & "\" & Selecteddirectory.Name)

                End If
                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()
                tvDocuments_SelectedNodeChanged(Nothing, Nothing)

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Updates the records of the folder in hdnSelectedMoveFolder, and of everything under it, to
    ''' the new location. A destination whose path contains the source path (the same folder or one
    ''' inside it) is refused with an alert. The refusal also sets the InvalidMove flag, which
    ''' fp_MoveDocuments checks before moving anything on disk.
    ''' </summary>
    Private Sub fp_MoveFolderwithFiles(ByVal parentid As String, ByVal NewUncpath As String)
        Try
            Dim Pid As String = Session("pid").ToString
            Dim _newchileparent As String
            Dim lsSql As String
            Dim docId As String
            Dim ParentdocId As String                    'hdnSelectedMoveFolder.Value holds the selected Directory Path value
            Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(hdnSelectedMoveFolder.Value.Split("^")(2))
            If di.Exists Then
                Dim MoveNode As String = NewUncpath
                Dim movepath2 As DirectoryInfo = New DirectoryInfo(MoveNode)
                If movepath2.FullName.Contains(di.FullName) Then
                    ViewState("InvalidMove") = True
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "validateDir", "alert('Either source and destination are same or you cannot move a parent folder in a child folder!')", True)

                    Exit Sub
                End If

                ParentdocId = Document.gf_GetIdFromPath(di.FullName, Pid)
                Dim updtFullpath As String = NewUncpath & "\" & di.Name
                lsSql = "UPDATE document set parent_id='" & parentid & "', " &
                                     "file_unc_path='" & updtFullpath.Replace("'", "''") & "' WHERE document_id='" & ParentdocId & "';"


                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                ' fp_parentId(updtFullpath) works only after the UPDATE above, because it finds
                ' the moved folder's record by its new path.
                fp_movefiles(di.FullName, fp_parentId(di.FullName), updtFullpath)
                fp_MoveSubFolderwithFiles(di.FullName, fp_parentId(updtFullpath), updtFullpath)

            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles the first level below the moved folder. Each subfolder record gets the moved folder
    ''' as parent and its new path, and then its files and deeper folders are handled.
    ''' </summary>
    Private Sub fp_MoveSubFolderwithFiles(ByVal fromPath As String, ByVal parentid As String, ByVal NewUncpath As String)
        Try
            Dim Pid As String = Session("pid").ToString
            Dim lsSql As String
            Dim folderId As String
            Dim Newchildrenparent As String
            Dim Subdirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(fromPath)
            Dim Subdirectories As System.IO.DirectoryInfo() = Subdirectory.GetDirectories()
            Dim subfolderName As String
            For Each dr As System.IO.DirectoryInfo In Subdirectories

                folderId = Document.gf_GetIdFromPath(dr.FullName, Pid)

                Dim updtFullpath As String = NewUncpath & "\" & dr.Name
                lsSql = "UPDATE document set parent_id='" & parentid & "', " &
                           "file_unc_path='" & updtFullpath.Replace("'", "''") & "' WHERE document_id='" & folderId & "';"


                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                fp_movefiles(dr.FullName, fp_parentId(updtFullpath), updtFullpath)
                fp_MoveSubChildFolderwithFiles(dr.FullName, fp_parentId(updtFullpath), updtFullpath)

            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles deeper levels; the parent id is recomputed from NewUncpath, whose record was already
    ''' updated before this call.
    ''' </summary>
    Private Sub fp_MoveSubChildFolderwithFiles(ByVal fromPath As String, ByVal parentid As String, ByVal NewUncpath As String)
        Try

            Dim Pid As String = Session("pid").ToString
            Dim lsSql As String
            Dim folderId As String
            Dim Newchildrenparent As String
            Dim Subdirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(fromPath)
            Dim Subdirectories As System.IO.DirectoryInfo() = Subdirectory.GetDirectories()
            Dim subfolderName As String
            For Each dr As System.IO.DirectoryInfo In Subdirectories
                folderId = Document.gf_GetIdFromPath(dr.FullName, Pid)
                parentid = fp_parentId(NewUncpath)

                Dim updtFullpath As String = NewUncpath & "\" & dr.Name
                lsSql = "UPDATE document set parent_id='" & parentid & "', " &
                       "file_unc_path='" & updtFullpath.Replace("'", "''") & "' WHERE document_id='" & folderId & "';"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                fp_movefiles(dr.FullName, fp_parentId(updtFullpath), updtFullpath)

                fp_MoveSubChildFolderwithFiles(dr.FullName, fp_parentId(updtFullpath), updtFullpath)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For each file in the old folder, looks up its record by the old path and rewrites parent_id
    ''' and file_unc_path for the new folder. The passed parentid is replaced by a lookup of
    ''' NewUncpath.
    ''' </summary>
    Private Sub fp_movefiles(ByVal dirPath As String, ByVal parentid As String, ByVal NewUncpath As String)
        Try
            Dim Pid As String = Session("pid").ToString
            Dim lsSql As String
            Dim filePath As String
            Dim _diff As DirectoryInfo = New DirectoryInfo(dirPath)
            Dim docid As String

            'Update the project documents of the folder whose files were moved
            For Each dr As FileInfo In _diff.GetFiles()
                If dr.Exists Then
                    parentid = fp_parentId(NewUncpath)
                    filePath = NewUncpath & "\" & dr.Name
                    docid = Document.gf_GetIdFromPath(dirPath & "\" & dr.Name, Pid)
                    lsSql = "UPDATE document set parent_id='" & parentid & "', " &
                         "file_unc_path='" & filePath.Replace("'", "''") & "' WHERE document_id='" & docid & "';"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the id of the project document whose path equals ppath exactly, or empty when there
    ''' is none. On an exception the Boolean False is converted, so the result is the text "False".
    ''' </summary>
    Private Function fp_parentId(ByVal ppath As String) As String
        Try
            Dim pId As String = Session("pid").ToString
            fp_parentId = gf_ExecuteQueryScalar("select document_id from document where file_unc_path='" & ppath.Replace("'", "''") & "' and clc_project_id='" & pId & "';", HttpContext.Current.Session("cnGlobal"))

        Catch ex As Exception
            fp_parentId = False
        End Try
    End Function

    ''' <summary>
    ''' Resets to the first page when the current page lies past the end or when everything fits on
    ''' one page. "/" is floating-point division: with 45 rows and 20 per page the limit is 2.25, so
    ''' page index 3 is reset while 2 is kept. With 15 rows every page index is reset.
    ''' </summary>
    Private Sub fp_handleGridPaging(ByVal totRecords As Integer)
        Try
            Dim recPerPage As Integer = CInt(ddrowsel.SelectedValue)
            If grid.CurrentPageIndex > totRecords / recPerPage Or totRecords <= recPerPage Then
                grid.CurrentPageIndex = 0
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deletes a disk-only file named by the postback argument. The path must lie inside the
    ''' project folder, and the grid is refreshed only when a file was actually deleted.
    ''' </summary>
    Private Sub fp_deleteRedDocs(ByVal docpath As String)
        Try
            If docpath = "" Then
                Exit Sub
            End If

            If Not fp_IsInProjectFolder(docpath) Then
                Exit Sub
            End If

            Dim fdoc As IO.FileInfo = New IO.FileInfo(docpath)
            If fdoc.Exists Then
                fdoc.Delete()

                If Not tvDocuments.SelectedNode Is Nothing Then
                    If tvDocuments.Nodes(0).Selected Then
                        If chkUseFilter.Checked Then
                            ff_HandleFilters()
                        Else
                            fp_FillGrid()
                        End If

                    Else
                        tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                    End If

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' True when filePath resolves inside the project storage folder. Both paths are made absolute,
    ''' so ".." segments are resolved. The base gets exactly one trailing "\", so a sibling such as
    ''' "C:\root\P1x\a.doc" does not match the base "C:\root\P1". The comparison ignores case.
    ''' </summary>
    Private Function fp_IsInProjectFolder(ByVal filePath As String) As Boolean
        Dim basePath As String = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)
        If String.IsNullOrEmpty(basePath) Then
            Return False
        End If
        Dim baseFull As String = Path.GetFullPath(basePath.Replace("/", "\")).Replace("/", "\").TrimEnd("\"c) & "\"
        Dim fileFull As String = Path.GetFullPath(filePath.Replace("/", "\")).Replace("/", "\")
        Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Wider check used for downloads and moves. The path passes if it is inside the project
    ''' folder, is the exact path of a record in dtDocumentIds, or is a path that gf_GetIdFromPath
    ''' finds for this project.
    ''' </summary>
    Private Function fp_IsProjectOrSavedPath(ByVal filePath As String) As Boolean
        If fp_IsInProjectFolder(filePath) Then
            Return True
        End If
        Return (dtDocumentIds IsNot Nothing AndAlso dtDocumentIds.Select("file_unc_path = '" & filePath.Replace("'", "''") & "'").Length > 0) OrElse Document.gf_GetIdFromPath(filePath, CStr(Session("pid"))) <> ""
    End Function
    ''' <summary>
    ''' Restores the stored sort, then registers a startup script that passes the grid name and the
    ''' total to the client.
    ''' </summary>
    Private Sub fp_setGridtotalRecords(ByVal totalrec As Single)
        Try
            fp_getGridSortOrder()
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('grid', " & totalrec & ", 15)", True)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads the user's "columnIndex|headerClass|OrderBy" setting and applies it; with no setting
    ''' the order is document_date ASC. The next grid query uses this ORDER BY text.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim lsSortOrder As String

        Try
            Dim retValue As String = ""
            lsSortOrder = gf_GetSettings(retValue, "ProjectDocumentListSortOrder" + "|" + Session("gs_user_Id"), "", "String")
            If lsSortOrder = "" Then
                Me.ViewState("OrderBy") = "document_date ASC"
            Else
                Me.ViewState("OrderBy") = lsSortOrder.Split("|")(2)
                Dim hdrColInd As Integer = CInt(lsSortOrder.Split("|")(0))
                grid.Columns(hdrColInd).HeaderStyle.CssClass = lsSortOrder.Split("|")(1)

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' These three handlers keep the filter inputs in session so Page_Load can restore them on the
    ''' next visit.
    ''' </summary>
    Private Sub txtTitle_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.TextChanged
        Session("Doc_txtTitle") = txtTitle.Text
    End Sub

    Private Sub ddlOperator_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlOperator.SelectedIndexChanged
        Session("Doc_ddlOperator") = ddlOperator.SelectedValue
    End Sub

    Private Sub txtContains_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtContains.TextChanged
        Session("Doc_txtContains") = txtContains.Text
    End Sub

    ''' <summary>
    ''' Deletes the document, document_project and document_contact records of each row on the
    ''' current grid page whose file no longer exists. The grid is then refreshed in the current
    ''' mode.
    ''' </summary>
    Private Sub fp_DeleteOrphanDocuments()
        Dim ls_DocId As String
        Dim clObjDocument As New Document
        Dim clObjDocproj As New document_project
        Dim clObjDoccontact As New document_contact

        For Each dr As DataGridItem In grid.Items
            If Not IO.File.Exists(CType(dr.Cells(1).Text, String)) Then
                ls_DocId = dr.Cells(0).Text
                clObjDocument.Delete_document(Guid.Parse(ls_DocId))
                clObjDocproj.Delete_document_project(Guid.Parse(ls_DocId), ls_DocId)
                clObjDoccontact.Delete_document_contact(Guid.Parse(ls_DocId), ls_DocId)
            End If
        Next
        If Not tvDocuments.SelectedNode Is Nothing Then
            If tvDocuments.Nodes(0).Selected Then
                If chkUseFilter.Checked Then
                    ff_HandleFilters()
                Else
                    fp_FillGrid()
                End If

            Else
                tvDocuments_SelectedNodeChanged(Nothing, Nothing)
            End If
        End If


    End Sub

End Class

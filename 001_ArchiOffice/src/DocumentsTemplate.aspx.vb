#Region "REFERENCES"

Imports System.Data
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.DataGrid
Imports System.Collections.Generic

#End Region

Partial Public Class DocumentsTemplate

    Inherits System.Web.UI.Page

#Region "PAGE LOAD"

    ''' <summary>
    ''' Paths that already have a row, read from both the document and pref_document_template tables
    ''' with '/' turned into '\'. The field is not kept between requests, so Page_Load refills it on
    ''' every request before the tree is built. The tree fill and the bulk import compare disk paths
    ''' against it through CheckNodeIsSaved.
    ''' </summary>
    Private dtUNCPath As New DataTable
    ''' <summary>
    ''' Checks the session, publishes two hidden fields and refreshes the saved-path cache. On a
    ''' first visit it builds the tree and the type dropdown. On a postback it sends the two custom
    ''' event sources to their handlers. Any exception after the session check is swallowed, so the
    ''' page still renders and the page-view record is still saved on a first visit.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        'check for valid session
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request here, so none of the tree or database work below runs
            ' for an expired session.
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' This must run before any tree building, because FillChildNodes and
            ' fill_SubChildNodes colour nodes by looking each path up in dtUNCPath.
            fp_GetFileUNCPaths()
            If Not Page.IsPostBack Then

                ' The client id is joined into the SQL text as is, so the query finds a row only
                ' if the session value matches ol_client_id exactly.
                Dim lsSql As String = "SELECT doc_storage_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac " _
                                            & "FROM [preferences] WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
                Dim dtPrefs As DataTable = gf_GetDataTable2(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSql)
                If Not dtPrefs Is Nothing AndAlso dtPrefs.Rows.Count > 0 Then
                    Me.ViewState("StoragePathWin") = dtPrefs.Rows(0)("doc_storage_path_win").ToString.Replace("/", "\")
                Else
                    Me.ViewState("StoragePathWin") = ""
                End If
                ' The storage root used from here on is whatever Document.DocumentPath returns,
                ' and fp_PopulateRootLevel builds the tree from it. When that folder does not
                ' exist, no tree is built.
                Me.ViewState("StoragePathWin") = Document.DocumentPath("", 1)
                ' When this flag is True, the tree fill shows in green the folders and files that
                ' have no saved row.
                Me.ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)
                ' The tree is built before the dropdown is filled. fp_PopulateRootLevel ends by
                ' calling the selection handler, which sets ddCreate.SelectedValue; the binding in
                ' fp_fillDropdowns then brings in the list items.
                fp_PopulateRootLevel()
                fp_fillDropdowns()
            Else
                ' Script-raised postbacks name their source in the posted event target field.
                ' 'fp_AddNewRootFolder' carries the new folder name as its event argument.
                If Request.Form(postEventSourceID).Equals("fp_AddNewRootFolder") Then
                    fp_AddNewRootFolder(Request.Form(postEventArgumentID))
                End If

                ' Both upload sources are handled here: 'AttachFile' replaces the file behind the
                ' selected file node, and 'Attach_Document' adds a new file under the selected
                ' folder.
                If Request.Form(postEventSourceID).Trim = "Attach_Document" Or Request.Form(postEventSourceID).Trim = "AttachFile" Then
                    If Request.Form(postEventSourceID).Trim = "AttachFile" Then
                        fpAttachFile()
                    Else
                        fp_SelectFile()
                    End If
                End If
            End If
            fp_checkTreehasNode()
        Catch ex As Exception

        End Try
        ' This sits outside the Try, so the page view is recorded on a first visit even if loading
        ' the tree failed.
        If Not IsPostBack Then
            'Save state of User page count
            AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Template:DocumentsTemplate", "")
        End If

    End Sub

#End Region

#Region "TREEVIEW EVENT PROCEDURES"

    ''' <summary>
    ''' Loads the details panel for the selected node. The node value is split on '^' into kind,
    ''' extension, full path, name, creation time and size. A template row is looked up by the full
    ''' path. If one is found, its fields fill the folder, file or invoice panel. If none is found,
    ''' the panel is filled from the node value itself and the missing-record label is shown. Other
    ''' code calls this with sender Nothing or "dummy" to refresh the panel after changing the
    ''' selection.
    ''' </summary>
    Private Sub tvTemplate_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tvTemplate.SelectedNodeChanged
        Dim strFolder As String
        Dim lsPath As String

        Try
            If tvTemplate.SelectedNode Is Nothing Then Exit Sub
            fp_ClearControls()
            ' The tree's root node has this text. It cannot be edited, so every panel is disabled.
            If tvTemplate.SelectedNode.Text = "ArchiOffice Templates".Replace("ArchiOffice", gs_ProductMode) Then
                pnlTopControls.Enabled = False
                pnlInvoices.Enabled = False
                pnlDelete.Enabled = False
                pnlSeq.Enabled = False
                pnlInvoicesLower.Enabled = False
                lnkDelete.Visible = False
                pnlTopControls.Style.Add("display", "block")

            Else
                pnlTopControls.Enabled = True
                pnlInvoices.Enabled = True
                pnlDelete.Enabled = True
                pnlSeq.Enabled = True
                pnlInvoicesLower.Enabled = True
                lnkDelete.Visible = True
            End If
            cmdAddChild.Enabled = True
            ' Index 2 of the '^'-separated value is the full disk path. For example, the value
            ' "file^.docx^C:\T\Letters\a.docx^a.docx^…^1234" gives "C:\T\Letters\a.docx".
            lsPath = _
            tvTemplate.SelectedNode.Value.Split("^"c)(2)
            strFolder = lsPath
            ' Single quotes are doubled before the path goes into the SQL text. Both sides of the
            ' comparison then have '/' turned into '\', so a stored path written with either
            ' separator still matches.
            strFolder = strFolder.Replace("'", "''")
            lblMissingDoc.Visible = False

            Dim dtFiles As DataTable
            Dim dr As DataRow
            Dim lsSQL As String = "SELECT pref_document_template.*, pref_document_type.ext_type,pref_document_type.clc_image_scaled " & _
                    "FROM pref_document_template LEFT JOIN pref_document_type ON "
            lsSQL = lsSQL & "pref_document_template.pref_document_type_id = pref_document_type.pref_document_type_id WHERE "
            lsSQL = lsSQL & "Replace([file_unc_path],'/','\') = '" & strFolder.Replace("/", "\") & "';"
            dtFiles = gf_GetDataTable2(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSQL)
            If Not dtFiles Is Nothing AndAlso dtFiles.Rows.Count > 0 Then
                dr = dtFiles.Rows(0)

                hdnPrefDocID.Value = dtFiles.Rows(0)("pref_document_template_id").ToString
                ' An empty parent_id is stored as the marker TOP_PARENT, so the hidden field is
                ' never left blank for a row that exists.
                If dtFiles.Rows(0)("parent_id").ToString() = String.Empty Then
                    hdnParentID.Value = "TOP_PARENT"
                Else
                    hdnParentID.Value = dtFiles.Rows(0)("parent_id").ToString()
                End If
                ' Only callers that pass Nothing as the sender, fp_PopulateRootLevel and
                ' fp_AddNewRootFolder, record the row as the main parent. A tree click or a
                ' "dummy" refresh leaves hdnMainParentID alone.
                If sender Is Nothing Then
                    hdnMainParentID.Value = dtFiles.Rows(0)("pref_document_template_id").ToString()
                End If

                ' Appending "" turns a DBNull into an empty string, so a null is_invoice counts as
                ' not an invoice.
                If (dr("is_invoice") & "") = "1" Then
                    fp_HideShowControls(3)
                    txtTitle3.Text = (dr("file_title") & "")
                    txtInvDescription.Text = (dr("file_description") & "")

                    ' The lower invoice panel, with the grid of attached report files, is shown
                    ' only when the row has a report-file join id.
                    If dr("invoice_report_file_join_id").ToString() <> "" Then
                        pnlInvoicesLower.Style.Add("display", "block")
                    Else
                        pnlInvoicesLower.Style.Add("display", "none")
                    End If
                    ' Each flag counts only when it is not DBNull and not zero. Rows flagged as
                    ' system rows hide the grid's edit column (index 4) and make the add-invoice
                    ' image show an alert instead of posting back.
                    If CBool(dr("is_system_folder") IsNot DBNull.Value AndAlso dr("is_system_folder") <> 0) Or CBool(dr("is_system_file") IsNot DBNull.Value AndAlso dr("is_system_file") <> 0) Then
                        gridInvoices.Columns(4).Visible = False
                        imgAddInvoice.Attributes.Add("OnClick", "alert('You cannot change system files.\nYou can only manage your own template files.'); return false;")
                    Else
                        gridInvoices.Columns(4).Visible = True
                        imgAddInvoice.Attributes.Remove("OnClick")
                    End If
                Else
                    txtTitle.Text = dr("file_title") & ""
                    txtTitle2.Text = dr("file_title") & ""
                    txtTemplate.Text = dr("ext_type").ToString
                    txtTemplate2.Text = dr("ext_type").ToString
                    ImgType.ImageUrl = dr("clc_image_scaled").ToString
                    ' Size is read from disk only for rows whose type text is neither "Folder" nor
                    ' empty. If the file is missing, the exception goes to the outer catch and the
                    ' rest of the panel stays unfilled.
                    Dim fInfo As FileInfo = New FileInfo(dr("file_unc_path").ToString())
                    If txtTemplate.Text <> "Folder" AndAlso txtTemplate.Text <> "" Then
                        txtSize.Text = fInfo.Length
                    Else
                        txtSize.Text = ""
                    End If
                    chkAddToNewProjects.Checked = IIf(IsDBNull(dr("add_to_projects")), 0, dr("add_to_projects"))

                    ' A row whose type equals the session's folder type id is shown in the folder
                    ' panel (mode 1). Every other type gets the file details panel (mode 2).
                    If dr("pref_document_type_id").ToString() <> Session("constant_DocumentTypeFolder").ToString Then
                        fp_HideShowControls(2)
                        txtFileName.Text = dr("file_name") & ""
                        txtDescription.Text = dr("file_description") & ""
                        ' A null type selects the Guid.Empty entry, which fp_fillDropdowns puts at
                        ' the top of the list as the blank choice.
                        ddCreate.SelectedValue = IIf(IsDBNull(dr("pref_document_type_id")), System.Guid.Empty.ToString, dr("pref_document_type_id").ToString)
                        chkShowInQuickDoc.Checked = IIf(IsDBNull(dr("is_quick_doc")), 0, dr("is_quick_doc"))
                        chkRequiresContactData.Checked = IIf(IsDBNull(dr("requires_contact_data")), 0, dr("requires_contact_data"))
                        chkRequiresProjectData.Checked = IIf(IsDBNull(dr("requires_project_data")), 0, dr("requires_project_data"))
                        chkUseSequenceNumber.Checked = IIf(IsDBNull(dr("is_sequenced")), 0, dr("is_sequenced"))
                        chkRestrictUsers.Checked = IIf(IsDBNull(dr("restrict_users")), 0, dr("restrict_users"))
                        chkUniqueForProject.Checked = IIf(IsDBNull(dr("unique_for_project")), 0, dr("unique_for_project"))
                        chkRTFFieldSubstitution.Checked = IIf(IsDBNull(dr("macro_created_file")), 0, dr("macro_created_file"))
                        txtSequence.Text = dr("sequence_number") & ""

                        ' The Mac path is shown only when a Mac storage root is in ViewState and
                        ' the row has a Mac path. It is built as the root, then "/Templates/",
                        ' then the file name.
                        If Me.ViewState("StoragePathMac") <> "" And (dr("file_path_mac") & "") <> "" Then
                            txtFilePathMac.Text = Me.ViewState("StoragePathMac").ToString & "/Templates/" & dr("file_name") & ""
                        End If
                        If Me.ViewState("StoragePathWin") <> "" And (dr("file_title") & "") <> "" Then
                            txtFilePathPC.Text = dr("file_unc_path").ToString()
                        End If
                        ' Reading the modify date has its own catch, so a missing file clears the
                        ' date, shows size "0" and still lets the sequence panel and delete
                        ' buttons below be set.
                        Try
                            If txtFilePathPC.Text.Trim <> "" Then
                                Dim objFileInfo As New FileInfo(txtFilePathPC.Text)
                                txtModifyDate.Text = FormatDateTime(objFileInfo.LastWriteTime, DateFormat.GeneralDate)
                            End If
                        Catch ex As Exception
                            txtModifyDate.Text = ""
                            txtSize.Text = "0"
                        End Try
                        ' The sequence number box is shown only when sequencing is on for this
                        ' template.
                        If chkUseSequenceNumber.Checked Then
                            pnlSeq.Style.Add("display", "block")
                        Else
                            pnlSeq.Style.Add("display", "none")
                        End If
                    Else
                        fp_HideShowControls(1)
                    End If

                End If
                ' System folders and files cannot be deleted from this page, so both delete
                ' controls are hidden for them.
                If CBool(dr("is_system_folder") IsNot DBNull.Value AndAlso dr("is_system_folder") <> 0) Or CBool(dr("is_system_file") IsNot DBNull.Value AndAlso dr("is_system_file") <> 0) Then
                    cmdDelete.Visible = False
                    lnkDelete.Visible = False
                Else
                    cmdDelete.Visible = True
                    lnkDelete.Visible = True
                End If
            Else
                ' With no saved row, the parent id comes from the tree. A top node gives "None",
                ' which ff_New treats as having no parent; otherwise the parent folder's path is
                ' looked up.
                If tvTemplate.SelectedNode.Parent Is Nothing Then
                    hdnParentID.Value = "None"
                Else
                    Dim lsParent As String = _
                                        tvTemplate.SelectedNode.Parent.Value.Split("^"c)(2)
                    hdnParentID.Value = pref_document_template.gf_GetIdFromPath(lsParent.Replace("/", "\"))
                End If
                Dim strArray As String() = _
                tvTemplate.SelectedNode.Value.Split("^"c)
                ' The missing-record label tells the user this disk item has no template row yet.
                ' hdnPrefDocID is cleared so that saving inserts a new row instead of updating
                ' one.
                lblMissingDoc.Visible = True
                hdnPrefDocID.Value = ""
                If strArray.Length > 0 Then
                    If strArray(0) = "file" Then
                        pnlSeq.Style.Add("display", "none")
                        fp_HideShowControls(2)
                        txtTitle2.Text = strArray(3)
                        txtFileName.Text = strArray(3)
                        txtTemplate2.Text = strArray(0)
                        ' Index 4 holds the creation time. It is shown as a short date only when
                        ' it parses as a date; otherwise the field is left blank.
                        txtModifyDate.Text = If(IsDate(strArray(4)), CDate(strArray(4)).ToShortDateString(), "")
                        txtSize.Text = strArray(5)
                        txtFilePathMac.Text = strArray(2)

                        ' The type is looked up by the extension without its dot. For example,
                        ' "a.docx" gives ".docx", which splits on '.' into "", "docx", so "docx"
                        ' is looked up. A name with no extension makes index 1 fail, and the outer
                        ' catch ends the refresh.
                        Dim strTypeId As String = pref_document_type.gf_GetDocType(System.IO.Path.GetExtension(txtFileName.Text).Split(".")(1), False).ToString
                        If strTypeId <> "" Then
                            ddCreate.SelectedValue = strTypeId
                            lsSQL = "SELECT  clc_image_scaled from pref_document_type where pref_document_type_id='" & ddCreate.SelectedValue.ToString & "';"
                            ImgType.ImageUrl = gf_ExecuteQueryScalar(lsSQL, CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
                        Else
                            ImgType.ImageUrl = Nothing
                        End If

                    Else
                        ' Any other node kind is shown in the folder panel, filled from its name
                        ' (index 3) and kind (index 0), with "add to new projects" cleared.
                        fp_HideShowControls(1)
                        txtTitle.Text = strArray(3)
                        txtTemplate.Text = strArray(0)
                        chkAddToNewProjects.Checked = False
                    End If
                End If
            End If
            dtFiles.Dispose()
            dr = Nothing

        Catch ex As Exception
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Calls fp_PopulateSubLevel with the expanding node and its value. Apart from this, the tree
    ''' is built in full by fp_PopulateRootLevel.
    ''' </summary>
    Private Sub tvTemplate_TreeNodePopulate(sender As Object, e As TreeNodeEventArgs) Handles tvTemplate.TreeNodePopulate
        Call fp_PopulateSubLevel(e.Node.Value, e.Node)
    End Sub

    ''' <summary>
    ''' Writes "false" to the hidden flag when the tree has no nodes, so client script can tell
    ''' whether a tree was built. Any node at all gives "true".
    ''' </summary>
    Private Sub fp_checkTreehasNode()
        Try
            If tvTemplate.Nodes.Count > 0 Then
                If tvTemplate.Nodes(0).ChildNodes.Count >= 0 Then
                    hdnhasNode.Value = "true"
                Else
                    hdnhasNode.Value = "false"
                End If
            Else
                hdnhasNode.Value = "false"
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "COMMAND BUTTON PROCEDURES"

    ''' <summary>
    ''' Saves the panel for the selected node. If the node has no template row (hdnPrefDocID is
    ''' empty), ff_New inserts one. Otherwise the visible panel decides which fields are copied into
    ''' an update of the existing row. The tree is then rebuilt from disk and its saved expand state
    ''' is restored.
    ''' </summary>
    Private Sub cmdSaveAs_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSaveAs.Click
        Dim lsValuePath As String = Nothing, lblIsParent As Boolean
        Try
            If tvTemplate.SelectedNode Is Nothing Then Exit Sub
            Dim tvsPrev As New TreeViewState
            ' The expand and collapse state is saved under the page's type name, so it can be put
            ' back after the tree is cleared and rebuilt below.
            tvsPrev.SaveTreeView(tvTemplate, Me.GetType.ToString)
            Dim lsPath As String() = tvTemplate.SelectedNode.Value.Split("^"c)
            If hdnPrefDocID.Value = String.Empty Then
                Dim DocTypetId As String
                ' A folder node takes the folder type. A file node takes the type of its
                ' extension, where index 1 such as ".pdf" becomes "pdf" once the dot is removed.
                If lsPath(0).ToUpper() = "FOLDER" Then
                    DocTypetId = pref_document_type.gf_GetDocType("Folder", True)
                Else
                    DocTypetId = pref_document_type.gf_GetDocType(lsPath(1).Replace(".", ""), False)
                End If
                ff_New(False, lsPath(3), lsPath(2), DocTypetId)
            Else
                lsValuePath = tvTemplate.SelectedNode.ValuePath
                lblIsParent = tvTemplate.SelectedNode.Depth = 0
                Dim lsValue As String = tvTemplate.SelectedValue
                Dim doTemplate As New pref_document_template
                ' Select Case True takes the first visible panel: folder, then file details, then
                ' invoice. fp_HideShowControls makes exactly one of them visible.
                Select Case True
                    Case pnlTopControls.Style("display") = "block"
                        'base/root/parentfolder
                        doTemplate.file_title = txtTitle.Text
                        ' CInt(True) is -1 in VB, so multiplying by -1 stores 1 for checked and 0
                        ' for unchecked. The other checkbox fields below use the same conversion.
                        doTemplate.add_to_projects = CInt(chkAddToNewProjects.Checked) * -1
                        doTemplate.is_invoice = 0
                        doTemplate.is_system_folder = 0

                        doTemplate.file_unc_path = tvTemplate.SelectedNode.Value.Split("^"c)(2)
                        doTemplate.file_name = ""
                    Case divDetails.Style("display") = "block"
                        doTemplate.file_title = txtTitle2.Text
                        doTemplate.file_description = txtDescription.Text
                        ' When no type is chosen in the dropdown, the file type is taken from the
                        ' part after the first '.' in the file name. Then only clc_file_type_id is
                        ' set.
                        If ddCreate.SelectedValue IsNot Nothing AndAlso ddCreate.SelectedValue.ToString <> "" Then
                            doTemplate.clc_file_type_id = System.Guid.Parse(ddCreate.SelectedItem.Value)
                            doTemplate.pref_document_type_id = System.Guid.Parse(ddCreate.SelectedValue)
                        Else
                            Dim strTypeId As String = ""
                            If txtFileName.Text.Contains(".") Then
                                strTypeId = pref_document_type.gf_GetDocType(txtFileName.Text.Split(".")(1), False)
                                doTemplate.clc_file_type_id = System.Guid.Parse(strTypeId)
                            End If
                        End If
                        doTemplate.is_quick_doc = CInt(chkShowInQuickDoc.Checked) * -1
                        doTemplate.requires_contact_data = CInt(chkRequiresContactData.Checked) * -1
                        doTemplate.requires_project_data = CInt(chkRequiresProjectData.Checked) * -1
                        doTemplate.is_sequenced = CInt(chkUseSequenceNumber.Checked) * -1
                        doTemplate.restrict_users = CInt(chkRestrictUsers.Checked) * -1
                        doTemplate.unique_for_project = CInt(chkUniqueForProject.Checked) * -1
                        doTemplate.macro_created_file = CInt(chkRTFFieldSubstitution.Checked) * -1

                        doTemplate.file_unc_path = tvTemplate.SelectedNode.Value.Split("^"c)(2)
                        ' A sequence number is stored only when sequencing is checked and the box
                        ' is not empty. CInt throws on text that is not a number, and the catch
                        ' then skips the update.
                        If chkUseSequenceNumber.Checked And txtSequence.Text <> "" Then
                            doTemplate.sequence_number = CInt(txtSequence.Text)
                        End If
                        doTemplate.is_invoice = 0
                        doTemplate.is_system_folder = 0

                    Case pnlInvoices.Style("display") = "block"
                        'base/root/invkey
                        doTemplate.file_title = txtTitle3.Text
                        doTemplate.file_description = txtInvDescription.Text
                        doTemplate.is_invoice = 1
                        doTemplate.is_system_folder = 0
                        doTemplate.file_unc_path = tvTemplate.SelectedNode.Value.Split("^"c)(2)
                End Select
                doTemplate.Update_pref_document_template(System.Guid.Parse(hdnPrefDocID.Value))
            End If
            ' The tree is rebuilt from disk so that node text, colours and values show what was
            ' just saved, and then the saved expand state is put back.
            tvTemplate.Nodes.Clear()
            fp_PopulateRootLevel()
            tvsPrev.RestoreTreeView(tvTemplate, Me.GetType.ToString)
            fp_SelectNode(lsValuePath, lblIsParent)

            ' The success message is registered only when nothing above threw. Any failure goes to
            ' the empty catch and no message is shown.
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs the same save as the image button, then reselects the node that was selected before. It
    ''' also registers a script that gives the node in hdnSelnode its selected style on the client.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        Dim nodex As TreeNode = Nothing
        Try
            'to auto read value and save
            Dim tvsPrev As New TreeViewState
            ' The node is kept before the save because the save clears and rebuilds the tree.
            If Not tvTemplate.SelectedNode Is Nothing Then nodex = tvTemplate.SelectedNode
            cmdSaveAs_Click(Nothing, Nothing)
            If Not tvTemplate.SelectedNode Is Nothing Then nodex.Selected = True
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SelNode", "ApplyCssSelectNode('" & hdnSelnode.Value & "');", True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the client-side click behaviour just before render. With a selection, delete opens the
    ''' confirm panel and save posts back. With none, all four buttons show an alert and cancel the
    ''' postback.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try
            If Not tvTemplate.SelectedNode Is Nothing Then
                cmdSaveAs.Attributes.Remove("OnClick")
                lnkSave.Attributes.Remove("OnClick")
                cmdDelete.Attributes.Add("OnClick", " javascript: document.getElementById('pnlDelete').style.display='block'; return false;")
                lnkDelete.Attributes.Add("OnClick", " javascript: document.getElementById('pnlDelete').style.display='block'; return false;")
                ' The confirm panel's wording follows the current mode: folder text in folder
                ' mode, file text for file details or invoices.
                If pnlTopControls.Style("display") = "block" Then
                    lblFolderDelete.Style.Add("display", "block")
                    lblFileDelete.Style.Add("display", "none")
                ElseIf divDetails.Style("display") = "block" Then
                    lblFolderDelete.Style.Add("display", "none")
                    lblFileDelete.Style.Add("display", "block")
                Else
                    lblFileDelete.Style.Add("display", "block")
                    lblFolderDelete.Style.Add("display", "none")
                End If
            Else
                cmdDelete.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
                lnkDelete.Attributes.Add("OnClick", "alert('Select a record first'); return false;")

                cmdSaveAs.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
                lnkSave.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
            End If
        Catch ex As Exception
        Finally

        End Try

    End Sub
#End Region

#Region "DELETE CODE"
    ''' <summary>
    ''' Removes only the template rows for the selection and leaves the disk untouched.
    ''' </summary>
    Private Sub btnLink_Click(sender As Object, e As EventArgs) Handles btnLink.Click
        ff_Delete()
    End Sub
    ''' <summary>
    ''' Removes the template rows and also deletes the file, or the folder with everything in it,
    ''' from disk.
    ''' </summary>
    Private Sub btnFileLink_Click(sender As Object, e As EventArgs) Handles btnFileLink.Click
        ff_Delete(False)
    End Sub
    ''' <summary>
    ''' Deletes the selected node's template row, the rows of its direct children and, for invoice
    ''' templates, the linked report files and join row. When pIsLinkOnly is False, the disk item is
    ''' deleted as well. The tree is then rebuilt. Only direct children are looked up, so rows for
    ''' deeper descendants stay in the table.
    ''' </summary>
    Private Function ff_Delete(Optional pIsLinkOnly As Boolean = True) As Boolean
        Try
            Dim tvPrev As New TreeViewState
            If hdnPrefDocID.Value <> String.Empty Then
                Dim lsReportFileJoinId As String = ""
                ' The join id is read before the template row is deleted, because after that there
                ' is no row left to read it from.
                If pnlInvoices.Style("display") = "block" Then
                    'It is an invoice template with possibly a file linked to it.
                    lsReportFileJoinId = "SELECT invoice_report_file_join_id FROM pref_document_template WHERE " _
                                    & "pref_document_template_id = '" & hdnPrefDocID.Value.Replace("'", "''") & "';"
                    lsReportFileJoinId = gf_ExecuteQueryScalar(lsReportFileJoinId, CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
                End If
                Dim pref_doc_template As New pref_document_template
                If tvTemplate.SelectedNode.ChildNodes.Count > 0 Then
                    Dim node As TreeNode
                    For Each node In tvTemplate.SelectedNode.ChildNodes
                        Dim Id As String = Nothing
                        ' Each child's row is found by its disk path (index 2 of its value).
                        ' Children with no row give an empty id and are skipped.
                        Id = pref_document_template.gf_GetIdFromPath(node.Value.Split("^"c)(2))
                        If Id <> "" Then
                            pref_doc_template.Delete_pref_document_template(System.Guid.Parse(Id))
                        End If
                    Next node
                End If
                pref_doc_template.Delete_pref_document_template(System.Guid.Parse(hdnPrefDocID.Value))
                ' Report files are removed before the join row they point to.
                If lsReportFileJoinId <> "" Then
                    Dim report_file As New report_file

                    report_file.Delete_report_file_by_report_file_join_id(System.Guid.Parse(lsReportFileJoinId))
                    Dim reportJoin As New report_file_join
                    reportJoin.Delete_report_file_join(System.Guid.Parse(lsReportFileJoinId))
                End If
            End If

            Dim objNode As TreeNode = tvTemplate.SelectedNode
            If Not pIsLinkOnly Then
                ' A file node is deleted as a file if it exists. Otherwise, a directory at that
                ' path is deleted together with all its contents.
                If objNode.Value.Split("^"c)(0) = "file" And File.Exists(objNode.Value.Split("^"c)(2)) Then
                    File.Delete(objNode.Value.Split("^"c)(2))
                ElseIf Directory.Exists(objNode.Value.Split("^"c)(2)) Then
                    Directory.Delete(objNode.Value.Split("^"c)(2), True)
                End If
            End If
            fp_ClearControls()
            tvTemplate.Nodes.Clear()
            fp_PopulateRootLevel()
            ' tvPrev was never filled with SaveTreeView in this method, so the restore uses
            ' whatever state was last saved under this page's key.
            tvPrev.RestoreTreeView(tvTemplate, Me.GetType.ToString)

            Return True
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "GRID PROCEDURES"

    ''' <summary>
    ''' Cell 0 holds the report file id to delete. Cell 7 holds its join id, which is used to reload
    ''' the grid with the remaining files.
    ''' </summary>
    Private Sub gridInvoices_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridInvoices.DeleteCommand
        Try
            Dim MyReportFile As New report_file
            MyReportFile.Delete_report_file(System.Guid.Parse(e.Item.Cells(0).Text))
            fp_FillInvoiceGrid(e.Item.Cells(7).Text)
        Catch ex As Exception

        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Rows whose system-file cell (index 6) is "1" get a caller checkbox that shows an alert and
    ''' cancels the click, so their setting cannot be changed.
    ''' </summary>
    Private Sub gridInvoices_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridInvoices.ItemDataBound
        Try
            If (e.Item.ItemType <> ListItemType.Footer Or e.Item.ItemType <> ListItemType.Header) AndAlso e.Item.Cells(6).Text.ToString() = "1" Then
                Dim objIsCaller As CheckBox = _
                    CType(e.Item.FindControl("chkIsCaller"), CheckBox)
                objIsCaller.Attributes.Add("onclick", "javascript:  alert('You cannot change system file settings.'); return false;")
            End If
        Catch ex As Exception
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Inserts a new template row for the selected node. The visible panel decides which fields are
    ''' copied, hdnParentID gives the parent, and lsDoc_Type_ID gives the type. When an invoice
    ''' panel is visible, it also creates a report-file join row and one caller report file named
    ''' after the selected file. On success hdnPrefDocID holds the new id, so a later save updates
    ''' this row instead of inserting another.
    ''' </summary>
    Private Function ff_New(ByVal pFromDialog As Boolean, lsSelectedFileName As String, lsSelectedPath As String, lsDoc_Type_ID As String)
        Try
            Dim doTemplate As New pref_document_template, strPath As String
            Dim invoiceJoinId As System.Guid
            ' A new join id is made only when one of the invoice panels is showing; otherwise it
            ' stays Guid.Empty.
            If pnlInvoices.Style("display") = "block" Or pnlInvoicesLower.Style("display") = "block" Then
                'We are adding a new invoice index record or inserting a file to an existing invoice record.
                invoiceJoinId = System.Guid.NewGuid
            End If
            If pnlTopControls.Style("display") = "block" Or (pnlInvoices.Style("display") = "block" And pnlInvoicesLower.Style("display") = "none") Then
                'base/root/parentfolder
                strPath = tvTemplate.SelectedNode.ValuePath.Split("^"c)(2)
            ElseIf divDetails.Style("display") = "block" Or pnlInvoicesLower.Style("display") = "block" Then
                strPath = tvTemplate.SelectedNode.Parent.ValuePath
            End If
            doTemplate.is_top_level = 0
            Dim node = tvTemplate.SelectedNode
            doTemplate.pref_document_template_id = System.Guid.NewGuid()
            doTemplate.ol_client_id = Session("gs_ol_client")
            doTemplate.sort_order = 0
            doTemplate.created_by_id = System.Guid.Parse(Session("gs_user_id"))
            If pFromDialog Then
                ' The title is the name with its extension removed. For "Letter.docx",
                ' LastIndexOf(".") is 6 and the length is 11, so Substring(6, 5) is ".docx" and
                ' the title is "Letter". Replace removes every occurrence of that text, and a name
                ' without a dot makes Substring throw, which ends the insert in the catch.
                doTemplate.file_title = lsSelectedFileName.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")
                doTemplate.file_name = lsSelectedFileName 'filename
                Dim lsPath As String = lsSelectedPath.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")
                doTemplate.file_path_mac = lsPath     'path
                doTemplate.file_path_pc = lsPath
                doTemplate.file_unc_path = lsSelectedPath 'pathandfilename
            Else
                ' Without the dialog, the name (index 3) and full path (index 2) come from the
                ' selected node, and the same path is stored in the Mac, PC and UNC fields.
                Dim NewArray As String() = tvTemplate.SelectedNode.Value.Split("^"c)
                ' For this fixed type id, the node name is used as the title unchanged; for any
                ' other type the extension is stripped from lsSelectedFileName.
                If lsDoc_Type_ID = "00000016-0000-0000-0000-000000000000" Then
                    doTemplate.file_title = NewArray(3)
                Else
                    doTemplate.file_title = lsSelectedFileName.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")

                End If
                doTemplate.file_name = NewArray(3) 'filename
                doTemplate.file_path_mac = NewArray(2)  'path
                doTemplate.file_path_pc = NewArray(2)
                doTemplate.file_unc_path = NewArray(2) 'pathandfilename
            End If

            ' The panel-specific values below overwrite the title and path set above, so the
            ' visible panel wins.
            Select Case True
                Case pnlTopControls.Style("display") = "block"
                    If lsDoc_Type_ID = "00000016-0000-0000-0000-000000000000" Then
                        doTemplate.file_title = txtTitle.Text
                    Else
                        doTemplate.file_title = lsSelectedFileName.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")

                    End If
                    doTemplate.add_to_projects = CInt(chkAddToNewProjects.Checked) * -1
                    doTemplate.is_invoice = 0
                    doTemplate.is_system_folder = 0
                    doTemplate.file_unc_path = tvTemplate.SelectedNode.Value.Split("^"c)(2)
                    If lsDoc_Type_ID <> String.Empty Then
                        doTemplate.clc_file_type_id = System.Guid.Parse(lsDoc_Type_ID)
                    End If

                ' In file mode, both type fields come from the dropdown if an item is selected. A
                ' type passed in lsDoc_Type_ID later replaces pref_document_type_id.
                Case divDetails.Style("display") = "block"
                    doTemplate.file_title = txtTitle2.Text
                    doTemplate.file_description = txtDescription.Text
                    If Not ddCreate.SelectedItem Is Nothing Then
                        doTemplate.clc_file_type_id = System.Guid.Parse(ddCreate.SelectedItem.Value)
                    End If
                    If Not ddCreate.SelectedItem Is Nothing Then
                        doTemplate.pref_document_type_id = System.Guid.Parse(ddCreate.SelectedItem.Value)
                    End If
                    doTemplate.is_quick_doc = CInt(chkShowInQuickDoc.Checked) * -1
                    doTemplate.requires_contact_data = CInt(chkRequiresContactData.Checked) * -1
                    doTemplate.requires_project_data = CInt(chkRequiresProjectData.Checked) * -1
                    doTemplate.is_sequenced = CInt(chkUseSequenceNumber.Checked) * -1
                    doTemplate.restrict_users = CInt(chkRestrictUsers.Checked) * -1
                    doTemplate.unique_for_project = CInt(chkUniqueForProject.Checked) * -1
                    doTemplate.macro_created_file = CInt(chkRTFFieldSubstitution.Checked) * -1

                    doTemplate.file_unc_path = tvTemplate.SelectedNode.Value.Split("^"c)(2)
                    If chkUseSequenceNumber.Checked And txtSequence.Text <> "" Then
                        doTemplate.sequence_number = CInt(txtSequence.Text)
                    End If
                    doTemplate.is_invoice = 0
                    doTemplate.is_system_folder = 0

                Case pnlInvoices.Style("display") = "block"
                    doTemplate.file_title = txtTitle3.Text
                    doTemplate.file_description = txtDescription.Text
                    doTemplate.is_invoice = 1
                    doTemplate.is_system_folder = 0
                    doTemplate.file_unc_path = tvTemplate.SelectedNode.Value.Split("^"c)(2)


            End Select
            'SELECTION OF PARENT DOC TYPES AND PARENT_IDS
            If hdnParentID.Value <> "" And hdnParentID.Value.ToUpper() <> "NONE" Then
                ' Both an empty value and the "None" marker leave the row without a parent.
                doTemplate.parent_id = System.Guid.Parse(hdnParentID.Value)
            End If
            If lsDoc_Type_ID <> "" Then
                doTemplate.pref_document_type_id = System.Guid.Parse(lsDoc_Type_ID)
            End If
            doTemplate.is_system_file = 0
            doTemplate.create_date = Now()
            doTemplate.modify_date = Now()

            'We are adding a new invoice index record or inserting a file to an existing invoice record.
            If invoiceJoinId <> Nothing AndAlso invoiceJoinId <> Guid.Empty Then
                doTemplate.invoice_report_file_join_id = invoiceJoinId
                doTemplate.is_invoice = 1
            Else
                doTemplate.is_invoice = 0
            End If

            ' The template row is inserted first. Only then is hdnPrefDocID set and the join and
            ' report file rows written, so an insert failure leaves no orphan join rows.
            doTemplate.Insert_pref_document_template()
            lblMissingDoc.Visible = False
            hdnPrefDocID.Value = doTemplate.pref_document_template_id.ToString
            If invoiceJoinId <> Nothing AndAlso invoiceJoinId <> Guid.Empty Then
                Dim reportFileJoin As New report_file_join
                reportFileJoin.report_file_join_id = invoiceJoinId
                reportFileJoin.description = "Invoice template record"
                reportFileJoin.Insert_report_file_join()
                Dim report_file As New report_file
                report_file.report_file_id = System.Guid.NewGuid()
                report_file.name = lsSelectedFileName
                ' The first file of a new invoice join is marked as the caller (1).
                report_file.is_caller = 1
                report_file.report_file_join_id = invoiceJoinId
                report_file.Insert_report_file()

            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Uploads a file into the selected invoice template's folder through fp_SelectFile. It then
    ''' adds a report file row under that template's join id and reloads the invoice grid.
    ''' </summary>
    Private Sub imgAddInvoice_Click(sender As Object, e As ImageClickEventArgs) Handles imgAddInvoice.Click
        Try
            Dim lsFileName As String = fp_SelectFile()
            lsFileName = lsFileName.Replace("/", "\")
            Dim lsChildFileName As String = lsFileName.Substring(lsFileName.LastIndexOf("/") + 1, lsFileName.Length - lsFileName.LastIndexOf("/") - 1)

            Dim lsSQL As String
            ' fp_SelectFile has selected the uploaded file's node, so its parent, the invoice
            ' template, is in hdnParentID.
            lsSQL = "SELECT invoice_report_file_join_id FROM pref_document_template WHERE " _
                    & "pref_document_template_id = '" & hdnParentID.Value.Replace("'", "''") & "';"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
            Dim report_file As New report_file
            report_file.report_file_id = System.Guid.NewGuid
            report_file.name = lsChildFileName
            ' If the template has no join id, the scalar is empty, Guid.Parse throws, and no
            ' report file is added.
            report_file.report_file_join_id = System.Guid.Parse(lsSQL)
            report_file.Insert_report_file()
            fp_FillInvoiceGrid(lsSQL)
        Catch ex As Exception
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Only the caller flag is written back. The checked state becomes 1 or 0 through the
    ''' CInt(True) = -1 conversion.
    ''' </summary>
    Private Sub gridInvoices_UpdateCommand(source As Object, e As DataGridCommandEventArgs) Handles gridInvoices.UpdateCommand
        Try
            'check if the checkbox is checked
            Dim objIsCaller As CheckBox = CType(e.Item.FindControl("chkIsCaller"), CheckBox)
            Dim report_file As New report_file
            report_file.is_caller = CInt(objIsCaller.Checked) * -1
            report_file.Update_report_file(System.Guid.Parse(e.Item.Cells(0).Text))
        Catch ex As Exception

        End Try

    End Sub

#Region "FUNCTIONS PROCEDURES"

    ''' <summary>
    ''' Builds the whole tree from the storage root on disk. The root node is shown as
    ''' "&lt;product&gt; Templates". Under it, every visible folder is added recursively, each
    ''' folder's files follow its sub-folders, and the root's own files come last. It then selects
    ''' the root, unless chkDoc is "D", and refreshes the details panel. If the root folder is
    ''' missing, nothing is added.
    ''' </summary>
    Private Sub fp_PopulateRootLevel(Optional chkDoc As Char = "N"c)
        Try

            Dim lsRootFolder As String = Me.ViewState("StoragePathWin")
            Dim objDiskDir As DirectoryInfo = New DirectoryInfo(lsRootFolder)
            If Not objDiskDir.Exists Then Exit Sub
            Dim objNode As TreeNode = New TreeNode()
            objNode.Text = "ArchiOffice Templates".Replace("ArchiOffice", gs_ProductMode)
            tvTemplate.Nodes.Add(objNode)
            FillChildNodes(lsRootFolder, objNode)
            fill_SubChildNodes(lsRootFolder, objNode)
            ' The root's value uses the same '^' layout as other nodes, with folder kind and the
            ' root path at index 2, but its last field is empty.
            objNode.Value = "folder^" & objDiskDir.Extension & "^" & lsRootFolder & "^" & objDiskDir.Name & "^" & objDiskDir.CreationTime & "^"
            tvTemplate.Nodes(0).Expanded = True
            ' fp_SelectFile passes "D" so that the root is not selected over the node the user was
            ' working with.
            If chkDoc <> "D" Then
                tvTemplate.Nodes(0).Selected = True
            End If
            ' The sender is Nothing, so the refresh also records the selected row's id in
            ' hdnMainParentID.
            tvTemplate_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_PopulateNodes(dt As DataTable, nodes As TreeNodeCollection)
    End Sub

    Private Sub fp_PopulateSubLevel(pParent_id As String, pParentNode As TreeNode)
    End Sub

    ''' <summary>
    ''' Binds the invoice grid to the report files of one join, together with the system flag of the
    ''' template that owns the join. Quotes in the id are doubled before it goes into the SQL text.
    ''' </summary>
    Public Sub fp_FillInvoiceGrid(pinvoice_report_file_join_id As String)
        Try
            Dim lsSQL As String
            lsSQL = "SELECT report_file.*, pref_document_template.is_system_file FROM report_file LEFT JOIN pref_document_template ON report_file.report_file_join_id = pref_document_template.invoice_report_file_join_id WHERE report_file_join_id = '" _
                & pinvoice_report_file_join_id.Replace("'", "''") & "';"


            Dim indexDT As DataTable = gf_GetDataTable2(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSQL)

            gridInvoices.DataSource = indexDT
            gridInvoices.DataBind()
        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Binds the type dropdown to all document types, with the type name as text and the id as
    ''' value. A blank row with Guid.Empty is inserted at index 0, so a type of "none" can be shown
    ''' and selected.
    ''' </summary>
    Private Sub fp_fillDropdowns()
        Try
            Dim dtFileTypes As DataTable, drNewRow As DataRow
            Dim lsSQL As String = "Select [pref_document_type_id], [ext_type] FROM [pref_document_type];"
            dtFileTypes = gf_GetDataTable2(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSQL)
            ddCreate.DataTextField = "ext_type"
            ddCreate.DataValueField = "pref_document_type_id"
            drNewRow = dtFileTypes.NewRow()
            drNewRow(0) = System.Guid.Empty
            drNewRow(1) = ""
            dtFileTypes.Rows.InsertAt(drNewRow, 0)
            ddCreate.DataSource = dtFileTypes
            ddCreate.DataBind()

        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns False for DBNull and for any value CBool cannot convert, and otherwise returns the
    ''' value as a Boolean. For example, 1 gives True, 0 gives False and "abc" gives False through
    ''' the catch.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then Return False
            Return CBool(objParam)
        Catch
            Return False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Inserts a folder row named pFolderName, rebuilds the tree, selects the new node and
    ''' refreshes the panel. When txtHiddenField is "1" the folder is top level with parent
    ''' Guid.Empty. Otherwise the parent is the selected folder, or the selected file's parent
    ''' folder, and root_level_id is the selected node's ancestor just below the tree root.
    ''' </summary>
    Public Sub fp_AddNewRootFolder(ByVal pFolderName As String)
        Try
            Dim lsParentId As String = "", strpath As String = ""
            Dim doTemplate As New pref_document_template
            If txtHiddenField.Text = "1" Then
                lsParentId = System.Guid.Empty.ToString
                doTemplate.is_top_level = 1
            Else
                'to save time we will remove any dependencies to variables at page level.
                If tvTemplate.SelectedNode Is Nothing Then Exit Sub
                ' In folder or invoice-header mode the selection is itself the parent. In file
                ' details or invoice-file mode, its parent folder is.
                If pnlTopControls.Style("display") = "block" Or (pnlInvoices.Style("display") = "block" And pnlInvoicesLower.Style("display") = "none") Then
                    'base/root/parentfolder
                    lsParentId = pref_document_template.gf_GetIdFromPath(tvTemplate.SelectedNode.Value.Split("^"c)(2).Replace("/", "\"))
                    strpath = tvTemplate.SelectedNode.ValuePath
                ElseIf divDetails.Style("display") = "block" Or pnlInvoicesLower.Style("display") = "block" Then
                    lsParentId = pref_document_template.gf_GetIdFromPath(tvTemplate.SelectedNode.Parent.Value.Split("^"c)(2).Replace("/", "\"))
                    strpath = tvTemplate.SelectedNode.Parent.ValuePath
                End If
                doTemplate.is_top_level = 0
                Dim node = tvTemplate.SelectedNode
                ' The loop climbs until the node's parent is the tree root. For root > A > B >
                ' file, it stops at A, so A's row id becomes root_level_id.
                While node.Parent IsNot Nothing AndAlso node.Parent.Parent IsNot Nothing
                    node = node.Parent
                End While
                doTemplate.root_level_id = System.Guid.Parse(pref_document_template.gf_GetIdFromPath(node.Value.Split("^"c)(2).Replace("/", "\")))
            End If


            doTemplate.pref_document_template_id = System.Guid.NewGuid()
            doTemplate.ol_client_id = Session("gs_ol_client")
            doTemplate.created_by_id = System.Guid.Parse(Session("gs_user_id"))
            doTemplate.sort_order = 0
            doTemplate.file_title = pFolderName
            doTemplate.add_to_projects = CInt(chkAddToNewProjects.Checked) * -1
            doTemplate.pref_document_type_id = Session("constant_DocumentTypeFolder")
            doTemplate.parent_id = System.Guid.Parse(lsParentId)
            Dim sSQL As String = "SELECT max(sort_order) FROM pref_document_template WHERE ol_client_id = 1;"
            ' The new folder is placed after the current highest sort order. An empty result,
            ' meaning no rows, gives 1. For example, a maximum of 7 gives 8.
            Dim sortOrder As String = gf_ExecuteQueryScalar(sSQL, CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
            If sortOrder = "" Then
                doTemplate.sort_order = 1
            Else
                doTemplate.sort_order = CInt(sortOrder) + 1
            End If
            doTemplate.is_system_folder = 0

            doTemplate.create_date = Now()
            doTemplate.modify_date = Now()
            doTemplate.Insert_pref_document_template()
            tvTemplate.Nodes.Clear()
            fp_PopulateRootLevel()
            If txtHiddenField.Text = "1" Then
                strpath = doTemplate.pref_document_template_id.ToString
                ' For a top-level folder, the node is found by a value path made of just the new
                ' id.
                tvTemplate.FindNode(strpath).Selected = True
            Else
                strpath = strpath & "/" & doTemplate.pref_document_template_id.ToString
                fp_SelectNode(strpath, False)
            End If

            tvTemplate_SelectedNodeChanged(Nothing, Nothing)

        Catch ex As Exception
        End Try
    End Sub
    Public Sub fp_SelectNode(lsValuePath As String, Optional pIsParent As Boolean = True)
    End Sub

    ''' <summary>
    ''' Clears the details fields and checkboxes so nothing from the previous selection is left
    ''' behind. The image, file name and path boxes are not reset here.
    ''' </summary>
    Public Sub fp_ClearControls()
        txtTitle.Text = ""
        txtTitle2.Text = ""
        txtTitle3.Text = ""
        txtDescription.Text = ""
        txtInvDescription.Text = ""
        ddCreate.SelectedValue = Nothing
        txtModifyDate.Text = ""
        txtSize.Text = ""
        chkShowInQuickDoc.Checked = False
        chkRequiresContactData.Checked = False
        chkRequiresProjectData.Checked = False
        chkRestrictUsers.Checked = False
        chkRTFFieldSubstitution.Checked = False
        chkUniqueForProject.Checked = False
        chkUseSequenceNumber.Checked = False
    End Sub

    ''' <summary>
    ''' Saves the uploaded file into the selected folder and adds a node for it. It selects that
    ''' node, inserts its template row through ff_New and rebuilds the tree, then returns the saved
    ''' path. If the selection is a file or nothing is selected, it returns Nothing without saving
    ''' anything.
    ''' </summary>
    Public Function fp_SelectFile() As String
        Try
            If tvTemplate.SelectedNode Is Nothing Then Exit Function
            Dim tvsPrev As New TreeViewState
            tvsPrev.SaveTreeView(tvTemplate, Me.GetType.ToString)
            Dim lsFileName As String
            If tvTemplate.SelectedNode IsNot Nothing Then
                ' Uploads go only into folders, so a selected file node stops the upload here.
                If tvTemplate.SelectedNode.Value.Split("^"c)(0).ToUpper = "FILE" Then Exit Function
                lsFileName = tvTemplate.SelectedNode.Value.Split("^"c)(2) & "/" _
                    & Path.GetFileName(dlgFileUpload.FileName)
            Else
                lsFileName = Me.ViewState("StoragePathWin") & Path.GetFileName(dlgFileUpload.FileName)
            End If

            ' The separator is '/' when the path is built, and '\' when the file is written to
            ' disk.
            dlgFileUpload.SaveAs(lsFileName.Replace("/", "\"))

            Dim objNode As TreeNode = New TreeNode()
            objNode.Text = dlgFileUpload.FileName
            ' The node is given the same six-field '^' layout as disk-built nodes, with the
            ' current time and a size of 0.
            objNode.Value = "File^^" & lsFileName & "^" & objNode.Text & "^" & Now() & "^0"
            tvTemplate.SelectedNode.ChildNodes.Add(objNode)
            objNode.Selected = True
            ' A non-Nothing sender refreshes the panel for the new node without touching
            ' hdnMainParentID. The panels it shows decide what ff_New writes next.
            tvTemplate_SelectedNodeChanged("dummy", Nothing)

            Dim strTypeId As String = pref_document_type.gf_GetDocType(Path.GetExtension(objNode.Text).Split(".")(1), False)
            ff_New(False, objNode.Text, lsFileName, strTypeId)
            tvTemplate.Nodes.Clear()
            ' "D" keeps the root from being selected while the rebuilt tree's state is restored.
            fp_PopulateRootLevel("D"c)
            tvsPrev.RestoreTreeView(tvTemplate, Me.GetType.ToString)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SelNode", "ApplyCssSelectNode('" & hdnSelnode.Value & "');", True)

            Return lsFileName
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Replaces the file behind the selected file node. Every row whose path equals the old path is
    ''' updated to the new name, path and type of the upload in the same folder, and the upload is
    ''' saved there. The old file is not removed from disk. Any selection other than a file does
    ''' nothing.
    ''' </summary>
    Private Sub fpAttachFile()
        Try
            Dim tvsPrev As New TreeViewState
            tvsPrev.SaveTreeView(tvTemplate, Me.GetType.ToString)
            If tvTemplate.SelectedNode IsNot Nothing Then
                If tvTemplate.SelectedNode.Value.Split("^"c)(0).ToUpper <> "FILE" Then Exit Sub
                Dim lsFileOldName As String = tvTemplate.SelectedNode.Value.Split("^"c)(2)
                Dim lsFileName As String = tvTemplate.SelectedNode.Parent.Value.Split("^"c)(2) & "\" _
                    & Path.GetFileName(dlgFileUpload.FileName)
                Dim objFileInfo As New FileInfo(dlgFileUpload.FileName)
                Dim strTypeId As String = pref_document_type.gf_GetDocType(objFileInfo.Extension.TrimStart("."c), False)
                Dim lsSQL As String
                ' Both type columns get the type id looked up from the upload's extension without
                ' its dot.
                lsSQL = "UPDATE pref_document_template SET file_unc_path='" & lsFileName.Replace("'", "''") & "',file_name='" & dlgFileUpload.FileName.Replace("'", "''") & "' " _
                    & " ,pref_document_type_id='" & strTypeId & "',clc_file_type_id='" & strTypeId & "' " _
                & " where file_unc_path='" & lsFileOldName.Replace("'", "''") & "';"
                Dim nResult As Integer = gf_ExecuteQuery(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSQL)
                ' The database is updated before the file is written, so a failed write leaves
                ' rows pointing at the new path.
                dlgFileUpload.SaveAs(lsFileName)
                tvTemplate.Nodes.Clear()
                fp_PopulateRootLevel()
                tvsPrev.RestoreTreeView(tvTemplate, Me.GetType.ToString)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the stored path on every row that points at the selected file, which leaves the
    ''' template row without a file. The file itself stays on disk, and the tree is rebuilt.
    ''' </summary>
    Private Sub fpClearFile()
        Try
            If tvTemplate.SelectedNode IsNot Nothing Then
                If tvTemplate.SelectedNode.Value.Split("^"c)(0).ToUpper <> "FILE" Then Exit Sub
                Dim lsFileOldName As String = tvTemplate.SelectedNode.Value.Split("^"c)(2)

                Dim strTypeId As String = pref_document_type.gf_GetDocType("Folder", True)
                Dim lsSQL As String
                lsSQL = "UPDATE pref_document_template SET file_unc_path=NULL where file_unc_path='" & lsFileOldName.Replace("'", "''") & "';"
                Dim nResult As Integer = gf_ExecuteQuery(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSQL)
                tvTemplate.Nodes.Clear()
                fp_PopulateRootLevel()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds a node for each visible sub-folder of pPath, recursing so that each folder's
    ''' sub-folders come before its own files. When the colour scheme is on, folders with no saved
    ''' row are shown in green.
    ''' </summary>
    Private Sub FillChildNodes(pPath As String, node As TreeNode)
        Try
            Dim objDiskDir As DirectoryInfo = New DirectoryInfo(pPath)
            Dim objDiskDirChild As DirectoryInfo
            Dim objDiskDirs As DirectoryInfo() = objDiskDir.GetDirectories
            For Each objDiskDirChild In objDiskDirs
                ' Attributes are compared for exact equality, so only folders whose attributes are
                ' exactly Hidden or exactly Hidden plus Directory are skipped. A hidden folder
                ' with any other flag still appears.
                If objDiskDirChild.Attributes <> (FileAttributes.Hidden Or FileAttributes.Directory) And objDiskDirChild.Attributes <> (FileAttributes.Hidden) Then
                    Dim objNodeChild As TreeNode = New TreeNode(objDiskDirChild.Name)
                    If Me.ViewState("ShowDocColorScheme") = True Then
                        If Not CheckNodeIsSaved(objNodeChild, objDiskDirChild.FullName, True, dtUNCPath) Then
                            'Docs not saved to database color green.
                            objNodeChild.Text = "<FONT COLOR='green'>" & objDiskDirChild.Name & "</FONT>"
                        Else
                            objNodeChild.Text = objDiskDirChild.Name
                        End If
                    Else
                        objNodeChild.Text = objDiskDirChild.Name
                    End If
                    ' Folder values have an empty extension field and a size of 0, and the full
                    ' disk path at index 2.
                    objNodeChild.Value = "folder^^" & objDiskDirChild.FullName & "^" & objDiskDirChild.Name & "^" & objDiskDirChild.CreationTime & "^0"

                    node.ChildNodes.Add(objNodeChild)
                    FillChildNodes(pPath & "\" & objDiskDirChild.Name, objNodeChild)
                    fill_SubChildNodes(objDiskDirChild.FullName, objNodeChild)
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a node for each visible file in pPath, carrying its extension, full path, name,
    ''' creation time and length in the '^'-separated value. When the colour scheme is on, files
    ''' with no saved row are shown in green.
    ''' </summary>
    Private Sub fill_SubChildNodes(pPath As String, node As TreeNode)
        Try
            Dim objDiskDir As DirectoryInfo = New DirectoryInfo(pPath)
            If objDiskDir.Exists Then
                Dim objDiskDirChild As FileInfo
                Dim objDiskDirs As System.IO.FileInfo() = objDiskDir.GetFiles
                For Each objDiskDirChild In objDiskDirs
                    ' As with folders, only files whose attributes are exactly Hidden or exactly
                    ' Hidden plus Archive are skipped.
                    If objDiskDirChild.Attributes <> (FileAttributes.Hidden Or FileAttributes.Archive) And objDiskDirChild.Attributes <> (FileAttributes.Hidden) Then
                        Dim objNodeChild As TreeNode = New TreeNode(objDiskDirChild.Name)
                        If Me.ViewState("ShowDocColorScheme") = True Then
                            If Not CheckNodeIsSaved(objNodeChild, objDiskDirChild.FullName, True, dtUNCPath) Then
                                'Docs not saved to database color green.
                                objNodeChild.Text = "<FONT COLOR='green'>" & objDiskDirChild.Name & "</FONT>"
                            Else
                                objNodeChild.Text = objDiskDirChild.Name
                            End If
                        Else
                            objNodeChild.Text = objDiskDirChild.Name
                        End If
                        objNodeChild.Value = "file^" & objDiskDirChild.Extension & "^" & objDiskDirChild.FullName & "^" & objDiskDirChild.Name & "^" & objDiskDirChild.CreationTime & "^" & objDiskDirChild.Length
                        node.ChildNodes.Add(objNodeChild)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets which panel is visible, and that visibility is the mode that save, new, add-folder and
    ''' delete read back. 1 shows the folder panel, 2 the file details and 3 both invoice panels.
    ''' Any other value hides them all.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pType As Short)
        Try
            pnlInvoices.Style.Add("display", "none")
            pnlInvoicesLower.Style.Add("display", "none")
            pnlTopControls.Style.Add("display", "none")
            divDetails.Style.Add("display", "none")
            Select Case pType
                Case 1
                    pnlTopControls.Style.Add("display", "block")
                Case 2
                    divDetails.Style.Add("display", "block")
                Case 3
                    pnlInvoices.Style.Add("display", "block")
                    pnlInvoicesLower.Style.Add("display", "block")
            End Select
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Saves the chosen upload under the application's imgs folder, keeping only its file name.
    ''' With no file chosen, nothing is written.
    ''' </summary>
    Private Sub UploadImage()
        Try

            If dlgFileUpload.FileName <> "" Then
                dlgFileUpload.SaveAs(Server.MapPath("imgs\") & Path.GetFileName(dlgFileUpload.FileName))
            End If


        Catch ex As Exception
        End Try
    End Sub

#End Region

#End Region

    Protected Sub btnUploadDoc_Click(sender As Object, e As EventArgs) Handles btnUploadDoc.Click
        Try
            ' Without a selected folder there is nowhere to save the upload.
            If tvTemplate.SelectedNode Is Nothing Then Exit Sub

            ' saves the file and writes its one template row
            fp_SelectFile()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new folder directly under the storage root and adds its node under the tree root.
    ''' It selects the node and refreshes the panel, creates the folder on disk and inserts its row
    ''' without a parent.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(sender As Object, e As ImageClickEventArgs) Handles cmdAddRoot.Click
        Try
            'Parent is based off of user selection of doc type.

            Dim lsFileExt As String
            ' The name is appended straight to the root, so the root must end in a separator. For
            ' example, "D:\Docs\" plus "New" gives "D:\Docs\New", but "D:\Docs" plus "New" gives
            ' "D:\DocsNew", which fails the check below and stops here.
            Dim lsFileName As String = Me.ViewState("StoragePathWin") & hdnNewFolder.Value
            lsFileName = lsFileName.Replace("/", "\")
            ' A name that climbs out of the root, such as "..\x", resolves outside it and is
            ' refused before anything is created.
            If Not IsWithinFolder(CStr(Me.ViewState("StoragePathWin")), lsFileName) Then Exit Sub
            Dim lsChildFileName As String = lsFileName.Substring(lsFileName.LastIndexOf("/") + 1, lsFileName.Length - lsFileName.LastIndexOf("/") - 1)
            lsFileExt = lsChildFileName.Substring(lsChildFileName.LastIndexOf(".") + 1, lsChildFileName.Length - lsChildFileName.LastIndexOf(".") - 1)
            lsFileExt = pref_document_type.gf_GetDocType(lsFileExt, True)

            Dim objNode As TreeNode = New TreeNode()
            objNode.Text = hdnNewFolder.Value
            objNode.Value = "folder^^" & lsFileName & "^" & objNode.Text & "^" & Now() & "^0"
            tvTemplate.Nodes(0).ChildNodes.Add(objNode)
            objNode.Selected = True
            tvTemplate_SelectedNodeChanged("dummy", Nothing)
            Directory.CreateDirectory(lsFileName)
            ' "None" makes ff_New leave parent_id unset for the new top folder.
            hdnParentID.Value = "None"
            ff_New(False, lsChildFileName, lsFileName, lsFileExt)

        Catch ex As Exception
        End Try
    End Sub

    'Add Child

    Protected Sub cmdAddChild_Click(sender As Object, e As ImageClickEventArgs) Handles cmdAddChild.Click
        ' Creates a new sub-folder under the selected folder, both as a node and on disk. It then
        ' inserts its row with the selected folder's row as parent. The tree root and file nodes
        ' cannot take a child this way.
        Try
            'Parent is based off of user selection of doc type.
            If tvTemplate.SelectedNode Is Nothing Then Exit Sub
            If tvTemplate.Nodes(0).Selected Then Exit Sub
            If tvTemplate.SelectedNode.Value.Split("^"c)(0).ToUpper = "FILE" Then Exit Sub
            Dim lsFileName As String = tvTemplate.SelectedNode.Value.Split("^"c)(2) & "/" & hdnNewFolder.Value
            ' The parent id must be set before the node is added and the panel refreshed, because
            ' ff_New reads hdnParentID.
            hdnParentID.Value = pref_document_template.gf_GetIdFromPath(tvTemplate.SelectedNode.Value.Split("^"c)(2))

            lsFileName = lsFileName.Replace("/", "\")
            ' The new path must resolve inside the selected folder, which refuses names with ".."
            ' or rooted paths.
            If Not IsWithinFolder(tvTemplate.SelectedNode.Value.Split("^"c)(2).Replace("/", "\"), lsFileName) Then Exit Sub
            Dim lsChildFileName As String = lsFileName.Substring(lsFileName.LastIndexOf("/") + 1, lsFileName.Length - lsFileName.LastIndexOf("/") - 1)
            Dim lsDocTypeID As String = lsChildFileName.Substring(lsChildFileName.LastIndexOf(".") + 1, lsChildFileName.Length - lsChildFileName.LastIndexOf(".") - 1)
            lsDocTypeID = pref_document_type.gf_GetDocType(lsDocTypeID, True)
            Dim objNode As TreeNode = New TreeNode()
            objNode.Text = hdnNewFolder.Value
            objNode.Value = "folder^^" & lsFileName & "^" & objNode.Text & "^" & Now() & "^0"
            tvTemplate.SelectedNode.ChildNodes.Add(objNode)
            objNode.Selected = True
            tvTemplate_SelectedNodeChanged("dummy", Nothing)
            Directory.CreateDirectory(lsFileName)
            ff_New(False, lsChildFileName, lsFileName, lsDocTypeID)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub lnkClearFile_Click(sender As Object, e As EventArgs) Handles lnkClearFile.Click
        fpClearFile()
    End Sub

    ''' <summary>
    ''' Returns True only when pPath resolves inside pBase. The base gets one trailing separator, so
    ''' "C:\T" does not match "C:\Templates2\x" but does match "C:\T\x". An empty base means the
    ''' current directory, and the test ignores case.
    ''' </summary>
    Private Function IsWithinFolder(pBase As String, pPath As String) As Boolean
        Dim lsBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(pBase), ".", pBase)).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        Dim lsFull As String = Path.GetFullPath(pPath)
        Return lsFull.StartsWith(lsBase, StringComparison.OrdinalIgnoreCase)
    End Function

#Region "LOAD FROM PHYSICAL DIRECTORY"

    ''' <summary>
    ''' Imports the folders and files under the path returned for the session's "pid" value as
    ''' template rows, skipping any path already saved.
    ''' </summary>
    Protected Sub lnkSaveAllTemplates_Click(sender As Object, e As EventArgs) Handles lnkSaveAllTemplates.Click
        'This adds all folders to the template manager.
        Dim lsDir As String = Document.DocumentPath(Session("pid"), 1)

        fp_GetPhysicalParentFolders(lsDir)
    End Sub
    ''' <summary>
    ''' Walks the top-level folders. Each folder's row is saved before its sub-folders and files, so
    ''' their parent lookup by path can find it. Folders whose names are in the fixed list, and
    ''' their direct files, are marked as system items.
    ''' </summary>
    Private Sub fp_GetPhysicalParentFolders(pPath As String)
        Dim lDirectory As DirectoryInfo = New DirectoryInfo(pPath)
        If Not lDirectory.Exists Then Exit Sub
        Dim objDir As DirectoryInfo, lblIsSystemFolder As Boolean = False
        Dim Dirs As DirectoryInfo() = lDirectory.GetDirectories
        For Each objDir In Dirs
            lblIsSystemFolder = False
            ' This is a substring test on one string, so any name contained in it, whole or in
            ' part, is marked as system.
            If "Labels Envelopes Monarch Invoices General".Contains(objDir.Name) Then lblIsSystemFolder = True
            fp_SaveAllDocuments(objDir.Name, objDir.CreationTime, objDir.FullName.Replace("/", "\"), objDir.Parent.FullName, "Folder", lblIsSystemFolder)
            fp_GetPhysicalSubFolders(objDir.FullName.Replace("/", "\"))
            fp_GetFiles(objDir.FullName.Replace("/", "\"), lblIsSystemFolder)
        Next
    End Sub

    ''' <summary>
    ''' Saves each sub-folder, then its files, then recurses. Every parent row exists before its
    ''' children ask for its id, and nothing below the top level is marked as system.
    ''' </summary>
    Private Sub fp_GetPhysicalSubFolders(pPath As String)
        Dim objDir As DirectoryInfo
        Dim lDirectory As DirectoryInfo = New DirectoryInfo(pPath)
        Dim Dirs As DirectoryInfo() = lDirectory.GetDirectories
        For Each objDir In Dirs
            fp_SaveAllDocuments(objDir.Name, objDir.CreationTime, objDir.FullName.Replace("/", "\"), objDir.Parent.FullName, "Folder")
            fp_GetFiles(objDir.FullName.Replace("/", "\"), False)
            fp_GetPhysicalSubFolders(objDir.FullName.Replace("/", "\"))
        Next
    End Sub
    ''' <summary>
    ''' Saves a row for each file in pPath. Files are marked as system only when the caller says
    ''' their folder is one. A failure while listing stops the rest of this folder's files.
    ''' </summary>
    Private Sub fp_GetFiles(pPath As String, Optional isSystemFile As Boolean = False)
        Try
            Dim lblIsSystemFolder As Boolean = False
            If isSystemFile Then lblIsSystemFolder = True
            Dim objDir As FileInfo
            Dim lDirectory As DirectoryInfo = New DirectoryInfo(pPath)
            Dim Dirs As FileInfo() = lDirectory.GetFiles
            For Each objDir In Dirs
                Dim objNode As TreeNode = New TreeNode(objDir.Name)
                fp_SaveAllDocuments(objDir.Name, objDir.CreationTime, objDir.FullName.Replace("/", "\"), objDir.DirectoryName, "File", lblIsSystemFolder)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inserts one template row for a disk folder or file unless its path is already in dtUNCPath.
    ''' The type comes from "Folder" or the file's extension, and the parent is the row whose path
    ''' equals parentPath, if one exists. dtUNCPath is not refreshed during a run, but each path is
    ''' visited only once.
    ''' </summary>
    Private Sub fp_SaveAllDocuments(docName As String, docDate As Date, fileUncPath As String, parentPath As String, docType As String, Optional isSystemFileFolder As Boolean = False)
        Try
            Dim objNode As New TreeNode(docName)
            Dim savePath As String = fileUncPath
            objNode.Value = docType & "^^" & fileUncPath & "^" & docName & "^" & docDate & "^0"
            lblMissingDoc.Visible = False

            If CheckNodeIsSaved(objNode, fileUncPath, , dtUNCPath) Then
                Exit Sub
            End If
            Dim doTemplate As New pref_document_template()
            doTemplate.pref_document_template_id = System.Guid.NewGuid()
            doTemplate.file_name = docName
            doTemplate.create_date = Date.Now
            doTemplate.modify_date = docDate
            If docType = "File" Then
                ' For files the title drops the extension, as in "Plan.dwg" giving "Plan". A file
                ' name without a dot makes Substring throw, so that file is skipped.
                doTemplate.file_title = docName.Replace(docName.Substring(docName.LastIndexOf("."), docName.Length - docName.LastIndexOf(".")), "")
            Else
                doTemplate.file_title = docName
            End If

            doTemplate.add_to_projects = 1
            ' Imported rows always get client id 1, whatever the session's client is.
            doTemplate.ol_client_id = 1
            'Sort order needs to be set so record is not filtered out When drilling down populating tree nodes.
            doTemplate.created_by_id = System.Guid.Parse(Session("gs_user_id"))
            doTemplate.modified_by_id = System.Guid.Parse(Session("gs_user_id"))
            doTemplate.file_name = docName

            doTemplate.file_unc_path = savePath.Replace("/", "\")
            doTemplate.sort_order = 0
            Dim lsParentId As String
            If docType = "Folder" Then
                If isSystemFileFolder Then
                    doTemplate.is_system_folder = 1
                Else
                    doTemplate.is_system_folder = 0
                End If
                ' Folders are saved as needing both project and contact data. Files need contact
                ' data only.
                doTemplate.requires_project_data = 1
                doTemplate.requires_contact_data = 1
                lsParentId = pref_document_type.gf_GetDocType(docType, True)
            Else
                If isSystemFileFolder Then
                    doTemplate.is_system_file = 1
                Else
                    doTemplate.is_system_file = 0
                End If
                doTemplate.requires_project_data = 0
                doTemplate.requires_contact_data = 1
                Dim tInfo As New FileInfo(doTemplate.file_name)
                Dim tExtension As String = tInfo.Extension
                If tExtension <> "" Then
                    ' The extension without its dot picks the type. A file with no extension is
                    ' looked up by its whole name instead.
                    lsParentId = pref_document_type.gf_GetDocType(tExtension.Split(".")(1), False)
                Else
                    lsParentId = pref_document_type.gf_GetDocType(docName, False)
                End If
            End If
            doTemplate.clc_file_type_id = System.Guid.Parse(lsParentId)
            doTemplate.pref_document_type_id = System.Guid.Parse(lsParentId)
            doTemplate.restrict_users = 0
            doTemplate.macro_created_file = 0
            doTemplate.unique_for_project = 0
            doTemplate.is_quick_doc = 0
            doTemplate.file_path_pc = doTemplate.file_unc_path
            Dim lsSQL As String
            ' The parent row is found by exact path with '\' separators. A top folder's parent is
            ' the import root itself, which gets a parent only if it has a row.
            lsSQL = "SELECT pref_document_template_id FROM pref_document_template WHERE file_unc_path='" & parentPath.Replace("/", "\").Replace("'", "''") & "';"

            lsParentId = gf_ExecuteQueryScalar(lsSQL, CType(Web.HttpContext.Current.Session.Item("cnGlobal"), Global.System.Data.SqlClient.SqlConnection))
            If lsParentId <> "" Then
                doTemplate.parent_id = System.Guid.Parse(lsParentId)
            End If
            doTemplate.Insert_pref_document_template()
            doTemplate = Nothing
            lblMissingDoc.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when dt has a row whose path equals fileUncPath, with quotes doubled for the
    ''' filter expression. A missing or empty table, or any error, gives False. The other parameters
    ''' do not change the result.
    ''' </summary>
    Private Function CheckNodeIsSaved(node As TreeNode, Optional fileUncPath As String = "", Optional checkForColorScheme As Boolean = False, Optional ByRef dt As DataTable = Nothing) As Boolean
        Try
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim dvResults As DataRow() = dt.Select("file_unc_path = '" & fileUncPath.Replace("'", "''").ToString() & "'")
                If Not dvResults Is Nothing AndAlso dvResults.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Reads every stored path from both tables with '/' turned into '\'. Paths built from
    ''' DirectoryInfo and FileInfo use '\', so they can be compared directly. A failed query leaves
    ''' the table empty, and then no item counts as saved.
    ''' </summary>
    Private Sub fp_GetFileUNCPaths()
        Try
            Dim lsSQL As String
            lsSQL = "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM document where file_unc_path is not null"
            lsSQL = lsSQL & " Union all "
            lsSQL = lsSQL & "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM pref_document_template WHERE file_unc_path is not null;"
            dtUNCPath = gf_GetDataTable2(CType(Web.HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), lsSQL)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class

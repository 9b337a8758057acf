Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Dialog page for creating a document from a template, or attaching or linking files and folders,
''' for a project or a contact. Most state lives in hidden fields, Session and ViewState, because
''' postbacks rebuild the page object. Page_Load fills the trees and lists on first load and routes
''' named postback events. The save paths write Document rows, then document_project rows, then
''' contacts through AssignDocumentContact.
''' </summary>
Public Class NewContactDocument
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared by fp_showall_docs, fp_showquick_docs, fp_bind_grdcontacts and fp_QuicdocsFilter.
    ''' Each of them assigns it before reading and most reset it to Nothing afterwards, so no method
    ''' may rely on a value another one left here.
    ''' </summary>
    Dim dataset As New DataSet
    ''' <summary>
    ''' Re-created with New in every method that queries through it, so no connection state carries
    ''' over from one call to the next.
    ''' </summary>
    Dim sqlnative As SQLNative
    Dim sql_data As String = String.Empty
    ''' <summary>
    ''' Working list of contacts to assign to the new document. It does not survive a postback by
    ''' itself: methods reload it from ViewState("dt_Contact") and write it back after each change.
    ''' </summary>
    Private dtContact As New DataTable
    ''' <summary>
    ''' Used only by fp_GetDatForAjaxSearch. Several other methods declare a local ls_sql that hides
    ''' this field.
    ''' </summary>
    Dim ls_sql As String = ""
    ''' <summary>
    ''' Filled by fp_GetFileUNCPaths only when the colour scheme is on, and passed to
    ''' CheckNodeIsSaved. While it is empty, every folder and file node counts as unsaved.
    ''' </summary>
    Dim dtUNCPath As New DataTable

#Region "Page Event"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' A session whose stored ID differs from the live SessionID is treated as timed out.
            ' Response.End stops the rest of the page, and the Finally block below still runs.
            If Session("ID") <> Session.SessionID Then
                Page.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If
            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)
            ' The dialog state follows the project-structure tree: if a node is selected, the
            ' client script reopens the structure dialog on every load, postbacks included.
            If tvProjectStructure.SelectedNode IsNot Nothing Then
                hdnChekDialogState.Value = "true"
            Else
                hdnChekDialogState.Value = "false"
            End If
            If hdnChekDialogState.Value = "true" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "opendialog", "reOpenDocStructureDialog();", True)
            End If
            ' The colour-scheme setting is read again for the current user on every request. The
            ' UNC path list must be loaded here, before any tree is built, because FillChildNodes
            ' and fill_SubChildNodes consult dtUNCPath while adding nodes.
            Me.ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString())
            If Me.ViewState("ShowDocColorScheme") = True Then
                fp_GetFileUNCPaths()
            End If
            If Not IsPostBack Then
                ' Date option "0" is the default that InsertAttachMentDocument and
                ' fp_SaveLinkeddocs read from hdnDateoption: the document date becomes the client
                ' date with the current time.
                rd_Dateoption.Items(0).Selected = True
                hdnDateoption.Value = "0"
                'If Page is not from Project page clear the project session values
                If Request.QueryString("Page") <> "Project" Then
                    ' Opening the page from anywhere except the project page clears the project
                    ' session values. The project textboxes and the project tree then start empty.
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If
                'get the doc path from url
                If Request.QueryString("pass_id") IsNot Nothing Then
                    ' pass_id carries "^"-separated parts. Part 0 is the document path kept here,
                    ' and part 1 is the template folder read by fp_PopulateRootLevel. For example,
                    ' "X^Y" puts "X" here.
                    hdnDocPath.Value = (Request.QueryString("pass_id")).Split("^")(0)
                End If
                'for selected graphic clicked document
                If Request.QueryString("docId") = Nothing Then
                    ' In project mode without a contact, the project id doubles as the display
                    ' name. For pid "abc" the hidden name becomes "abc|.abc", and later
                    ' Split("|")(0) gives back "abc".
                    If Request.QueryString("Page") = "Project" And Session("contactid") = Nothing Then
                        'get project and contact id for project page document tab
                        Hidden_Project_Number.Value = CType(Session("pid"), String)
                        'to get project name
                        Hidden_Project_Name.Value = CType(Session("pid") & "|." & Session("pid"), String)
                        'Delete Temp Folder if exists
                        If System.IO.Directory.Exists(hdnDocPath.Value & "_Temp") AndAlso fp_IsInFolder(hdnDocPath.Value & "_Temp", Document.get_DocumentPath(Hidden_Project_Number.Value, DocumentType.Project)) Then
                            ' A leftover _Temp folder is removed only when it lies inside the
                            ' project's document folder, as checked by fp_IsInFolder. A posted
                            ' path pointing elsewhere is left alone.
                            System.IO.Directory.Delete(hdnDocPath.Value & "_Temp", True)
                        End If
                    End If
                Else
                    'get the graphic clicked document id
                    ViewState("docId") = Request.QueryString("docId")
                End If
                'Define the current date
                If Session("ClientDate") IsNot Nothing Then
                    ' The date part comes from the client's date in Session and the time of day
                    ' from the server clock. The same pattern recurs in every save method.
                    txt_date.Text = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                Else
                    txt_date.Text = Date.Now
                End If
                ' In contact mode hdn_contact must be set before AddTemporaryContact, because that
                ' method reads it. The contact folder path is then rebuilt as the contact root
                ' plus "C" and the id; for id 42 and root "D:/Docs/", the result is
                ' "D:\Docs\C42\".
                If Session("contactid") IsNot Nothing Then
                    hdn_contact.Value = Session("contactid")
                    AddTemporaryContact()
                    hdnDocPath.Value = Document.get_DocumentPath(Session("contactid"), DocumentType.Contact)
                    hdnDocPath.Value = hdnDocPath.Value.Replace("/", "\") & "C" & hdn_contact.Value & "\"
                    If System.IO.Directory.Exists(hdnDocPath.Value & "_Temp") Then
                        System.IO.Directory.Delete(hdnDocPath.Value & "_Temp", True)
                    End If
                End If
                ' First-load fill order: contacts dropdown, template tree, quick-doc tree, type
                ' filter, then the session lists for the project autocomplete.
                fp_Fill_Project_Contact_Dropdownlist()
                'fill the all documents tree
                fp_PopulateRootLevel()
                'popualte the pref  document
                fp_showquick_docs()
                fp_populate_ddtype()
                fp_GetDatForAjaxSearch()
                If Session("pid") IsNot Nothing Then
                    'loading data of project id in  textboxes
                    If Request.QueryString("Page") = "Project" And Session("Contactid") = Nothing Then
                        Hidden_Project_Name.Value = CType(Session("pid") & "|." & Session("pid"), String)
                        txt_Project_Number.Text = Session("pnum")
                        txt_Project_Name.Text = Session("pname")
                    ElseIf Request.QueryString("Page") = "Project" And Request.QueryString("FromSearch") <> Nothing Then
                        Hidden_Project_Name.Value = CType(Session("pid") & "|." & Session("pid"), String)
                        txt_Project_Number.Text = Session("pnum")
                        txt_Project_Name.Text = Session("pname")
                    End If
                End If
                ' A projectId in the query string overrides any project chosen above. Only the
                ' part before the first "^" is kept, in the same "id|.id" form.
                If Request.QueryString("projectId") IsNot Nothing Then
                    If Request.QueryString("projectId").ToString <> "" Then
                        Hidden_Project_Name.Value = Request.QueryString("projectId").Split("^")(0) & "|." & Request.QueryString("projectId").Split("^")(0)
                    End If
                End If
                ' The document link path is loaded before the project structure is built, and
                ' fp_project_docs shows nothing while Hidden_Project_Name is still empty or "|.".
                fp_getDefaultDocLinkPath()
                fp_project_docs("Project")
            Else
                ' The unsaved label is hidden at the start of every postback. The save methods
                ' that run later in the same request may make it visible again, and
                ' btn_create_Click reads it afterwards.
                lblDocIsUnsaved.Visible = False
            End If
            ' The date box loses its culture formatting here, so handlers work with the plain
            ' value. NewContactDocument_PreRender puts the formatting back before rendering.
            AOCulture.gf_RemoveFormat(AOCulture.Format.AODateTime, {txt_date})
            If Page.IsPostBack Then
                ' Client script posts a named event source, and each known name maps to one
                ' action. Matching is exact after trimming, so an unknown name only triggers the
                ' two rebuilds below.
                If Not IsNothing(Request.Form(postEventSourceID)) Then
                    ' Any Postback function should be writted in this if condition 
                    If Request.Form(postEventSourceID).Trim = "Attach_Document" Then
                        fp_AttachFiles()
                    End If
                    If Request.Form(postEventSourceID).Trim = "Save_Attach_Document" Then
                        Save_AttachmentDocument(rb_attachfolders.SelectedItem.Text)
                    End If
                    If Request.Form(postEventSourceID).Trim = "LoadProjectStructure" Then
                        fp_project_docs("Client")
                        hdnChekDialogState.Value = "true"
                    End If
                    If Request.Form(postEventSourceID).Trim = "CreateContactDoc" Then
                        CreateContactDocument()
                    End If
                    ' The project tree and the contacts dropdown are rebuilt after any named
                    ' postback. For "LoadProjectStructure" this means fp_project_docs runs twice
                    ' in one request.
                    fp_project_docs("Client")
                    fp_Fill_Project_Contact_Dropdownlist()
                End If
            End If
        Catch ex As Exception
            'do not display any error for enduser
        Finally
            ' Runs even after the swallowed exceptions above and after Response.End, so the date
            ' and currency information always reaches the page.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End Try
    End Sub
#End Region

#Region "Private Functions/subs"
    Private Sub fp_getDefaultDocLinkPath()
        Try
            ' Only the first preferences row for the session's client is used. Its forward slashes
            ' become backslashes here, and ff_DocPath turns them back for the browser.
            Dim ls_sql As String = "SELECT  doc_link_path_win FROM [preferences] WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
            Dim ldt_Results As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
            If ldt_Results IsNot Nothing AndAlso ldt_Results.Rows.Count > 0 Then
                ViewState("DocLinkPath") = ldt_Results.Rows(0)("doc_link_path_win").ToString().Replace("/", "\")
            Else
                ' An empty string rather than Nothing, so ff_DocPath still has a value to convert
                ' when no preferences row exists.
                ViewState("DocLinkPath") = ""
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the two lists behind the project number and project name autocomplete. Each row reads
    ''' "key |. id |. number: name"; for number "P1", id G and name "Hall", the number list holds
    ''' "P1 |. G |. P1: Hall". With a contact in session, only projects joined to that contact
    ''' through project_contact appear.
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()
        'Code For Ajax Search From Here
        If Session("Contactid") IsNot Nothing Then
            ls_sql = "SELECT p.project_number + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' +   p.project_number + ': ' + p.project_name as ID From Project p INNER JOIN project_contact pc ON p.project_id=pc.project_id WHERE pc.contact_id='" & Session("Contactid") & "'"
        Else
            ls_sql = "SELECT project_number + ' |. ' +  CAST(project_id AS VARCHAR(100)) + ' |. ' +   project_number + ': ' + project_name as ID From Project;"
        End If
        ' The Session key names must match the strings passed to GetItems in
        ' NewContactDocument_PreRender, because the client script asks for the list by that name.
        Session("ProjectNumber_ajax") = gf_GetDataTable(CType(Session.Item("cnGlobal"), SqlClient.SqlConnection), ls_sql, 0, 4, CType(Session.Item("MaximumRecords"), Integer), True)
        If Session("Contactid") IsNot Nothing Then
            ls_sql = "SELECT p.project_name + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' +   p.project_number + ': ' + p.project_name as ID From Project p INNER JOIN project_contact pc ON p.project_id=pc.project_id WHERE pc.contact_id='" & Session("Contactid") & "'"
        Else
            ls_sql = "SELECT project_name + ' |. ' + CAST(project_id AS VARCHAR(100)) + ' |. ' + project_number + ': ' + project_name as ID From Project;"
        End If
        Session("ProjectName_ajax") = gf_GetDataTable(CType(Session.Item("cnGlobal"), SqlClient.SqlConnection), ls_sql, 0, 4, CType(Session.Item("MaximumRecords"), Integer), True)
    End Sub
    Private Sub NewContactDocument_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Code for Ajax Search.......
        txt_Project_Number.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectNumber_ajax',false)")
        ' Browser autocomplete is turned off so the browser's own suggestions do not compete with
        ' the GetItems list.
        txt_Project_Number.Attributes.Add("autocomplete", "off")
        txt_Project_Number.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectNumber_ajax',true)")

        txt_Project_Name.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectName_ajax',false)")
        txt_Project_Name.Attributes.Add("autocomplete", "off")
        txt_Project_Name.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectName_ajax',true)")
        'Code for Ajax Search End........
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODateTime, {txt_date})
    End Sub
    ''' <summary>
    ''' Rebuilds tv from scratch with one flat node per top-level template row, in sort_order. The
    ''' node value is the row's parent_id, which Convert.ToString turns into an empty string when it
    ''' is null.
    ''' </summary>
    Private Sub fp_showall_docs()
        sqlnative = New SQLNative()
        tv.Nodes.Clear()
        sql_data = "SELECT pref_document_template_id,file_title,parent_id FROM pref_document_template " & _
                    "WHERE (parent_id  is null or folder_level=1 ) " & _
                    "AND (add_to_projects = 1 OR is_system_folder = 1)  " & _
                    "AND (is_invoice IS NULL OR is_invoice = 0) " & _
                    "AND (is_project_data_report IS NULL OR is_project_data_report = 0) " & _
                    "AND (is_project_summary_report IS NULL OR is_project_summary_report = 0) " & _
                    "AND is_top_level = 1  ORDER BY sort_order "
        dataset = sqlnative.ExecuteSqlDataSet(sql_data)
        Dim NewTreeNode As New TreeNode
        Dim ChildtreeNode As New TreeNode
        For Each r In dataset.Tables(0).Rows
            NewTreeNode = New TreeNode()
            NewTreeNode.Text = r("file_title")
            NewTreeNode.Value = Convert.ToString(r("parent_id"))
            NewTreeNode.Expanded = False
            NewTreeNode.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
            tv.Nodes.Add(NewTreeNode)
        Next
        dataset = Nothing
        sql_data = String.Empty
    End Sub
    Private Sub fp_project_docs(Optional ByVal pCaller As String = "Project")
        ' Nothing is rebuilt until a project is chosen. Both "" and "|." mean no project, and any
        ' other value supplies the project id before the first "|".
        If Not ((Hidden_Project_Name.Value = "") Or (Hidden_Project_Name.Value = "|.")) Then
            Dim lsParentPath As String
            lsParentPath = Document.get_DocumentPath(Hidden_Project_Name.Value.Split("|")(0), DocumentType.Project)
            tvProjectStructure.Nodes.Clear()
            Dim NewParentNode As New TreeNode("Project Documents")
            tvProjectStructure.Nodes.Add(NewParentNode)
            Dim tvParentPath As String = lsParentPath
            ' The non-empty tree name stops FillChildNodes from calling fill_SubChildNodes, so the
            ' project structure shows folders only and never files.
            FillChildNodes(tvParentPath, NewParentNode, "ProjectDocs")
            tvProjectStructure.Nodes(0).Expanded = True
        End If
    End Sub
    Private Sub CreateContactDocument()
        Try
            ' Only a call marked "Contact Document" saves anything here. Setting
            ' ViewState("contactDocPath") makes both save methods put the new file in the contact
            ' folder and skip the project parent lookup.
            If hdnCallFrom.Value = "Contact Document" Then
                Dim newFldr As String = Document.get_DocumentPath("", DocumentType.Contact) & "C" & Session("contactid")
                newFldr = newFldr.Replace("/", "\")
                If Not System.IO.Directory.Exists(newFldr) Then
                    System.IO.Directory.CreateDirectory(newFldr)
                    ' Permissions are applied only when the folder is created here; an existing
                    ' folder is used as it is.
                    gp_ApplyFolderPermission(New System.IO.DirectoryInfo(newFldr))
                End If
                ViewState("contactDocPath") = newFldr
                If hdnDocType.Value = "QuickDocks" Then
                    fp_SaveFileQuickDocument()
                ElseIf hdnDocType.Value = "AllDocks" Then
                    fp_SaveFileAllDocument()
                End If
            End If
            ' The window closes and asks its opener to refresh even when no save branch ran. The
            ' opener call sits in a try block so a missing opener does not raise a script error.
            ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script> window.close();try{window.opener.window.refreshWindowFromChild();}catch(e){}</script>")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Whether a path posted or typed is the folder given or lies below it (".." resolved); an
    ''' empty path or folder is not.
    ''' </summary>
    Private Function fp_IsInFolder(ByVal pPath As String, ByVal pFolder As String) As Boolean
        If String.IsNullOrEmpty(pPath) OrElse String.IsNullOrEmpty(pFolder) Then Return False
        ' A trailing separator is added to both sides so that a sibling with the same prefix does
        ' not match. Folder "C:\A" becomes "C:\A\" and path "C:\AB\x" becomes "C:\AB\x\", which
        ' does not start with it. The folder itself becomes "C:\A\" and does match.
        Dim lsFolder As String = Path.GetFullPath(pFolder).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        Return (Path.GetFullPath(pPath).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar).StartsWith(lsFolder, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Sub fp_PopulateRootLevel()
        Try
            Dim lsPath, tvname As String
            'load the selected program’s template folder structure into the Project Documents section (upper right pane) with the application program’s 
            'ten folders reflected at ‘New Documents’ in the Project Structure of this form (which does not currently exist). This is a very important step because users work most with the documents that they produce, and the AOv12 productivity comes in here.
            If Request.QueryString("pass_id") <> Nothing Then
                ' Part 1 of pass_id is a posted path and is used as the tree root only if it lies
                ' inside the folder returned for the session project. Otherwise the method exits
                ' and no root node is added.
                tvname = Request.QueryString("pass_id").Split("^")(1)
                If Not fp_IsInFolder(tvname, Document.get_DocumentPath(Session("pid"), 1)) Then Exit Sub
                Dim di As New System.IO.DirectoryInfo(tvname)
                Dim parentnode As New TreeNode
                parentnode.Text = "ArchiOffice Templates"
                ' The root caption has gs_ProductMode substituted for the first word of the fixed
                ' text.
                parentnode.Text = parentnode.Text.Replace("ArchiOffice", gs_ProductMode)
                tv.Nodes.Add(parentnode)
                FillChildNodes(tvname, parentnode, "")
                fill_SubChildNodes(tvname, parentnode, "")
                ' The root value uses the same "^" layout as the child nodes, with the full path
                ' at index 2. fp_AllDocsFilter compares a folder path plus "\" against that field,
                ' so a match needs the root path to end with a backslash.
                parentnode.Value = "folder" & "^" & di.Extension & "^" & tvname & "^" & di.Name & "^" & di.CreationTime & "^"
                ' The root is expanded and selected, so filtering and selection code can assume
                ' tv.Nodes(0) is this root.
                tv.Nodes(0).Expanded = True
                tv.Nodes(0).Selected = True
            Else
                ' Without pass_id, the root is the folder returned for the session project id with
                ' type argument 1.
                lsPath = Document.get_DocumentPath(Session("pid"), 1)
                tvname = lsPath
                Dim di As New System.IO.DirectoryInfo(tvname)
                Dim parentnode As New TreeNode
                parentnode.Text = "ArchiOffice Templates"
                parentnode.Text = parentnode.Text.Replace("ArchiOffice", gs_ProductMode)
                tv.Nodes.Add(parentnode)
                FillChildNodes(tvname, parentnode, "")
                fill_SubChildNodes(tvname, parentnode, "")
                parentnode.Value = "folder" & "^" & di.Extension & "^" & tvname & "^" & di.Name & "^" & di.CreationTime & "^"
                tv.Nodes(0).Expanded = True
                tv.Nodes(0).Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub FillChildNodes(ByVal pPath As String, ByVal node As TreeNode, Optional ByVal TreeViewName As String = "")
        Try
            Dim dir As New DirectoryInfo(pPath)
            Dim directories() As DirectoryInfo
            directories = dir.GetDirectories 'Get the sub directories
            For Each d As DirectoryInfo In directories
                ' Only folders whose attributes are exactly Directory plus Hidden are skipped. A
                ' hidden folder that also carries another attribute, such as Archive, still
                ' appears.
                If d.Attributes = (FileAttributes.Directory + FileAttributes.Hidden) Then
                Else
                    Dim NewTreeNode As New TreeNode(d.Name)
                    If Me.ViewState("ShowDocColorScheme") = True Then
                        ' With the colour scheme on, a folder whose full path is not found in
                        ' dtUNCPath is shown in green.
                        If Not CheckNodeIsSaved(NewTreeNode, d.FullName, TreeViewName, dtUNCPath) Then
                            NewTreeNode.Text = "<FONT COLOR='green'>" & d.Name & "</FONT>"
                        Else
                            NewTreeNode.Text = d.Name
                        End If
                    Else
                        NewTreeNode.Text = d.Name
                    End If
                    ' Email attachment, temp and expense receipt folders are kept out of the tree,
                    ' together with everything beneath them.
                    If NewTreeNode.Text.ToUpper = "EMAILATTACHMENTS" Or NewTreeNode.Text = "_Temp" Or NewTreeNode.Text = "Expense_Receipts" Then
                    Else
                        ' Value layout: kind^extension^full path^name^created^size. Folders leave
                        ' the extension empty and use 0 for the size, and readers split on "^" and
                        ' take index 2 for the path.
                        NewTreeNode.Value = "folder^^" & d.FullName & "^" & d.Name & "^" & d.CreationTime & "^" & "0"
                        node.ChildNodes.Add(NewTreeNode)
                        ' The recursion descends depth first. Because exceptions are swallowed
                        ' here, an unreadable folder silently ends only its own branch.
                        FillChildNodes(pPath & "\" & d.Name, NewTreeNode, TreeViewName)
                        ' Files are added only for the unnamed template tree. fp_project_docs
                        ' passes "ProjectDocs", so its tree holds folders only.
                        If TreeViewName = "" Then
                            fill_SubChildNodes(d.FullName, NewTreeNode, TreeViewName)
                        End If
                    End If
                End If
            Next 'The recursion is here
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fill_SubChildNodes(ByVal pPath As String, ByVal node As TreeNode, Optional ByVal TreeViewName As String = "")
        Dim dir As New DirectoryInfo(pPath)
        Dim files() As FileInfo = dir.GetFiles
        Dim file As FileInfo
        For Each file In files
            ' Only files whose attributes are exactly Hidden, or Hidden plus Archive, are skipped.
            ' A hidden read-only file still appears.
            If file.Attributes = (FileAttributes.Hidden + FileAttributes.Archive) Or file.Attributes = FileAttributes.Hidden Then
            Else
                Dim NewTreeNode As New TreeNode(file.Name)
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If Not CheckNodeIsSaved(NewTreeNode, file.FullName, TreeViewName, dtUNCPath) Then
                        NewTreeNode.Text = "<FONT COLOR='green'>" & file.Name & "</FONT>"
                    Else
                        NewTreeNode.Text = file.Name
                    End If
                Else
                    NewTreeNode.Text = file.Name
                End If
                ' Same six-field layout as folder nodes, with the extension at index 1 and the
                ' byte length at index 5. tv_SelectedNodeChanged and fp_SaveFileAllDocument read
                ' the full path at index 2.
                NewTreeNode.Value = "file" & "^" & file.Extension & "^" & file.FullName & "^" & file.Name & "^" & file.CreationTime & "^" & file.Length
                node.ChildNodes.Add(NewTreeNode)
            End If
        Next file
    End Sub
    Private Sub fp_showquick_docs()
        Try
            sqlnative = New SQLNative()
            tv_quickdocs.Nodes.Clear()
            ' Quick docs are templates flagged is_quick_doc for client 1 that have a UNC path,
            ' excluding templates of one fixed file type id, listed by title.
            sql_data = "SELECT  pref_document_template_id,file_name,file_unc_path FROM pref_document_template WHERE is_quick_doc =1 AND ol_client_id = 1 " & _
                        "AND clc_file_type_id <> '00000016-0000-0000-0000-000000000000' AND (file_unc_path IS NOT NULL OR file_unc_path<>'') " & _
                        "ORDER  by file_title;"
            dataset = sqlnative.ExecuteSqlDataSet(sql_data)
            Dim NewTreeNode As New TreeNode
            For Each r In dataset.Tables(0).Rows
                NewTreeNode = New TreeNode()
                If Me.ViewState("ShowDocColorScheme") = True Then
                    ' With the colour scheme on, a quick doc whose template file is missing on
                    ' disk is shown in red. This is a per-row disk check, unlike the dtUNCPath
                    ' lookup used by the folder tree.
                    If System.IO.File.Exists(r("file_unc_path")) Then
                        NewTreeNode.Text = r("file_name")
                    Else
                        NewTreeNode.Text = "<FONT COLOR='red'>" + r("file_name") + "</FONT>"
                    End If
                Else
                    NewTreeNode.Text = r("file_name")
                End If
                ' The node value is the template id as a 36-character GUID string, which sends
                ' fp_bindData down its id branch (length not above 36).
                NewTreeNode.Value = r("pref_document_template_id").ToString
                NewTreeNode.Expanded = False
                tv_quickdocs.Nodes.Add(NewTreeNode)
            Next
            dataset = Nothing
            sql_data = String.Empty
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_populate_ddtype()
        Try
            'Popualte the dropdown list
            Dim strSQL As String
            Dim dt As New DataTable
            strSQL = "SELECT DISTINCT ext_type,pref_document_type_id FROM pref_document_type ORDER BY ext_type asc;"
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
            Dim drBlank As DataRow
            drBlank = dt.NewRow()
            ' A blank row at index 0 makes the first dropdown entry empty, and ff_HandleFilters
            ' treats empty text as "no type filter".
            dt.Rows.InsertAt(drBlank, 0)
            ddlTypeFilter.DataSource = dt
            ddlTypeFilter.DataTextField = "ext_type"
            ddlTypeFilter.DataValueField = "pref_document_type_id"
            ddlTypeFilter.DataBind()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fp_bind_grdcontacts()
        sqlnative = New SQLNative()
        sql_data = "select contact_id,contact_name,company_name  from contact  WHERE contact_id ='" & Session("ContactId") & "'"
        dataset = sqlnative.ExecuteSqlDataSet(sql_data)
        ' The grid is bound only when the contact exists. With no rows the previous grid content
        ' stays, and the dataset field is not reset.
        If dataset.Tables(0).Rows.Count > 0 Then
            grd_Contacts.DataSource = dataset.Tables(0)
            grd_Contacts.DataBind()
            dataset = Nothing
            sql_data = String.Empty
        End If
    End Sub
#End Region

#Region "SelectNodeChanged events"
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged
        Try
            ' Field 0 of the node value tells folders from files. Selecting a folder clears
            ' hdnDocType, so btn_create_Click matches none of its save branches.
            If tv.SelectedNode.Value.Split("^")(0) = "folder" Then
                hdnDocType.Value = ""
            Else
                ' A file is bound only if its path (field 2, backslashed) is both listed in
                ' pref_document_template and present on disk. lf_CheckFileExists registers the
                ' matching client alert otherwise.
                If lf_CheckFileExists(tv.SelectedNode.Value.Split("^")(2).Replace("/", "\"), "AllDocs") = True Then
                    ' The whole node value is longer than 36 characters, so fp_bindData looks the
                    ' template up by the path inside it rather than by id.
                    fp_bindData(tv.SelectedNode.Value, Document.get_DocumentPath(Session("pid"), DocumentType.Project) & tv.SelectedNode.Text)
                    fp_IsSystemDocument()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Create Button events"
    Protected Sub btn_create_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_create.Click
        Try
            ' Choosing the root "Project Documents" node is not a valid target, so the structure
            ' dialog is reopened instead of saving.
            If tvProjectStructure.Nodes(0).Selected Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "opendialog", "reOpenDocStructureDialog();", True)
            Else
                ' Posted node paths carry "*|*" as separator: literal backslashes are removed
                ' first, then each token becomes one, then the result is URL-decoded. For example
                ' "C:*|*Docs*|*P1" becomes "C:\Docs\P1".
                hdnNodePath.Value = hdnNodePath.Value.Replace("\", "")
                Dim nodePath As String = hdnNodePath.Value
                nodePath = nodePath.Replace("*|*", "\")
                nodePath = Server.UrlDecode(nodePath)
                ' A non-empty target must lie inside the selected project's document folder,
                ' otherwise nothing is saved. An empty path is allowed and falls back to
                ' getUncPathForAutoDocs below.
                If nodePath <> "" AndAlso Not fp_IsInFolder(nodePath, Document.get_DocumentPath(Hidden_Project_Name.Value.Split("|")(0), DocumentType.Project)) Then Exit Sub
                ViewState("TVProjectNodePath") = nodePath
                ' The attach tab leaves the method straight after saving, because
                ' Save_AttachmentDocument registers its own launch script.
                If hdnDocType.Value = "AttachTab" Then
                    Save_AttachmentDocument(rb_attachfolders.SelectedItem.Text)
                    Exit Sub
                ElseIf hdnDocType.Value = "QuickDocks" Then
                    ' With no folder chosen, the target comes from an existing document created
                    ' from the parent template. That lookup also turns on the once-per-project
                    ' check.
                    If ViewState("TVProjectNodePath").ToString = "" Then
                        getUncPathForAutoDocs("QuickDocks")
                    End If
                    fp_SaveFileQuickDocument()
                ElseIf hdnDocType.Value = "AllDocks" Then
                    If ViewState("TVProjectNodePath").ToString = "" Then
                        getUncPathForAutoDocs("AllDocks")
                    End If
                    fp_SaveFileAllDocument()
                End If
                Dim file_unc_path As String
                ' fp_SaveFileAllDocument shows this label when its template lookup fails or
                ' throws. While it is visible, no launch script is sent for a file that may not
                ' exist.
                If Not lblDocIsUnsaved.Visible Then
                    If hdnFileUncPath.Value.Contains("'") Then
                        file_unc_path = HttpUtility.JavaScriptStringEncode(hdnFileUncPath.Value)
                    Else
                        file_unc_path = HttpUtility.JavaScriptStringEncode(hdnFileUncPath.Value)
                    End If
                    ' JavaScriptStringEncode escapes quotes and backslashes so the UNC path can
                    ' sit inside the single-quoted script argument.
                    ClientScript.RegisterStartupScript(Page.GetType(), "stropenApplet", "<script>try{gf_LaunchDoc('" & file_unc_path & "');}catch(e){}</script>")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub getUncPathForAutoDocs(ByVal docType As String)
        Try
            Dim ProjectId As String
            ' The project comes from the hidden name when one is chosen, otherwise from
            ' Session("pid").
            If Hidden_Project_Name.Value <> "|." And Hidden_Project_Name.Value <> "" Then
                ProjectId = Hidden_Project_Name.Value.Split("|")(0)
            Else
                ProjectId = Session("pid")
            End If
            ' hdnSelectedNodeParentId is filled by fp_bindData from the template's parent_id.
            ' Without it there is no parent template to look up, and the target path stays empty.
            If hdnSelectedNodeParentId.Value = "" Then
                Exit Sub
            End If
            Dim ls_sql As String = "SELECT file_unc_path from document WHERE pref_document_template_id='" & hdnSelectedNodeParentId.Value.Replace("'", "''") & "' AND clc_project_id='" & If(ProjectId, "").Replace("'", "''") & "';"
            ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' An empty scalar means no document from the parent template exists in this project.
            ' The target then stays empty and the uniqueness flag is not set.
            If ls_sql <> "" Then
                ViewState("TVProjectNodePath") = ls_sql
                hdnCheckUniqueDocforProject.Value = "Yes"
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_IsSystemDocument()
        Try
            ' A template with no parent is treated as a system document without any query.
            If hdnSelectedNodeParentId.Value = "" Then
                hdnIsSystemDoc.Value = "Yes"
                Exit Sub
            End If

            ' Lists every system-folder template that is added to projects, has a UNC path and
            ' uses one fixed file type id. The selected node's parent is then tested against that
            ' list.
            Dim ls_sql As String = "SELECT pref_document_template_id FROM pref_document_template WHERE add_to_projects=1 AND file_unc_path IS NOT NULL AND clc_file_type_id='" & _
                                   "00000016-0000-0000-0000-000000000000' AND is_system_folder =1;"
            Dim ldt_Results As New DataTable
            ldt_Results = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
            If ldt_Results IsNot Nothing AndAlso ldt_Results.Rows.Count > 0 Then
                ' The array has one more slot than there are rows. The extra slot stays Nothing
                ' and never equals a non-empty parent id.
                Dim arrStrArray(ldt_Results.Rows.Count) As String
                Dim len As Integer = ldt_Results.Rows.Count - 1
                For l As Integer = 0 To len
                    arrStrArray(l) = ldt_Results.Rows(l)(0).ToString
                Next
                If arrStrArray.Contains(hdnSelectedNodeParentId.Value) Then
                    hdnIsSystemDoc.Value = "Yes"
                Else
                    hdnIsSystemDoc.Value = "No"
                End If
            Else
                hdnIsSystemDoc.Value = "No"
            End If

            ' Runs last because it can only promote the flag to "Yes": a missing parent document
            ' or folder overrides a "No" from the list check.
            fp_hasNoparentInProjectStructure()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_hasNoparentInProjectStructure()
        Try
            Dim ProjectId As String = ""
            ' An empty hidden name gives "" from Split, and in VB an empty string equals Nothing,
            ' so the check below exits for "" as well as for a missing session pid.
            If Hidden_Project_Name.Value <> "|." Then
                ProjectId = Hidden_Project_Name.Value.Split("|")(0)
            Else
                ProjectId = Session("pid")
            End If
            If ProjectId = Nothing Then Exit Sub
            Dim ls_sql As String = "SELECT file_unc_path from document WHERE pref_document_template_id='" & hdnSelectedNodeParentId.Value.Replace("'", "''") & "' AND clc_project_id='" & ProjectId.Replace("'", "''") & "';"

            ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' No document from the parent template in this project, or a document whose folder is
            ' gone, marks the selection as a system document.
            If ls_sql = "" Then
                hdnIsSystemDoc.Value = "Yes"
            Else
                'Check if path of parent exists or not.
                Dim di As New System.IO.DirectoryInfo(ls_sql)
                If Not di.Exists Then
                    hdnIsSystemDoc.Value = "Yes"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Attach_file"
    Private Sub fp_AttachFiles()
        Try
            Dim contact_id As String
            Dim newFldr As String
            ' Uploads first go to a _Temp folder, under the project's document folder or under the
            ' contact folder "C<id>/_Temp/". With neither project nor contact, the user is alerted
            ' and nothing is stored.
            If Hidden_Project_Number.Value <> "" And Hidden_Project_Number.Value <> ".|" Then
                newFldr = Document.get_DocumentPath(Hidden_Project_Number.Value, DocumentType.Project) & "_Temp/"
            Else
                contact_id = Session("ContactId")
                If contact_id <> "" Then
                    newFldr = Document.get_DocumentPath(Hidden_Project_Number.Value, DocumentType.Contact) & "C" & contact_id & "/_Temp/"
                Else
                    Alert.Show("Project field is empty")
                    Exit Sub
                End If
            End If
            newFldr = newFldr.Replace("/", "\")
            ' The temp folder is emptied by deleting and recreating it, so it holds only the
            ' current upload. Save_AttachmentDocument later moves every file it finds there.
            If System.IO.Directory.Exists(newFldr) Then
                System.IO.Directory.Delete(newFldr, True)
                System.IO.Directory.CreateDirectory(newFldr)
            Else
                System.IO.Directory.CreateDirectory(newFldr)
            End If
            Dim nFolder As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(newFldr)
            ' Failing to apply folder permissions does not stop the upload.
            Try
                gp_ApplyFolderPermission(nFolder)
            Catch ex As Exception
            End Try
            hdnUnsaved.Value = "Saved"
            Select Case rb_attachfolders.SelectedItem.Text
                Case "Move File"
                    ' Only "Move File" requires a chosen file. "Duplicate File" saves whatever the
                    ' upload control holds, and the folder and link options write nothing to the
                    ' temp folder here.
                    If fileUploaddocument IsNot Nothing Then
                        If fileUploaddocument.FileName.ToString = "" Then
                            Alert.Show("Please select a file.")
                            Exit Sub
                        End If
                    End If
                    fileUploaddocument.SaveAs(newFldr & fileUploaddocument.FileName)
                    If Session("ClientDate") IsNot Nothing Then
                        txt_date.Text = CType(Session("ClientDate"), DateTime).Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        txt_date.Text = CType(Date.Now, String)
                    End If
                    txt_title.Text = fileUploaddocument.PostedFile.FileName
                    ' The upload stream is disposed once saved, and the saved copy in the temp
                    ' folder is used from here on.
                    fileUploaddocument.PostedFile.InputStream.Dispose()
                    gp_ApplyFolderFilePermission(newFldr & fileUploaddocument.FileName)
                    If System.IO.File.Exists(newFldr & "/" & fileUploaddocument.FileName) Then
                        txt_pathdesc.Text = newFldr & fileUploaddocument.FileName
                        btn_view.Enabled = True
                    End If
                Case "Move Folder"
                Case "Duplicate File"
                    fileUploaddocument.SaveAs(newFldr & fileUploaddocument.FileName)
                Case "Duplicate Folder"
                Case "Link File"
                Case "Link Folder"
            End Select
            ' Whatever the option, the path box ends up with the bare uploaded name and the title
            ' with that name minus its extension. For example "plan.pdf" gives title "plan".
            txt_pathdesc.Text = fileUploaddocument.FileName
            btn_view.Enabled = True
            ' The temp folder path, with its trailing backslash, is what downLoadFile,
            ' Save_AttachmentDocument and btn_cancel_Click use to find and clean up the upload.
            ViewState("TempDoc") = newFldr
            Dim fileExt As String = ""
            fileExt = System.IO.Path.GetExtension(txt_pathdesc.Text)
            txt_title.Text = txt_pathdesc.Text.Replace(fileExt, "")
            txt_filter.Text = ""
        Catch ex As Exception
        End Try
    End Sub
    Private Sub downLoadFile()
        Try
            If txt_pathdesc.Text.Trim = "" Then Exit Sub
            ' Only the file-name part of the box is used, so any folders typed into it are dropped
            ' and the file is always taken from the temp folder. For example "C:\P\_Temp\" plus
            ' "plan.pdf".
            Dim lspath As String = ViewState("TempDoc") & System.IO.Path.GetFileName(txt_pathdesc.Text.Trim)
            If lspath <> "" Then
                lspath = lspath.Replace("/", "\")
                ' Slashes are normalised and doubled backslashes, left from joining the folder and
                ' name, are collapsed.
                lspath = lspath.Replace("\\", "\")
                Document.gf_DownloadFile(Me, lspath, "")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Save_AttachmentDocument(ByVal docType As String)
        Try
            Dim newFldr As String
            If tvProjectStructure.SelectedNode IsNot Nothing Then
                ' The root structure node is not a valid target here either: the dialog is
                ' reopened and nothing is saved.
                If tvProjectStructure.Nodes(0).Selected Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "opendialog", "reOpenDocStructureDialog();", True)
                    Exit Sub
                End If
            End If
            ' btn_create_Click stores the chosen project folder here. Without it the attachment
            ' goes to the contact folder, which is created with permissions on first use.
            If ViewState("TVProjectNodePath") IsNot Nothing Then
                newFldr = ViewState("TVProjectNodePath")
            Else
                newFldr = Document.get_DocumentPath("", DocumentType.Contact) & "C" & Session("contactid")
                newFldr = newFldr.Replace("/", "\")
                If Not System.IO.Directory.Exists(newFldr) Then
                    System.IO.Directory.CreateDirectory(newFldr)
                    gp_ApplyFolderPermission(New System.IO.DirectoryInfo(newFldr))
                End If
            End If
            Dim objDoc As New Document()
            Dim lsUncPath As String
            Select Case docType
                Case "Move File"
                    ' Each temp file is copied with overwrite, its temp copy is deleted once the
                    ' target exists, and one document row is written per file. The row is dated
                    ' with the client date rather than the file date.
                    Dim resultsUnc() As String = System.IO.Directory.GetFiles(ViewState("TempDoc"))
                    For Each dname As String In resultsUnc
                        Dim fil As New FileInfo(dname)
                        lsUncPath = newFldr & "/" & fil.Name
                        fil.CopyTo(lsUncPath, True)
                        If System.IO.File.Exists(lsUncPath) Then
                            System.IO.File.Delete(ViewState("TempDoc") + "/" + fil.Name)
                        End If
                        Dim lsDateTime As DateTime
                        If Session("ClientDate") IsNot Nothing Then
                            lsDateTime = (Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString)
                        Else
                            lsDateTime = Date.Now
                        End If
                        InsertAttachMentDocument(fil.Name, lsDateTime, newFldr, "File", lsUncPath)
                    Next
                    txt_pathdesc.Text = newFldr & "/" & fileUploaddocument.FileName
                    btn_view.Enabled = True
                Case "Move Folder"
                    Dim retType As Boolean
                    ' The target must not lie inside the source folder, which would copy a folder
                    ' into itself. The source is deleted only when that check passes and
                    ' fp_SaveAttachDocs reports success.
                    retType = Not fp_IsInFolder(newFldr, hdnAttachmentDocPath.Value) AndAlso fp_SaveAttachDocs(newFldr, False)
                    If retType Then
                        System.IO.Directory.Delete(hdnAttachmentDocPath.Value, True)
                    End If
                Case "Duplicate File"
                    ' fp_AttachFiles leaves one upload in the temp folder. Deleting that folder
                    ' after the first copy and leaving the loop therefore handles exactly that
                    ' file.
                    Dim resultsUnc() As String = System.IO.Directory.GetFiles(ViewState("TempDoc"))
                    For Each dname As String In resultsUnc
                        Dim fil As New FileInfo(dname)
                        lsUncPath = newFldr & "/" & fil.Name
                        fil.CopyTo(lsUncPath, True)
                        'here Document Table insert code
                        InsertAttachMentDocument(fil.Name, fil.CreationTime, newFldr, "File", lsUncPath)
                        If System.IO.Directory.Exists(ViewState("TempDoc")) Then
                            System.IO.Directory.Delete(ViewState("TempDoc"), True)
                            Exit For
                        End If
                    Next
                    txt_pathdesc.Text = newFldr & "/" & fileUploaddocument.FileName
                    btn_view.Enabled = True
                Case "Duplicate Folder"
                    fp_SaveAttachDocs(newFldr, False)
                Case "Link File"
                    ' Linking a file needs an existing file at the posted path. A folder path
                    ' fails this test and is rejected with an alert.
                    Dim fil As New FileInfo(hdnAttachmentDocPath.Value)
                    If fil.Exists = False Then
                        Alert.Show("Selected file does not exist or you are trying to link a folder")
                        Exit Sub
                    End If
                    fp_SaveLinkFileFolder(newFldr, hdnAttachmentDocPath.Value, "File")
                Case "Link Folder"
                    fp_SaveLinkFileFolder(newFldr, hdnAttachmentDocPath.Value, "Folder")
            End Select
            ' Any temp folder left by the branches above is removed, so a later attach starts
            ' clean.
            If System.IO.Directory.Exists(ViewState("TempDoc")) Then
                System.IO.Directory.Delete(ViewState("TempDoc"), True)
            End If
            Dim file_unc_path As String
            ' hdnFileUncPath holds the path of the last document row inserted above, and that file
            ' or folder is launched in the browser.
            If hdnFileUncPath.Value.Contains("'") Then
                file_unc_path = HttpUtility.JavaScriptStringEncode(hdnFileUncPath.Value)
            Else
                file_unc_path = HttpUtility.JavaScriptStringEncode(hdnFileUncPath.Value)
            End If

            ClientScript.RegisterStartupScript(Page.GetType(), "stropenApplet", "<script>try{gf_LaunchDoc('" & file_unc_path & "')}catch(e){}</script>")
        Catch ex As Exception
        End Try
    End Sub
    Private Function fp_SaveAttachDocs(ByVal fileUncPath As String, Optional ByVal pIsFile As Boolean = False) As Boolean
        Try
            ' The source folder comes from the hidden attachment path, and the target is a
            ' same-named folder inside fileUncPath.
            Dim fil As New DirectoryInfo(hdnAttachmentDocPath.Value)
            Dim fDocType As String = "Folder"
            Dim filname As String = fil.Name
            Dim dateCreationdate As DateTime = fil.CreationTime
            ' DirectoryInfo.Name for a drive root such as "C:\" keeps the colon, so a whole drive
            ' is refused and False is returned.
            If fil.Name.Contains(":") Then
                Return False
            End If
            If pIsFile = True Then fDocType = "File"
            ' The folder's own document row is written before its contents, so
            ' InsertAttachMentDocument can find it as the parent when it looks up rows by path.
            InsertAttachMentDocument(filname, dateCreationdate, fileUncPath, fDocType, fil.FullName)
            If fDocType = "File" Then
            ElseIf fDocType = "Folder" Then
                System.IO.Directory.CreateDirectory(fileUncPath & "\" & filname)
                Dim nFolder As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(fileUncPath & "\" & filname)
                gp_ApplyFolderPermission(nFolder)
                Dim resultsUnc() As String = System.IO.Directory.GetFiles(hdnAttachmentDocPath.Value)
                ' Only the top-level files are copied here, each with its own document row, with
                ' overwrite. getSubFolders then handles the nested folders.
                For Each dname As String In resultsUnc
                    Dim fil1 As New System.IO.FileInfo(dname)
                    InsertAttachMentDocument(fil1.Name, fil1.CreationTime, fileUncPath & "\" & filname, "File", fil1.FullName)
                    fil1.CopyTo(fileUncPath & "\" & filname & "\" & fil1.Name, True)

                Next
                getSubFolders(fil.Name, nFolder.FullName, hdnAttachmentDocPath.Value)
            End If
            ' Any exception in creating, copying or inserting returns False, which makes the "Move
            ' Folder" branch keep the source.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub fp_SaveLinkFileFolder(ByVal pParentPath As String, ByVal pLinkedPath As String, ByVal pType As String)
        Try
            'Add Security Control
            If Not Security.gf_GetOneSecurity(Security.SecModules.Documents, "link_files") Then
                Alert.Show("You do not have the Permission for the following \n Documents - Link Files\\Folders")
                Exit Sub
            End If

            Dim fil As New DirectoryInfo(hdnAttachmentDocPath.Value)
            Dim fDocType As String = pType
            Dim filname As String = fil.Name
            Dim dateCreationdate As DateTime = fil.CreationTime
            ' A drive root, whose name holds a colon, cannot be linked and is ignored without a
            ' message.
            If fil.Name.Contains(":") Then
                Exit Sub
            End If
            ' A link copies nothing. pLinkedPath becomes the stored path and pParentPath is used
            ' only to find the parent document row.
            fp_SaveLinkeddocs(filname, dateCreationdate, pLinkedPath, pParentPath, fDocType, fil.FullName)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_SaveLinkeddocs(ByVal docName As String, ByVal docDate As DateTime, ByVal fileUncPath As String, ByVal parentPath As String,
                            ByVal docType As String, ByVal docFullName As String)
        Try
            Dim clc_project_id As String = ""
            ' Any hidden name other than "|." supplies a project id. An empty hidden name yields
            ' "", which skips the project fields below.
            If Hidden_Project_Name.Value <> "|." Then
                clc_project_id = Hidden_Project_Name.Value.Split("|")(0)
            End If
            If Not Security.gf_GetOneSecurity(Security.SecModules.Documents, "link_files") Then
                Alert.Show("You do not have the Permission for the following \n Documents - Link Files\\Folders")
                Exit Sub
            End If
            Dim objDoc As New Document()
            With objDoc
                .document_id = Guid.NewGuid
                .file_name = docName
                If rd_Dateoption.SelectedItem Is Nothing Then
                    rd_Dateoption.Items(0).Selected = True
                End If
                ' Date option "0" or empty gives the client date with the current time, "1" gives
                ' the source's creation time, and any other value also gives the current date.
                If hdnDateoption.Value = "0" Or hdnDateoption.Value = "" Then
                    If Session("ClientDate") IsNot Nothing Then
                        .document_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .document_date = DateTime.Now
                    End If
                ElseIf hdnDateoption.Value = "1" Then
                    .document_date = docDate
                Else
                    If Session("ClientDate") IsNot Nothing Then
                        .document_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .document_date = DateTime.Now
                    End If
                End If
                ' The modify date is the linked item's last write time, read straight from the
                ' linked path.
                .modify_date = File.GetLastWriteTime(fileUncPath)
                .create_date = DateTime.Now
                .description = txt_Description.Text
                .title = docName
                Dim newFldr As String = fileUncPath
                Dim ParentID As String
                Dim ld_results As DataTable
                If clc_project_id <> "" Then
                    ' The parent is the project's document row whose path equals the target
                    ' folder. If none is found, parent_id is left unset.
                    ParentID = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & clc_project_id.Replace("'", "''") & "' AND d.file_unc_path='" & parentPath.Replace("/", "\").Replace("'", "''") & "';"
                    ParentID = gf_ExecuteQueryScalar(ParentID, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If ParentID <> "" Then
                        .parent_id = Guid.Parse(ParentID)
                    End If
                    .clc_project_id = Guid.Parse(clc_project_id)
                    .clc_project_number = txt_Project_Number.Text.Trim
                    .clc_project_name = txt_Project_Name.Text.Trim
                End If

                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                If Session("ClientDate") IsNot Nothing Then
                    .last_viewed_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                Else
                    .last_viewed_date = DateTime.Now
                End If
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = newFldr.Replace("/", "\")
                .file_name = docName
                ' The stored path is the linked item's own location, not a copy under the target
                ' folder. is_link = 1 marks that difference.
                .file_unc_path = newFldr.Replace("/", "\")
                hdnFileUncPath.Value = .file_unc_path
                .is_link = 1
                Dim doctypeid As String
                If docType = "Folder" Then
                    .is_folder = 1
                    doctypeid = pref_document_type.gf_GetDocType(docType, True)
                Else
                    Dim FileExt As String = System.IO.Path.GetExtension(fileUncPath)
                    .clc_file_ext = FileExt
                    ' The type key is the text after the last dot, so "plan.v2.pdf" gives "pdf". A
                    ' name without a dot is passed whole.
                    If docName.Contains(".") Then
                        doctypeid = pref_document_type.gf_GetDocType(docName.Substring(docName.LastIndexOf(".") + 1), False)
                    Else
                        doctypeid = pref_document_type.gf_GetDocType(docName, False)
                    End If

                End If
                Dim ls_sql As String
                ' When a type id is found, its extension label and icon are copied from
                ' pref_document_type. Otherwise a fixed id is stored and no label is set.
                If doctypeid <> "" Then
                    .clc_file_type_id = Guid.Parse(doctypeid)
                    ls_sql = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    ld_results = New DataTable
                    ld_results = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
                    If ld_results IsNot Nothing Then
                        .clc_file_type = ld_results.Rows(0).Item("ext_type")
                        .clc_file_type_icon = ld_results.Rows(0).Item("clc_image_scaled").ToString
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
            ' The document_project row ties the document to the project and is written only when a
            ' project id exists, after the document itself.
            If clc_project_id <> "" Then
                Dim objdocproject As New document_project()
                With objdocproject
                    .document_project_id = Guid.NewGuid()
                    .document_id = objDoc.document_id
                    .project_id = Guid.Parse(clc_project_id)
                    .ol_client_id = objDoc.ol_client_id
                    .Insert_document_project()
                End With
            End If
            ' ViewState("docId") must be set before AssignDocumentContact, because
            ' fp_UpdateContactDatatable links contacts to that id.
            ViewState("docId") = objDoc.document_id
            AssignDocumentContact()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub InsertAttachMentDocument(ByVal docName As String, ByVal docDate As DateTime, ByVal fileUncPath As String, ByVal docType As String, _
                                    ByVal docFullName As String)
        Try
            Dim clc_project_id As String = ""
            ' Same project rule as fp_SaveLinkeddocs. Each call writes one document row, updates
            ' hdnFileUncPath and replaces ViewState("docId"), so after a folder copy the last item
            ' inserted wins.
            If Hidden_Project_Name.Value <> "|." Then
                clc_project_id = Hidden_Project_Name.Value.Split("|")(0)
            End If
            Dim objDoc As New Document()
            With objDoc
                .document_id = Guid.NewGuid
                .file_name = docName
                If rd_Dateoption.SelectedItem Is Nothing Then
                    rd_Dateoption.Items(0).Selected = True
                End If
                ' Only "0" selects the client date here, but any value other than "1" falls to the
                ' same current-date branch, so an empty option behaves the same way.
                If hdnDateoption.Value = "0" Then
                    If Session("ClientDate") IsNot Nothing Then
                        .document_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .document_date = DateTime.Now
                    End If
                ElseIf hdnDateoption.Value = "1" Then
                    .document_date = docDate
                Else
                    If Session("ClientDate") IsNot Nothing Then
                        .document_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .document_date = DateTime.Now
                    End If
                End If
                .create_date = DateTime.Now
                .modify_date = File.GetLastWriteTime(fileUncPath)
                .description = txt_Description.Text
                .title = docName
                ' The stored path is the containing folder plus the item name, backslashed. For
                ' example "C:\P/Docs" plus "a.pdf" gives "C:\P\Docs\a.pdf".
                Dim newFldr As String = fileUncPath & "/" & docName
                newFldr = newFldr.Replace("/", "\")
                Dim ParentID As String
                Dim ld_results As DataTable
                If clc_project_id <> "" Then
                    ' The parent row is found by the containing folder's path inside the project.
                    ' That only succeeds if that folder was recorded earlier, as fp_SaveAttachDocs
                    ' and getSubFolders do before inserting children.
                    ParentID = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & clc_project_id.Replace("'", "''") & "' AND d.file_unc_path='" & fileUncPath.Replace("/", "\").Replace("'", "''") & "';"
                    ParentID = gf_ExecuteQueryScalar(ParentID, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If ParentID <> "" Then
                        .parent_id = Guid.Parse(ParentID)
                    End If
                    .clc_project_id = Guid.Parse(clc_project_id)
                    .clc_project_number = txt_Project_Number.Text.Trim
                    .clc_project_name = txt_Project_Name.Text.Trim
                End If

                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                If Session("ClientDate") IsNot Nothing Then
                    .last_viewed_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                Else
                    .last_viewed_date = DateTime.Now
                End If
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = newFldr
                .file_name = docName
                .file_unc_path = newFldr
                hdnFileUncPath.Value = .file_unc_path
                ' is_link = 0 marks a real copy under the target folder, unlike fp_SaveLinkeddocs.
                .is_link = 0
                Dim doctypeid As String
                If docType = "Folder" Then
                    doctypeid = pref_document_type.gf_GetDocType(docType, True)
                Else
                    ' The extension comes from the source's full name, while the type key below
                    ' comes from the text after the last dot in docName.
                    Dim FileExt As String = System.IO.Path.GetExtension(docFullName)
                    .clc_file_ext = FileExt
                    If docName.Contains(".") Then
                        doctypeid = pref_document_type.gf_GetDocType(docName.Substring(docName.LastIndexOf(".") + 1), False)
                    Else
                        doctypeid = pref_document_type.gf_GetDocType(docName, False)
                    End If
                End If
                Dim ls_sql As String
                If doctypeid <> "" Then
                    .clc_file_type_id = Guid.Parse(doctypeid)
                    ls_sql = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    ld_results = New DataTable
                    ld_results = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
                    If ld_results IsNot Nothing Then
                        .clc_file_type = ld_results.Rows(0).Item("ext_type")
                        .clc_file_type_icon = ld_results.Rows(0).Item("clc_image_scaled").ToString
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
            If clc_project_id <> "" Then
                Dim objdocproject As New document_project()
                With objdocproject
                    .document_project_id = Guid.NewGuid()
                    .document_id = objDoc.document_id
                    .project_id = Guid.Parse(clc_project_id)
                    .ol_client_id = objDoc.ol_client_id
                    .Insert_document_project()
                End With
            End If
            ViewState("docId") = objDoc.document_id
            AssignDocumentContact()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub getSubFolders(ByVal dirs As String, ByVal fileUncPath As String, ByVal orignialPath As String)
        Try
            Dim dir As New DirectoryInfo(orignialPath)
            Dim directories() As DirectoryInfo
            directories = dir.GetDirectories 'Get the sub directories
            For Each d As DirectoryInfo In directories
                Dim dpath1 As String = d.FullName
                ' Each subfolder is recorded, created and permissioned before its files, so those
                ' files find it as their parent. For example, source A\B\c.txt with target T\A
                ' gives T\A\B first, then T\A\B\c.txt.
                InsertAttachMentDocument(d.Name, d.CreationTime, fileUncPath, "Folder", d.FullName)
                System.IO.Directory.CreateDirectory(fileUncPath & "\" & d.Name)
                Dim nFolder As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(fileUncPath & "\" & d.Name)
                gp_ApplyFolderPermission(nFolder)
                Dim resultsUnc() As String = System.IO.Directory.GetFiles(dpath1)
                For Each dname As String In resultsUnc
                    Dim fil1 As New System.IO.FileInfo(dname)
                    InsertAttachMentDocument(fil1.Name, fil1.CreationTime, nFolder.FullName, "File", fil1.FullName)
                    ' Files are copied with overwrite after their row is written. The recursion
                    ' then descends with the new folder as the target.
                    fil1.CopyTo(nFolder.FullName & "\" & fil1.Name, True)
                Next
                getSubFolders(d.Name, nFolder.FullName, d.FullName)
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Create Quick Doc & All Docs"
    Private Sub fp_SaveFileAllDocument()
        Try
            ' The project id is the part before "|" of the hidden name, and is empty when no
            ' project is chosen.
            Dim clc_project_id As String = Hidden_Project_Name.Value.Split("|")(0)
            Dim objdocumenttemplate As Document
            Dim objdocproject As New document_project()
            Dim ls_sql As String
            Dim parentID As String
            ' The parent node's path (field 2) is read, so the selected node must have a parent.
            ' The template root always gives file nodes one.
            Dim file_unc_path As String = tv.SelectedNode.Parent.Value.Split("^")(2).ToString.Replace("/", "\")
            objdocumenttemplate = New Document
            ' The extension is the text after the first dot. A name without a dot throws, and the
            ' Catch then marks the document unsaved.
            Dim FileExt As String = "." & tv.SelectedNode.Text.Split(".")(1)
            ' The template row is looked up by the selected file's exact backslashed path.
            ls_sql = "SELECT pref_document_template_id,pref_document_type_id,sort_order,file_path_pc,file_name,file_unc_path,clc_file_type_id,macro_created_file " & _
                        "FROM pref_document_template WHERE file_unc_path ='" & tv.SelectedNode.Value.Split("^")(2).Replace("/", "\").Replace("'", "''") & "';"
            Dim dt_result As New DataTable
            dt_result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
            If dt_result.Rows.Count > 0 Then
                With objdocumenttemplate
                    ' Users without the "restricted" right cannot create from templates that
                    ' gf_ValidateDocumentforRestrictUser flags.
                    If Not Security.gf_GetOneSecurity(Security.SecModules.Documents, "restricted") Then
                        If Document.gf_ValidateDocumentforRestrictUser(dt_result.Rows(0)("pref_document_template_id").ToString()) Then
                            Alert.Show("You do not have the Permission for the following \r Documents - Create Restricted Documents")
                            Exit Sub
                        End If
                    End If
                    'In detail view modal dialog box, the menu item that allows the user to add a document to the project should grey-out if there are already any documents from the selected template in the document record. This applies to any documents other than saved e-mail. As examples, the templates ‘Insurance Summary’, Master Agreement’, ‘Project Kickoff Meeting Minutes’ and ‘Team Assignments’ should all be grey’d out if documents using those templates already exist for the selected project. By contrast, the ‘FNMA1003’ template, ‘Client Meeting Minutes’ template and ‘Project Site Meeting Minutes’ remain active even if one or more document using those templates already exist. When the item is grey’d out, a Tool Tip should indicate “This document can only be created one time for a specific project.” 
                    If hdnCheckUniqueDocforProject.Value = "Yes" And clc_project_id <> "" Then
                        If Document.gf_ValidateDocumentUniqueforProject(dt_result.Rows(0)("pref_document_template_id").ToString(), clc_project_id) Then
                            Alert.Show("This document can only be created once for each project")
                            Exit Sub
                        End If
                    End If

                    .document_id = Guid.NewGuid
                    .create_date = DateTime.Now
                    If Session("ClientDate") IsNot Nothing Then
                        .document_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .document_date = DateTime.Now
                    End If
                    If dt_result.Rows(0)("pref_document_type_id").ToString <> "" Then
                        .pref_document_type_id = dt_result.Rows(0)("pref_document_type_id")
                    End If
                    .pref_document_template_id = dt_result.Rows(0)("pref_document_template_id")
                    .description = txt_Description.Text
                    .title = txt_title.Text
                    ' In VB, a Nothing ViewState value equals String.Empty, so the parent lookup
                    ' runs for every project save and is skipped only once CreateContactDocument
                    ' has stored a contact path.
                    If Me.ViewState("contactDocPath") = String.Empty Then
                        Dim pParentpath As String = ViewState("TVProjectNodePath")
                        ls_sql = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & clc_project_id.Replace("'", "''") & "' AND d.file_unc_path='" & pParentpath.Replace("/", "\").Replace("'", "''") & "';"
                        ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        If ls_sql <> "" Then
                            .parent_id = Guid.Parse(ls_sql)
                        End If
                    End If
                    .sort_order = dt_result.Rows(0)("sort_order")
                    .ol_client_id = 1
                    .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                    If Session("ClientDate") IsNot Nothing Then
                        .last_viewed_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .last_viewed_date = DateTime.Now
                    End If
                    .created_by_id = Guid.Parse(Session("gs_user_id"))
                    .modified_by_id = Guid.Parse(Session("gs_user_id"))
                    If txtSequenceNo.Text.Trim <> "" Then
                        .sequence_nr = txtSequenceNo.Text.Trim
                    End If
                    If clc_project_id <> "" Then
                        .clc_project_id = Guid.Parse(clc_project_id)
                    End If
                    .document_status = "Active"
                    .doc_path = dt_result.Rows(0)("file_path_pc")
                    .file_name = dt_result.Rows(0)("file_name")
                    Dim lsParentUncPath As String = dt_result.Rows(0)("file_unc_path").ToString
                    If dt_result.Rows(0)("clc_file_type_id").ToString <> Nothing Then
                        .clc_file_type_id = dt_result.Rows(0)("clc_file_type_id")
                        ' One fixed file type id is swapped for the type derived from the text
                        ' after the first dot of file_name. For example "memo.docx" gives "docx".
                        If .clc_file_type_id = Guid.Parse("00000016-0000-0000-0000-000000000000") Then
                            If .file_name.Contains(".") Then
                                .clc_file_type_id = Guid.Parse(pref_document_type.gf_GetDocType(.file_name.Split(".")(1), False))
                            End If
                        End If
                        ls_sql = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                        Dim ld_results As New DataTable
                        ld_results = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
                        .clc_file_type = ld_results.Rows(0).Item("ext_type")
                        .clc_file_type_icon = ld_results.Rows(0).Item("clc_image_scaled").ToString
                    End If
                    Dim ProjectNamber_Name As String = Nothing
                    If txt_Project_Number.Text.Trim <> "" And txt_Project_Name.Text.Trim <> "" Then
                        ProjectNamber_Name = txt_Project_Number.Text.Trim & "^" & txt_Project_Name.Text.Trim
                    End If

                    If Me.ViewState("contactDocPath") <> Nothing Then
                        ' The new file name comes from Document.getDocumentPrefix. For project
                        ' saves with no posted node path, "CREATEDOC" is passed in its place.
                        .file_unc_path = Me.ViewState("contactDocPath") & "\" & Document.getDocumentPrefix(tv.SelectedNode.Text, txt_title.Text, ProjectNamber_Name, hdnNodePath.Value)
                    Else
                        .file_unc_path = ViewState("TVProjectNodePath") & "\" & Document.getDocumentPrefix(tv.SelectedNode.Text, txt_title.Text, ProjectNamber_Name, If(hdnNodePath.Value <> "", hdnNodePath.Value, "CREATEDOC"))
                    End If
                    hdnFileUncPath.Value = .file_unc_path
                    'End Rule for nomenclature
                    If txt_Project_Number.Text.Trim <> "" Then
                        .clc_project_number = txt_Project_Number.Text.Trim
                        .clc_project_name = txt_Project_Name.Text.Trim
                    End If
                    Dim fileName As String = System.IO.Path.GetFileName(lsParentUncPath)
                    FileExt = System.IO.Path.GetExtension(lsParentUncPath)
                    .clc_file_ext = FileExt
                    ' The row is inserted and contacts assigned before the file copy.
                    ' ViewState("defaultcontactId"), set by fp_UpdateContactDatatable, is
                    ' therefore ready for the merge-field step below.
                    .Insert_document()
                    ViewState("docId") = objdocumenttemplate.document_id
                    AssignDocumentContact()
                    'here copy template file from Tempalte folder to Selected Project Folder in FilecopyTo
                    If FileExt = "" Then
                        'source file path
                        lsParentUncPath = lsParentUncPath & "\" & .file_name
                        'here desti file path
                        If Not System.IO.File.Exists(.file_unc_path) Then
                            System.IO.File.Copy(lsParentUncPath, .file_unc_path)
                        End If
                    Else
                        'here desti file path
                        If Not System.IO.File.Exists(.file_unc_path) Then
                            System.IO.File.Copy(lsParentUncPath, .file_unc_path)
                            ' Merge fields are filled only for templates marked as macro-created
                            ' and only when a new copy was made, using the project, the new
                            ' document, its creator and the default contact.
                            If dt_result.Rows(0)("macro_created_file").ToString = "1" Then
                                Dim objProjectMF As New project_doc_mergefield()
                                objProjectMF.pProjID = clc_project_id
                                objProjectMF.pDocID = objdocumenttemplate.document_id.ToString
                                objProjectMF.pUserID = objdocumenttemplate.created_by_id.ToString
                                If ViewState("defaultcontactId") IsNot Nothing Then
                                    objProjectMF.pContactID = ViewState("defaultcontactId").ToString()
                                End If
                                objProjectMF.gf_ReplaceMergeFields(.file_unc_path)
                            End If
                        End If

                    End If
                    'Update  modify date 
                    .modify_date = File.GetLastWriteTime(.file_unc_path)
                End With
                If clc_project_id <> "" Then
                    objdocproject.document_project_id = Guid.NewGuid()
                    objdocproject.document_id = objdocumenttemplate.document_id
                    objdocproject.project_id = Guid.Parse(clc_project_id)
                    objdocproject.ol_client_id = objdocumenttemplate.ol_client_id
                    objdocproject.Insert_document_project()
                End If
            Else
                ' No template row for the selected path: the label tells the user, and
                ' btn_create_Click then sends no launch script.
                lblDocIsUnsaved.Visible = True
            End If
        Catch ex As Exception
            lblDocIsUnsaved.Visible = True
        End Try
    End Sub
    Private Sub fp_SaveFileQuickDocument()
        Try
            Dim clc_project_id As String = Hidden_Project_Name.Value.Split("|")(0)
            Dim objdocumenttemplate As Document
            Dim objdocproject As New document_project()
            Dim ls_sql As String
            objdocumenttemplate = New Document
            Dim parentID As String
            Dim FileExt As String
            ' The extension is read only from a node text containing a dot. It is replaced below
            ' once the template path is known.
            If tv_quickdocs.SelectedNode.Text.Contains(".") Then
                FileExt = System.IO.Path.GetExtension(tv_quickdocs.SelectedNode.Text)
            End If

            ' Quick-doc nodes carry the template id, so the lookup is by id rather than by path as
            ' in fp_SaveFileAllDocument.
            ls_sql = "SELECT pref_document_template_id,pref_document_type_id,sort_order,file_path_pc," & _
                     "file_name,file_unc_path,clc_file_type_id,macro_created_file " & _
                     "FROM pref_document_template WHERE pref_document_template_id ='" & tv_quickdocs.SelectedNode.Value & "';"
            Dim dt_result As New DataTable
            dt_result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
            If dt_result.Rows.Count > 0 Then
                With objdocumenttemplate
                    If Not Security.gf_GetOneSecurity(Security.SecModules.Documents, "restricted") Then
                        If Document.gf_ValidateDocumentforRestrictUser(dt_result.Rows(0)("pref_document_template_id").ToString()) Then
                            Alert.Show("You do not have the Permission for the following \r Documents - Create Restricted Documents")
                            Exit Sub
                        End If
                    End If
                    'In detail view modal dialog box, the menu item that allows the user to add a document to the project should grey-out if there are already any documents from the selected template in the document record. This applies to any documents other than saved e-mail. As examples, the templates ‘Insurance Summary’, Master Agreement’, ‘Project Kickoff Meeting Minutes’ and ‘Team Assignments’ should all be grey’d out if documents using those templates already exist for the selected project. By contrast, the ‘FNMA1003’ template, ‘Client Meeting Minutes’ template and ‘Project Site Meeting Minutes’ remain active even if one or more document using those templates already exist. When the item is grey’d out, a Tool Tip should indicate “This document can only be created one time for a specific project.” 
                    If hdnCheckUniqueDocforProject.Value = "Yes" And clc_project_id <> "" Then
                        If Document.gf_ValidateDocumentUniqueforProject(dt_result.Rows(0)("pref_document_template_id").ToString(), clc_project_id) Then
                            Alert.Show("This document can only be created once for each project")
                            Exit Sub
                        End If
                    End If
                    .document_id = Guid.NewGuid
                    If Session("ClientDate") IsNot Nothing Then
                        .document_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .document_date = DateTime.Now
                    End If
                    .create_date = DateTime.Now
                    If dt_result.Rows(0)("pref_document_type_id").ToString <> "" Then
                        .pref_document_type_id = dt_result.Rows(0)("pref_document_type_id")
                    End If
                    .pref_document_template_id = dt_result.Rows(0)("pref_document_template_id")
                    .description = txt_Description.Text
                    .title = txt_title.Text
                    ' As in fp_SaveFileAllDocument, the parent lookup runs unless a contact folder
                    ' was stored, and it uses the folder chosen in btn_create_Click.
                    If Me.ViewState("contactDocPath") = String.Empty Then
                        Dim pParentpath As String = ViewState("TVProjectNodePath")
                        ls_sql = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & clc_project_id.Replace("'", "''") & "' AND d.file_unc_path='" & pParentpath.Replace("/", "\").Replace("'", "''") & "';"
                        ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        .parent_id = Guid.Parse(ls_sql)
                    End If
                    .sort_order = dt_result.Rows(0)("sort_order")
                    .ol_client_id = 1
                    .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                    If Session("ClientDate") IsNot Nothing Then
                        .last_viewed_date = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                    Else
                        .last_viewed_date = DateTime.Now
                    End If
                    .created_by_id = Guid.Parse(Session("gs_user_id"))
                    .modified_by_id = Guid.Parse(Session("gs_user_id"))
                    If txtSequenceNo.Text.Trim <> "" Then
                        .sequence_nr = txtSequenceNo.Text.Trim
                    End If
                    If clc_project_id <> "" Then
                        .clc_project_id = Guid.Parse(clc_project_id)
                    End If
                    .document_status = "Active"
                    .doc_path = dt_result.Rows(0)("file_path_pc").ToString.Replace("/", "\")
                    .file_name = dt_result.Rows(0)("file_name")
                    Dim ProjectNamber_Name As String = Nothing
                    If txt_Project_Number.Text.Trim <> "" And txt_Project_Name.Text.Trim <> "" Then
                        ProjectNamber_Name = txt_Project_Number.Text.Trim & "^" & txt_Project_Name.Text.Trim
                    End If
                    If Me.ViewState("contactDocPath") <> Nothing Then
                        .file_unc_path = Me.ViewState("contactDocPath") & "\" & Document.getDocumentPrefix(tv_quickdocs.SelectedNode.Text, txt_title.Text, ProjectNamber_Name, hdnNodePath.Value)
                    Else
                        .file_unc_path = ViewState("TVProjectNodePath") & "\" & Document.getDocumentPrefix(tv_quickdocs.SelectedNode.Text, txt_title.Text, ProjectNamber_Name, If(hdnNodePath.Value <> "", hdnNodePath.Value, "CREATEDOC"))
                    End If
                    ' The whole target path is backslashed before it is stored and copied to.
                    .file_unc_path = .file_unc_path.Replace("/", "\")
                    'End Rule for nomenclature
                    hdnFileUncPath.Value = .file_unc_path
                    If txt_Project_Number.Text.Trim <> "" Then
                        .clc_project_number = txt_Project_Number.Text.Trim
                        .clc_project_name = txt_Project_Name.Text.Trim
                    End If
                    Dim lsParentUncPath As String = dt_result.Rows(0)("file_unc_path").ToString()
                    ' A template without a UNC path copies nothing. Otherwise an extensionless
                    ' path is a folder holding file_name. An existing target is kept.
                    If lsParentUncPath <> "" Then
                        Dim fileName As String = System.IO.Path.GetFileName(lsParentUncPath)
                        FileExt = System.IO.Path.GetExtension(lsParentUncPath)
                        If FileExt = "" Then
                            'source file path
                            lsParentUncPath = lsParentUncPath & "\" & .file_name
                            'here desti file path
                            If Not System.IO.File.Exists(.file_unc_path) Then
                                System.IO.File.Copy(lsParentUncPath, .file_unc_path)
                            End If
                        Else
                            .clc_file_ext = FileExt
                            If Not System.IO.File.Exists(.file_unc_path) Then
                                System.IO.File.Copy(lsParentUncPath, .file_unc_path)
                            End If

                        End If
                    End If
                    ' Here the file is copied before the insert, so the stored modify date is the
                    ' new copy's write time.
                    .modify_date = File.GetLastWriteTime(.file_unc_path)

                    If dt_result.Rows(0)("clc_file_type_id").ToString <> Nothing Then
                        .clc_file_type_id = dt_result.Rows(0)("clc_file_type_id")
                        ls_sql = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                        Dim ld_results As New DataTable
                        ld_results = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
                        .clc_file_type = ld_results.Rows(0).Item("ext_type")
                        .clc_file_type_icon = ld_results.Rows(0).Item("clc_image_scaled").ToString
                    End If
                    .Insert_document()
                End With
                If clc_project_id <> "" Then
                    objdocproject.document_project_id = Guid.NewGuid()
                    objdocproject.document_id = objdocumenttemplate.document_id
                    objdocproject.project_id = Guid.Parse(clc_project_id)
                    objdocproject.ol_client_id = objdocumenttemplate.ol_client_id
                    objdocproject.Insert_document_project()

                End If
                ' Contacts are assigned before merging so that the default contact chosen by
                ' fp_UpdateContactDatatable is passed to the merge-field replacement.
                ViewState("docId") = objdocumenttemplate.document_id
                AssignDocumentContact()
                If dt_result.Rows(0)("macro_created_file").ToString = "1" Then
                    Dim objProjectMF As New project_doc_mergefield()
                    objProjectMF.pProjID = clc_project_id
                    objProjectMF.pDocID = objdocumenttemplate.document_id.ToString
                    objProjectMF.pUserID = objdocumenttemplate.created_by_id.ToString
                    If ViewState("defaultcontactId") IsNot Nothing Then
                        objProjectMF.pContactID = ViewState("defaultcontactId").ToString()
                    End If
                    objProjectMF.gf_ReplaceMergeFields(objdocumenttemplate.file_unc_path)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub tv_quickdocs_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv_quickdocs.SelectedNodeChanged
        ' Quick-doc values are template ids, so the empty tree name makes lf_CheckFileExists look
        ' the template up by id.
        If lf_CheckFileExists(tv_quickdocs.SelectedNode.Value, "") Then
            fp_bindData(tv_quickdocs.SelectedNode.Value, Document.get_DocumentPath(Session("pid"), DocumentType.Project) & tv_quickdocs.SelectedNode.Text)
            'check nodeparentid is null so not needed of projectNameExists and parentid in documentTable
            fp_IsSystemDocument()
        End If
    End Sub
    Private Sub fp_bindData(ByVal docTemplateId As String, ByVal uncpath As String)
        Try
            clearCtrls()
            Dim ls_sql As String
            Dim dt_result As New DataTable
            ' Values longer than a 36-character GUID string are "^"-separated tree values, and
            ' field 2 gives the template path. Shorter values are template ids from the quick-doc
            ' tree.
            If docTemplateId.Length > 36 Then
                ls_sql = "SELECT  file_description,file_title,parent_id,requires_project_data,requires_contact_data,sequence_number,pref_document_template_id,file_unc_path" & _
                        "  FROM pref_document_template WHERE file_unc_path='" & docTemplateId.Split("^")(2).Replace("/", "\").Replace("'", "''") & "';"
            Else
                ls_sql = "SELECT  file_description,file_title,parent_id,requires_project_data,requires_contact_data,sequence_number,pref_document_template_id,file_unc_path" & _
                      "  FROM pref_document_template WHERE pref_document_template_id='" & docTemplateId & "';"
            End If
            dt_result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
            If dt_result IsNot Nothing AndAlso dt_result.Rows.Count > 0 Then
                txt_Description.Text = dt_result.Rows(0)("file_description").ToString
                txt_title.Text = dt_result.Rows(0)("file_title").ToString
                txt_filter.Text = uncpath
                ' Numbering applies only when the template has a non-zero sequence_number. The
                ' proposed number is one more than the highest used across that template's
                ' documents, so a max of 7 gives 8. With no documents it is the template's own
                ' starting number.
                If dt_result.Rows(0)("sequence_number").ToString <> "" AndAlso dt_result.Rows(0)("sequence_number") <> 0 Then
                    txtSequenceNo.Visible = True
                    lblSequenceNo.Visible = True
                    txtSequenceNo.Text = dt_result.Rows(0)("sequence_number").ToString
                    ls_sql = "SELECT MAX(sequence_nr) FROM document WHERE pref_document_template_id='" & dt_result.Rows(0)("pref_document_template_id").ToString() & "';"
                    ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If ls_sql = "" Then
                        ls_sql = "0"
                    End If
                    If CInt(ls_sql) > 0 Then
                        txtSequenceNo.Text = CInt(ls_sql) + 1
                    Else
                        txtSequenceNo.Text = dt_result.Rows(0)("sequence_number").ToString
                    End If
                Else
                    txtSequenceNo.Visible = False
                    lblSequenceNo.Visible = False
                    txtSequenceNo.Text = ""
                End If
                ' The parent id and the "project^contact" requirement flags are kept in hidden
                ' fields. fp_IsSystemDocument, getUncPathForAutoDocs and client script read them.
                hdnSelectedNodeParentId.Value = dt_result.Rows(0)("parent_id").ToString
                hdnFlagRequireData.Value = dt_result.Rows(0)("requires_project_data") & "^" & dt_result.Rows(0)("requires_contact_data")
                If dt_result.Rows(0)("parent_id").ToString <> Nothing Then
                    ls_sql = "SELECT  file_path_pc  FROM pref_document_template WHERE pref_document_template_id='" & dt_result.Rows(0)("parent_id").ToString & "';"
                    ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If ls_sql <> "" Then
                        ' The parent template's PC path is shown with its "\Templates\" segment
                        ' removed.
                        If ls_sql.Contains("\Templates\") = True Then
                            ls_sql = ls_sql.Replace("\Templates\", "")
                        End If
                        txt_assigned_notebook.Text = ls_sql
                    End If
                End If
                lblDocIsUnsaved.Visible = False
                hdnUnsaved.Value = "Saved"
                If Session("ClientDate") IsNot Nothing Then
                    txt_date.Text = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
                Else
                    txt_date.Text = Date.Now()
                End If
            Else
                ' A value that matches no template row marks the selection unsaved, both on the
                ' label and in the hidden field.
                lblDocIsUnsaved.Visible = True
                hdnUnsaved.Value = "Unsaved"
            End If
        Catch ex As Exception
            ' On any error only the date box is refreshed. The fields already cleared by
            ' clearCtrls stay empty.
            If Session("ClientDate") IsNot Nothing Then
                txt_date.Text = Session("ClientDate").Date & " " & DateTime.Now.TimeOfDay.ToString
            Else
                txt_date.Text = Date.Now()
            End If
        End Try
    End Sub
    Private Sub clearCtrls()
        ' Clears only the fields fp_bindData fills from a template, before each new selection.
        txt_assigned_notebook.Text = ""
        txt_Description.Text = ""
        txt_title.Text = ""
        txt_filter.Text = ""
    End Sub
#End Region

#Region "Assigned Contact functions"
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        Try
            Dim ls_projectid As String
            ' The project comes from the hidden project number. In contact mode the fallback is
            ' the query string Projectid before "^". Without either, the dropdown is left as it
            ' is.
            ls_projectid = Hidden_Project_Number.Value.Split("|")(0)
            If ls_projectid = "" Then
                If Session("contactid") IsNot Nothing Then
                    ls_projectid = Request.QueryString("Projectid").Split("^")(0)
                Else
                    Exit Sub
                End If
            End If
            Dim ls_sql As String = ""
            ls_sql = "SELECT contact.contact_id,case when contact_role is null then contact.contact_name " & _
                            "else contact.contact_name + ' - ' + contact_role end as contact_name " & _
                            "FROM project_contact, contact " & _
                            "WHERE project_contact.project_id = '" & ls_projectid.Replace("'", "''") & "' AND project_contact.is_active = 1" & _
                            " AND contact.contact_id = project_contact.contact_id " & _
                            "ORDER BY contact.contact_name "
            ' The query text is kept in ViewState, but nothing on this page reads it back.
            ViewState("_SQLContacts") = ls_sql
            Dim dt As New DataTable
            Dim row As DataRow = dt.NewRow()
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)
            ' A blank first row lets the dropdown start with no contact chosen.
            ' btnAddAllContact_Click skips it because its text is empty.
            row = dt.NewRow()
            row.Item(1) = ""
            row.Item(0) = Guid.Empty
            dt.Rows.InsertAt(row, 0)
            ddlprojectContact.Items.Add("")
            ddlprojectContact.DataSource = dt
            ddlprojectContact.DataTextField = "Contact_Name"
            ddlprojectContact.DataValueField = "contact_id"
            ddlprojectContact.DataBind()
            dt.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub btnAddContact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddContact.Click
        AddTemporaryContact()
    End Sub
    Private Sub AddTemporaryContact()
        Try
            ' The working table is restored from ViewState. Columns are added only the first time,
            ' when the table has no schema yet.
            If Me.ViewState("dt_Contact") IsNot Nothing Then
                dtContact = Me.ViewState("dt_Contact")
            End If
            Dim ls_projectid As String
            ls_projectid = Hidden_Project_Number.Value.Split("|")(0)
            If dtContact.Columns.Count = 0 Then
                dtContact.Columns.Add("document_contact_id", GetType(Guid))
                dtContact.Columns.Add("contact_id", GetType(Guid))
                dtContact.Columns.Add("ol_client_id", GetType(Double))
                dtContact.Columns.Add("document_id", GetType(Guid))
                dtContact.Columns.Add("is_default_contact", GetType(Integer))
                dtContact.Columns.Add("contact_name", GetType(String))
                dtContact.Columns.Add("company_name", GetType(String))
            End If
            Dim dt_result As New DataTable
            Dim strsql As String
            Dim is_defaultcontact As Boolean = False
            ' In contact mode the contact is read alone. Otherwise it is read through the chosen
            ' project's project_contact row, so a contact outside that project returns no row.
            ' Rows(0) then throws, and nothing is added.
            If Session("contactid") IsNot Nothing Then
                strsql = "SELECT contact_name,company_name FROM contact WHERE contact_id='" & hdn_contact.Value.Replace("'", "''") & "';"
            Else
                strsql = "SELECT c.contact_name,c.company_name,isnull(pc.is_default,0)as is_default FROM contact c left outer join project_contact pc on c.contact_id=pc.contact_id WHERE c.contact_id='" & hdn_contact.Value.Replace("'", "''") & "' AND pc.project_id='" & ls_projectid.Replace("'", "''") & "';"
            End If
            dt_result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strsql)
            Dim drow As DataRow = dtContact.NewRow
            drow("document_contact_id") = Guid.NewGuid
            drow("contact_id") = Guid.Parse(hdn_contact.Value)
            ' Default rules: in contact mode the new row is default. The first row of an empty
            ' list is default. Otherwise, if no existing row is default, the first existing row
            ' becomes default and the new row is left unset; if one is, the new row gets 0.
            If Session("contactid") IsNot Nothing Then
                drow("is_default_contact") = 1
            Else
                If dtContact.Rows.Count = 0 Then
                    drow("is_default_contact") = 1
                Else
                    For i As Integer = 0 To dtContact.Rows.Count - 1
                        If dtContact.Rows(i)("is_default_contact") = 1 Then
                            is_defaultcontact = True
                        End If
                    Next
                    If is_defaultcontact = False Then
                        dtContact.Rows(0)("is_default_contact") = 1
                    Else
                        drow("is_default_contact") = 0
                    End If
                End If
            End If
            drow("contact_name") = dt_result.Rows(0)("contact_name")
            drow("company_name") = dt_result.Rows(0)("company_name")
            drow("ol_client_id") = 1
            Dim is_assigned_Contact As Boolean = False
            If dtContact.Rows.Count > 0 Then
                ' A contact already in the list is not added twice. The grid and ViewState are
                ' then left unchanged.
                If dtContact.Select("contact_id='" & hdn_contact.Value & "'").Length > 0 Then
                    is_assigned_Contact = True
                End If
            End If
            If is_assigned_Contact = False Then
                dtContact.Rows.Add(drow)
                If dtContact.Rows.Count > 0 Then
                    grd_Contacts.DataSource = dtContact
                    grd_Contacts.DataBind()
                    hdnIsAssignedContact.Value = "Yes"
                End If
                ' Written back to ViewState only when a row was added, which is what the next
                ' postback restores.
                Me.ViewState("dt_Contact") = dtContact
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub AssignDocumentContact()
        Try
            ' Links the working contacts to the document in ViewState("docId"). Every save method
            ' sets that id just before calling here.
            fp_UpdateContactDatatable()
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddAllContact.Click
        Try
            Dim ls_projectid As String
            ls_projectid = Hidden_Project_Number.Value.Split("|")(0)
            ' Same project fallback as fp_Fill_Project_Contact_Dropdownlist. Without a project the
            ' method exits.
            If ls_projectid = "" Then
                If Session("contactid") IsNot Nothing Then
                    ls_projectid = Request.QueryString("Projectid").Split("^")(0)
                Else
                    Exit Sub
                End If
            End If
            Dim dt_result As New DataTable
            Dim is_defaultcontact As Boolean = False
            Dim strsql As String
            ' The columns are added to the fresh per-request table without restoring ViewState
            ' first, so this list replaces any contacts added earlier.
            dtContact.Columns.Add("document_contact_id", GetType(Guid))
            dtContact.Columns.Add("contact_id", GetType(Guid))
            dtContact.Columns.Add("ol_client_id", GetType(Double))
            dtContact.Columns.Add("document_id", GetType(Guid))
            dtContact.Columns.Add("is_default_contact", GetType(Integer))
            dtContact.Columns.Add("contact_name", GetType(String))
            dtContact.Columns.Add("company_name", GetType(String))
            For i As Integer = 0 To ddlprojectContact.Items.Count - 1
                If ddlprojectContact.Items(i).Text <> "" Then
                    strsql = "SELECT c.contact_name,c.company_name,isnull(pc.is_default,0)as is_default FROM contact c left outer join project_contact pc on c.contact_id=pc.contact_id WHERE c.contact_id='" & ddlprojectContact.Items(i).Value & "' AND pc.project_id='" & ls_projectid.Replace("'", "''") & "';"
                    dt_result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strsql)

                    Dim drow As DataRow = dtContact.NewRow
                    drow("document_contact_id") = Guid.NewGuid
                    drow("contact_id") = Guid.Parse(ddlprojectContact.Items(i).Value)
                    ' Each contact keeps its project default flag, and a missing project_contact
                    ' flag reads as 0 through isnull.
                    drow("is_default_contact") = dt_result.Rows(0)("is_default")
                    drow("contact_name") = dt_result.Rows(0)("contact_name").ToString
                    drow("company_name") = dt_result.Rows(0)("company_name")
                    drow("ol_client_id") = 1
                    If drow("is_default_contact") = 1 Then
                        is_defaultcontact = True
                    End If
                    dtContact.Rows.Add(drow)
                End If
            Next
            If dtContact.Rows.Count > 0 Then
                ' If no project contact is a default, the first one is promoted, so the list
                ' always has a default whenever it has rows.
                If is_defaultcontact = False Then
                    dtContact.Rows(0)("is_default_contact") = 1
                    dtContact.AcceptChanges()
                End If
                grd_Contacts.DataSource = dtContact
                grd_Contacts.DataBind()
                hdnIsAssignedContact.Value = "Yes"
            End If
            Me.ViewState("dt_Contact") = dtContact
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fp_fillAssignedContacts()
        Try
            Dim Str_sql As String = ""
            If Me.ViewState("docId") IsNot Nothing Then
                ' Shows the contacts already stored for ViewState("docId"). Without a docId the
                ' grid is left as it is.
                Str_sql = "SELECT dc.document_contact_id,dc.is_default_contact,c.contact_name,c.company_name FROM document_contact dc INNER JOIN contact c on dc.contact_id=c.contact_id Where dc.document_id='" & Me.ViewState("docId").ToString() & "';"
                Dim dtcont As New DataTable
                dtcont = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), Str_sql)
                grd_Contacts.DataSource = dtcont
                grd_Contacts.DataBind()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub grd_Contacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grd_Contacts.DeleteCommand
        Try
            dtContact = Me.ViewState("dt_Contact")
            Dim drow As List(Of DataRow)
            ' Cell 0 holds the document_contact_id. DefaultIfEmpty gives a one-item list holding
            ' Nothing when there is no match, which is why drow(0) is tested before deleting.
            drow = dtContact.AsEnumerable().Where(Function(r) r.Field(Of Guid)("document_contact_id") = Guid.Parse(e.Item.Cells(0).Text)).DefaultIfEmpty().ToList()
            If drow IsNot Nothing AndAlso drow(0) IsNot Nothing Then
                drow(0).Delete()
            End If
            ' AcceptChanges removes the deleted row from the table, so it is gone from both the
            ' grid and ViewState.
            dtContact.AcceptChanges()
            grd_Contacts.DataSource = dtContact
            grd_Contacts.DataBind()
            Me.ViewState("dt_Contact") = dtContact
            If dtContact.Rows.Count > 0 Then
                hdnIsAssignedContact.Value = "Yes"
            Else
                hdnIsAssignedContact.Value = "No"
            End If
            Dim is_defaultcontact As Boolean = False
            Dim newRow As DataRow = dtContact.NewRow()
            If Session("contactid") IsNot Nothing Then
                newRow("is_default_contact") = 1
            Else
                ' Outside contact mode, if the deleted row was the default, the first remaining
                ' row becomes the default and the grid is bound again.
                If dtContact.Rows.Count > 0 Then
                    For i As Integer = 0 To dtContact.Rows.Count - 1
                        If dtContact.Rows(i)("is_default_contact") = 1 Then
                            is_defaultcontact = True
                        End If
                    Next
                    If is_defaultcontact = False Then
                        dtContact.Rows(0)("is_default_contact") = 1
                        dtContact.AcceptChanges()
                    End If
                    grd_Contacts.DataSource = dtContact
                    grd_Contacts.DataBind()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub btn_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        ' Cancelling removes the uploaded temp folder before the window closes.
        If Me.ViewState("TempDoc") IsNot Nothing Then
            If System.IO.Directory.Exists(Me.ViewState("TempDoc")) Then
                System.IO.Directory.Delete(Me.ViewState("TempDoc"), True)
            End If
        End If
        ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script> window.close();</script>")
    End Sub
    Protected Sub btn_view_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_view.Click
    End Sub
    Protected Sub txt_Project_Name_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Project_Name.TextChanged
        ' Editing the project number or name rebuilds the project-structure tree from the hidden
        ' project name, which client script sets from the autocomplete choice.
        fp_project_docs("Project")
    End Sub
    Protected Sub txt_Project_Number_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Project_Number.TextChanged
        fp_project_docs("Project")
    End Sub

    Protected Sub btnLanchDoc_Click(sender As Object, e As EventArgs) Handles btnLanchDoc.Click
        downLoadFile()
    End Sub
    Public Function ff_DocPath() As String
        Try
            ' Returns the link path with forward slashes for client use. Any exception leaves the
            ' function's default value of Nothing.
            ff_DocPath = CStr(ViewState("DocLinkPath")).Replace("\", "/")
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "update Contact Datatable"
    Private Sub fp_UpdateContactDatatable()
        Try
            Dim objdocumentcontact As New document_contact
            If Me.ViewState("dt_Contact") IsNot Nothing Then
                dtContact = Me.ViewState("dt_Contact")
            End If
            ' Grid row j and table row j are assumed to be the same contact, because the grid is
            ' bound straight from dtContact. The id in cell 0 is checked against the table before
            ' the default checkbox is copied across.
            If dtContact.Rows.Count > 0 Then
                For j As Integer = 0 To grd_Contacts.Items.Count - 1
                    If dtContact.Select("document_contact_id = '" & grd_Contacts.Items(j).Cells(0).Text & "'").Length > 0 Then
                        If CType(grd_Contacts.Items(j).FindControl("chkdefault"), CheckBox).Checked Then
                            dtContact.Rows(j)("is_default_contact") = "1"
                        Else
                            dtContact.Rows(j)("is_default_contact") = "0"
                        End If
                        dtContact.AcceptChanges()
                        ' A document_contact row is inserted only if this contact is not yet
                        ' linked to the document, so saving again does not duplicate links.
                        Dim sql_select_contact As String = "SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & ViewState("docId").ToString() & "' AND dc.contact_id = '" & dtContact.Rows(j)("contact_id").ToString & "'"
                        If CInt(gf_ExecuteQueryScalar(sql_select_contact, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))) = 0 Then
                            objdocumentcontact.document_contact_id = Guid.NewGuid
                            objdocumentcontact.contact_id = dtContact.Rows(j)("contact_id")
                            objdocumentcontact.ol_client_id = 1
                            objdocumentcontact.document_id = Guid.Parse(ViewState("docId").ToString)
                            objdocumentcontact.is_default_contact = dtContact.Rows(j)("is_default_contact")
                            objdocumentcontact.Insert_document_contact()
                            ' The default contact's id is kept for the merge-field step that
                            ' fp_SaveFileAllDocument and fp_SaveFileQuickDocument run after this.
                            If objdocumentcontact.is_default_contact = 1 Then
                                ViewState("defaultcontactId") = objdocumentcontact.contact_id
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Grdcontacts-Asigned contacts"
    Private Sub grd_Contacts_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) _
        Handles grd_Contacts.ItemDataBound
        ' Header and footer items have no checkbox. Only data rows get the client handler.
        If e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Item Or _
          e.Item.ItemType = System.Web.UI.WebControls.ListItemType.AlternatingItem Or _
         e.Item.ItemType = System.Web.UI.WebControls.ListItemType.SelectedItem Then
            If (e.Item.FindControl("chkdefault") IsNot Nothing) Then
                ' Client script lets only one default checkbox stay ticked.
                ' fp_UpdateContactDatatable reads that state on save.
                CType(e.Item.FindControl("chkdefault"), CheckBox).Attributes.Add("onclick", "return SelectOnlyOneCheckboxInGrid('" _
                    & CType(e.Item.FindControl("chkdefault"), CheckBox).ClientID & "');")
            End If
        End If
    End Sub
#End Region

#Region "Filter Code"
    Private Sub chk_Filter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Filter.CheckedChanged
        ff_HandleFilters()
    End Sub
    Private Sub ff_HandleFilters()
        Try
            Dim fFilter As String

            ' Turning the filter off rebuilds both trees from their full queries.
            If chk_Filter.Checked = False Then
                tv.Nodes.Clear()
                tv_quickdocs.Nodes.Clear()
                fp_PopulateRootLevel()
                fp_showquick_docs()
            Else
                fFilter = ""
                ' The WHERE fragment is built from prefix matches. For title "Mem", contains
                ' "site", operator "OR" and a chosen type id X, it reads "file_title LIKE 'Mem%'
                ' OR file_description LIKE 'site%' AND clc_file_type_id LIKE 'X%'", which SQL
                ' evaluates with AND before OR.
                If txt_filter_title.Text.Trim <> String.Empty Then
                    fFilter = "file_title LIKE '" & txt_filter_title.Text.Trim.Replace("'", "''") & "%'"
                    If txtContains.Text.Trim <> String.Empty Then
                        fFilter = fFilter & " " & ddlOperator.Text
                    End If
                End If

                If txtContains.Text.Trim <> String.Empty Then
                    fFilter = fFilter & " file_description LIKE '" & txtContains.Text.Trim.Replace("'", "''") & "%'"
                End If
                If fFilter <> "" Then
                    If ddlTypeFilter.Text <> String.Empty Then
                        fFilter = fFilter & " AND "
                    End If
                End If
                If ddlTypeFilter.Text <> String.Empty Then
                    fFilter = fFilter & " clc_file_type_id LIKE '" & ddlTypeFilter.SelectedItem.Value & "%'"
                End If
                ' An empty fragment equals Nothing in VB. With no criteria, the template root's
                ' children and the quick-doc list are cleared.
                If fFilter = Nothing Then
                    tv.Nodes(0).ChildNodes.Clear()
                    tv_quickdocs.Nodes.Clear()
                Else
                    'Populate the quick docs Tree
                    fp_QuicdocsFilter(fFilter)
                    'Populate the alldocs tree
                    fp_AllDocsFilter(fFilter)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fp_AllDocsFilter(ByVal fFilter As String)
        Try

            Dim FileUncPathList As New List(Of String)
            Dim dt_result As New DataTable
            Dim strsql As String = ""
            Dim fileUncPath As String = ""
            strsql = "SELECT  pref_document_template_id,file_name,file_unc_path FROM pref_document_template WHERE " & _
                     " ol_client_id = 1  AND " & fFilter & _
                     " ORDER  by file_title "
            ' The same filter fragment selects matching templates for client 1, ordered by title.
            dt_result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strsql)
            If dt_result Is Nothing AndAlso dt_result.Rows.Count < 1 Then Exit Sub
            For Each dtrow As DataRow In dt_result.Rows
                FileUncPathList.Add(dtrow("file_unc_path").ToString.Replace("/", "\"))
            Next
            If FileUncPathList.Count < 1 Then
                tv.Nodes(0).ChildNodes.Clear()
                Exit Sub
            End If

            ' The root's children are rebuilt from the filtered paths only. The root node itself
            ' and its value stay as fp_PopulateRootLevel left them.
            tv.Nodes(0).ChildNodes.Clear()
            Dim NewTreeNode As New TreeNode()
            For i As Integer = 0 To FileUncPathList.Count - 1
                If FileUncPathList(i).ToString <> "" Then
                    Dim lsCurDirDelFileName As String = New System.IO.DirectoryInfo(FileUncPathList(i)).Parent.FullName
                    Dim lscurdirname As String = FileUncPathList(i).Remove(FileUncPathList(i).LastIndexOf("\"))
                    Dim lcurDir As New System.IO.DirectoryInfo(lscurdirname)
                    NewTreeNode = New TreeNode()
                    NewTreeNode.Text = lcurDir.Name
                    NewTreeNode.Value = "folder^^" & lcurDir.FullName & "^" & lcurDir.Name & "^" & lcurDir.CreationTime & "^" & "0"
                    ' Files whose containing folder no longer exists are left out of the filtered
                    ' tree.
                    If lcurDir.Exists Then
                        ' A file directly in the root folder goes under the root. Other files are
                        ' grouped under one node per containing folder. For root "C:\T\",
                        ' "C:\T\a.doc" goes to the root, while "C:\T\L\b.doc" and "C:\T\L\c.doc"
                        ' share one node "L".
                        If lscurdirname & "\" = tv.Nodes(0).Value.Split("^")(2) Then
                            Dim lcurfile As New System.IO.FileInfo(FileUncPathList(i).ToString)
                            Dim newfileNode As New TreeNode(lcurfile.Name)
                            newfileNode.Value = "file" & "^" & lcurfile.Extension & "^" & lcurfile.FullName & "^" & lcurfile.Name & _
                                                "^" & lcurfile.CreationTime & "^" & lcurfile.Length
                            tv.Nodes(0).ChildNodes.Add(newfileNode)
                        Else
                            ' When the root is still empty, the folder node is added first. The
                            ' search below then finds it by path and reuses it instead of adding a
                            ' second copy.
                            If tv.Nodes(0).ChildNodes.Count = 0 Then
                                tv.Nodes(0).ChildNodes.Add(NewTreeNode)
                            End If
                            Dim lbFolderFound As Boolean = False
                            For c As Integer = 0 To tv.Nodes(0).ChildNodes.Count - 1
                                Dim curname As String = tv.Nodes(0).ChildNodes(c).Value.Split("^")(2)
                                If curname = lcurDir.FullName And tv.Nodes(0).ChildNodes(c).Value.Split("^")(0) <> "file" Then
                                    NewTreeNode = tv.Nodes(0).ChildNodes(c)
                                    lbFolderFound = True
                                    Exit For
                                End If
                            Next
                            If Not lbFolderFound Then
                                tv.Nodes(0).ChildNodes.Add(NewTreeNode)
                            End If
                            Dim lcurfile As New System.IO.FileInfo(FileUncPathList(i).ToString)
                            Dim newfileNode As New TreeNode(lcurfile.Name)
                            newfileNode.Value = "file" & "^" & lcurfile.Extension & "^" & lcurfile.FullName & "^" & lcurfile.Name & _
                                                "^" & lcurfile.CreationTime & "^" & lcurfile.Length
                            NewTreeNode.ChildNodes.Add(newfileNode)
                        End If
                    End If
                End If
            Next
            ' For the "EMail" type an extra, selected "Emails" node is added under the root.
            If ddlTypeFilter.SelectedItem.Text = "EMail" Then
                Dim newparent As New TreeNode("Emails")
                tv.Nodes(0).ChildNodes.Add(newparent)
                newparent.Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_QuicdocsFilter(ByVal fFilter As String)
        Try
            sqlnative = New SQLNative
            Dim strsql As String = ""
            tv_quickdocs.Nodes.Clear()
            ' Quick docs use the same fragment with the is_quick_doc flag and no colour marking.
            ' The node values are template ids, as in fp_showquick_docs.
            strsql = "SELECT  pref_document_template_id,file_name,file_unc_path FROM pref_document_template WHERE " & _
                     "is_quick_doc =1 AND ol_client_id = 1  AND " & fFilter & _
                     " ORDER  by file_title "
            dataset = sqlnative.ExecuteSqlDataSet(strsql)
            Dim NewTreeNode As New TreeNode
            For Each r In dataset.Tables(0).Rows
                NewTreeNode = New TreeNode()
                NewTreeNode.Text = r("file_name")
                NewTreeNode.Value = r("pref_document_template_id").ToString
                NewTreeNode.Expanded = False
                tv_quickdocs.Nodes.Add(NewTreeNode)
            Next
            dataset = Nothing
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "FileExists or Not"
    Protected Sub cmdFind_Click(ByVal sender As Object, ByVal e As Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' The find button reruns the filter with the current criteria, the same as toggling the
        ' checkbox.
        chk_Filter_CheckedChanged(Nothing, Nothing)
    End Sub
    Private Function lf_CheckFileExists(ByVal pTemplateId As String, Optional ByVal TvName As String = "") As Boolean
        Try
            Dim ls_sql As String
            ' An empty tree name looks the template up by id, and "AllDocs" looks it up by its
            ' exact UNC path. Both wrap the input in gf_CleanString.
            If TvName = "" Then
                ls_sql = "SELECT  file_unc_path FROM pref_document_template WHERE pref_document_template_id= '" & gf_CleanString(pTemplateId) & "';"
            End If
            If TvName = "AllDocs" Then
                ls_sql = "SELECT file_unc_path FROM pref_document_template WHERE file_unc_path= '" & gf_CleanString(pTemplateId) & "';"
            End If
            ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' The result is true only when the template is in the database and its file exists on
            ' disk. The client alert says which of the two checks failed.
            If ls_sql <> "" Then
                If System.IO.File.Exists(ls_sql) Then
                    Return True
                Else
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "docnotexists", "fp_showAlertIfNodocExists('NotPhysical');", True)
                    Return False
                End If
            Else
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "docnotexists", "fp_showAlertIfNodocExists('NotDatabase');", True)
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function CheckNodeIsSaved(ByVal node As System.Web.UI.WebControls.TreeNode, Optional ByVal fileUncPath As String = "", Optional ByVal ProjectDocsStructure As String = "", Optional ByRef dt As DataTable = Nothing) As Boolean
        Try
            ' A node counts as saved when its full path appears in dt. Quotes are doubled for the
            ' Select expression, and an empty or missing table always answers False.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim Rows() As DataRow = dt.Select("file_unc_path = '" & fileUncPath.Replace("'", "''").ToString & "'")
                If Rows IsNot Nothing AndAlso Rows.Length > 0 Then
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
    Private Sub fp_GetFileUNCPaths()
        Try
            Dim strSQL As String
            ' Document and template paths are combined, with forward slashes turned into
            ' backslashes so they compare equal to the backslashed paths from DirectoryInfo and
            ' FileInfo. Union all keeps duplicates, which does not change the Select test in
            ' CheckNodeIsSaved.
            strSQL = "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM document where file_unc_path is not null"
            strSQL = strSQL & " Union all "
            strSQL = strSQL & "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM pref_document_template WHERE file_unc_path is not null;"
            dtUNCPath = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class

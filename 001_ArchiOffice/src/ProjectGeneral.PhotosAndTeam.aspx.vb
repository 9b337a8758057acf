Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls


Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Computes the cash-basis figures. Cost is cost_rate*hours over time_expense rows whose
    ''' completion_image is not like INCOMPLETE. Received is payments, overpayments and qualifying
    ''' retainers minus refunds. Tax is the sum of invoice tax_amount1 and tax_amount2. Profit is
    ''' received minus cost minus tax, and profitability is 1 - cost/(received - tax). Example:
    ''' received 1000, tax 100, cost 450 gives profit 450 and 1 - 450/900 = 50%.
    ''' </summary>
    Private Sub fp_CashCalculations()

        Dim stSQLTotalCost As String
        Dim dblCostToDate As Double
        Dim dblNetBillPlusMarkup As Double
        Dim dblAccuredProfit As Double
        Dim dblProfitability As Double

        stSQLTotalCost = "SELECT SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) " & _
                         "from time_expense " & _
                         "WHERE project_id = '" & Session("pid") & "' " & _
                         "AND completion_image NOT LIKE '%INCOMPLETE%'"

        Dim dblTotalCost As Double
        Dim dtCost As New DataTable
        dtCost = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), stSQLTotalCost)

        ' If there are no rows, or SUM returns NULL because no rows matched, the cost is 0.
        If dtCost.Rows.Count > 0 AndAlso dtCost.Rows(0)(0) IsNot DBNull.Value Then
            dblTotalCost = CType(dtCost.Rows(0)(0), Double)
        Else
            dblTotalCost = 0.0
        End If

        Dim dblReceived As Double
        Dim dtNetBill As New DataTable
        Dim sVar As String
        ' Each item is rounded to 2 places before summing. Other transaction types map to NULL,
        ' which SUM ignores. A retainer counts only when its parent transaction has
        ' flag_payment_from_retainer = 1 and the item is not flagged as a retainer refund.
        Dim stSQLReceived As String = " SELECT SUM ( ROUND( " &
                                 "CASE WHEN T.trans_type = 'Payment' THEN T.amount " &
                                 "WHEN T.trans_type = 'Overpayment' THEN T.amount " &
                                 "WHEN T.trans_type = 'Refund' THEN T.amount * -1 " &
                                 "WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount " &
                                 "ELSE NULL " &
                                 "END ,2))" &
                            " AS 'Payment' FROM  [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE T.project_id = '" & Session("pid").ToString() & "' AND T.ol_client_id = 1 ;"

        dtNetBill = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), stSQLReceived)

        Dim stSQLAccured As String
        Dim dblNetBillAmountPlusMarkup As Decimal

        stSQLAccured = "SELECT  SUM(ISNULL(tax_amount1, 0))+ SUM(ISNULL(tax_amount2, 0)) As NetAccurued " &
            "from invoice WHERE project_id = '" & Session("pid") & "'"

        sVar = gf_ExecuteQueryScalar(stSQLAccured, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' Val reads the leading numeric part of the text. The & "" turns a Nothing result into "",
        ' and Val of "" is 0.
        dblNetBillAmountPlusMarkup = Val(sVar & "")

        If dtNetBill.Rows.Count > 0 AndAlso dtNetBill.Rows(0)(0) IsNot DBNull.Value Then
            dblNetBillPlusMarkup = CType(dtNetBill.Rows(0)(0), Double)
        Else
            dblNetBillPlusMarkup = 0.0
        End If

        Dim CashFlag As Double
        ' The sign of the received amount is kept so that profitability can be flipped when
        ' receipts are negative.
        If dblNetBillPlusMarkup < 0 Then
            CashFlag = -1.0
        Else
            CashFlag = 1.0
        End If
        dblAccuredProfit = dblNetBillPlusMarkup - dblTotalCost - CType(dblNetBillAmountPlusMarkup, Double)

        Dim boolDontNegateMe As Boolean
        ' When nothing has been received, the ratio is forced to 1, so profitability becomes 0%
        ' and no sign flip is applied. If received is non-zero but equals tax, the Double division
        ' gives an infinite value instead of throwing.
        If dblNetBillPlusMarkup = 0.0 Then
            dblProfitability = 1.0
            boolDontNegateMe = True
        Else
            dblProfitability = dblTotalCost / (dblNetBillPlusMarkup - CType(dblNetBillAmountPlusMarkup, Double))
        End If

        dblProfitability = 1.0 - dblProfitability

        ' Example: received -200, tax 0, cost 100 gives a ratio of -0.5. That becomes 1.5, and
        ' multiplying by -1 gives -150%.
        If Not boolDontNegateMe Then
            dblProfitability = dblProfitability * CashFlag
        Else
            boolDontNegateMe = False
        End If

        txtTotalCostToDate.Text = Math.Round(dblTotalCost, 2)
        txtNetBillPlusMarkup.Text = Math.Round(dblNetBillPlusMarkup, 2)
        txtTotalAccuredProfit.Text = Math.Round(dblAccuredProfit, 2)
        txtProfitability.Text = Math.Round(dblProfitability * 100, 2)
        txtProfitability.Text &= "%"
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so switching either way calls refresh.
    ''' </summary>
    Protected Sub radioAccured_CheckedChanged(sender As Object, e As EventArgs) Handles radioAccured.CheckedChanged, radioCash.CheckedChanged
        refresh()
    End Sub

    Protected Sub lnkSaveMisc_Click(sender As Object, e As EventArgs) Handles lnkSaveMisc.Click
        fp_SaveMisc()
    End Sub

    ''' <summary>
    ''' Row cell 0 holds the project_member_id. The checkbox becomes flag_use_for_proposal 1 or 0,
    ''' and the publications grid is then rebound.
    ''' </summary>
    Protected Sub gridTeam_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles gridTeam.ItemCommand
        Try
            If e.CommandName = "Update" Then

                Dim objProjMem As New Project_member
                objProjMem.project_member_id = Guid.Parse(e.Item.Cells(0).Text)

                If CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked = True Then
                    objProjMem.flag_use_for_proposal = 1
                Else
                    objProjMem.flag_use_for_proposal = 0
                End If

                objProjMem.Update_project_member(Guid.Parse(e.Item.Cells(0).Text))

                fp_bindPublications()

            End If
        Catch ex As Exception
            Throw

        End Try
    End Sub


    ''' <summary>
    ''' The "Project Documents" root is always added. If the folder does not exist, the tree has
    ''' only that root. Passing "ProjectDocs" as TreeViewName makes FillChildNodes list folders
    ''' only. Errors are swallowed.
    ''' </summary>
    Private Sub fp_project_docs()
        Try

            Dim basePath As String
            basePath = Document.get_DocumentPath(Session("pid"), DocumentType.Project)
            Dim nodeDesignDocuments As New TreeNode("Project Documents")
            tvProjectStructure.Nodes.Add(nodeDesignDocuments)
            Dim folder As String
            folder = basePath
            If Not System.IO.Directory.Exists(folder) Then
                Exit Sub
            End If
            FillChildNodes(folder, nodeDesignDocuments, "ProjectDocs")
            tvProjectStructure.Nodes(0).Expand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Walks subfolders recursively, depth first. EMAILATTACHMENTS (matched in any case), _Temp and
    ''' Expense_Receipts (matched in exact case) are skipped along with everything beneath them.
    ''' Files are listed only when TreeViewName is empty. An exception stops the walk at that level
    ''' without any message.
    ''' </summary>
    Private Sub FillChildNodes(ByVal pPath As String, ByVal node As TreeNode, Optional ByVal TreeViewName As String = "")
        Try
            Dim dirInfo As New DirectoryInfo(pPath)
            For Each directory As DirectoryInfo In dirInfo.GetDirectories()
                Dim nodeFolder As New TreeNode(directory.Name)
                If nodeFolder.Text.ToUpper = "EMAILATTACHMENTS" Or nodeFolder.Text = "_Temp" Or nodeFolder.Text = "Expense_Receipts" Then
                    Continue For
                End If
                nodeFolder.Text = directory.Name
                ' Folder values split on "^" into six fields, with an empty second field:
                ' "folder", "", full path, name, creation time, "0". File values put the extension
                ' and length in the matching slots.
                nodeFolder.Value = "folder^^" & directory.FullName & "^" & directory.Name & "^" & directory.CreationTime & "^" & "0"
                node.ChildNodes.Add(nodeFolder)
                FillChildNodes(pPath & "\" & directory.Name, nodeFolder, TreeViewName)
                If TreeViewName = "" Then
                    fill_SubChildNodes(directory.FullName, nodeFolder)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Exceptions here are not caught locally; they propagate to FillChildNodes' Catch.
    ''' </summary>
    Private Sub fill_SubChildNodes(ByVal pPath As String, ByVal node As TreeNode)
        Dim dirInfo As New DirectoryInfo(pPath)
        For Each file As FileInfo In dirInfo.GetFiles()
            Dim nodeFiles As New TreeNode(file.Name)
            nodeFiles.Text = file.Name
            nodeFiles.Value = "file^" & file.Extension & "^" & file.FullName & "^" & file.Name & "^" & file.CreationTime & "^" & file.Length
            node.ChildNodes.Add(nodeFiles)
        Next
    End Sub
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            Dim projectId As String
            Dim projectMiscId As String
            projectId = Session("pid")
            Dim nodePath As String

            ' Nothing is saved unless a tree node is selected.
            If (tvProjectStructure.SelectedNode IsNot Nothing) Then

                ' Literal backslashes are stripped first. "*|*" then becomes the path separator,
                ' so "C:*|*Docs*|*Photos" becomes "C:\Docs\Photos". URL decoding comes after that,
                ' and single quotes are doubled to fit inside the SQL literal.
                nodePath = hdnNodePath.Value.Replace("\", "")
                nodePath = nodePath.Replace("*|*", "\")
                nodePath = Server.UrlDecode(nodePath)
                nodePath = nodePath.Replace("'", "''")
            Else
                Exit Sub
            End If
            ' update logic

            projectMiscId = gf_ExecuteQueryScalar("SELECT project_misc.project_misc_id FROM project_misc " &
                                         "WHERE project_misc.project_id = '" & projectId & "' " &
                                         "ORDER BY project_misc.project_misc_id ASC", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            ' The project's first project_misc row by id is updated with the chosen folder's
            ' document_id, or a new row is inserted if none exists. If no document matches the
            ' path, Guid.Parse fails and the alert in the Catch is shown.
            If projectMiscId <> "" Then

                '----------- Update project_misc for photo folder path ------------------' 
                Dim ObjProjMisc As New project_misc(projectMiscId)
                nodePath = gf_ExecuteQueryScalar("SELECT document_id FROM document WHERE file_unc_path ='" & nodePath & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                ObjProjMisc.project_misc_id = Guid.Parse(projectMiscId)
                ObjProjMisc.photo_folder_id = Guid.Parse(nodePath)
                ObjProjMisc.Update_project_misc(Guid.Parse(projectMiscId))
            Else

                nodePath = gf_ExecuteQueryScalar("SELECT document_id FROM document WHERE file_unc_path ='" & nodePath & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                Dim objProjMisc As New project_misc(System.Guid.NewGuid.ToString())
                objProjMisc.project_misc_id = System.Guid.NewGuid

                objProjMisc.project_id = Guid.Parse(projectId)
                objProjMisc.photo_folder_id = Guid.Parse(nodePath)
                objProjMisc.ol_client_id = 1

                objProjMisc.Insert_project_misc()

            End If
            ' The folder id is kept in ViewState so that fp_DeleteDocumentFromGrid can refill the
            ' grid with the same folder after a delete.
            ViewState("ProectPhotoId") = nodePath
            fp_FillProjectPhotoGrid(nodePath)

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "photoFolderError", "alert('The photo folder could not be saved.');", True)

        End Try

    End Sub
    ''' <summary>
    ''' Lists active, non-folder documents of type 'Image' linked to the project through
    ''' document_project. Outside HOST mode, the list is further limited to photos whose parent_id
    ''' equals documentId. Errors are swallowed, leaving the grid's previous binding in place.
    ''' </summary>
    Private Sub fp_FillProjectPhotoGrid(ByVal documentId As String)
        Try
            Dim stSQL As String
            Dim stProjectId As String
            stProjectId = Session("pid").ToString()

            stSQL = "SELECT  d.document_id , d.clc_file_type_icon, d.title as 'Title', d.description,file_unc_path," &
                                "d.clc_file_type ,isNull(d.flag_use,0) as flag_use "
            stSQL = stSQL & "FROM document d,document_project b " &
                               "WHERE d.document_id = b.document_id  and b.project_id = '" & stProjectId & "' " &
                               "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0) AND d.clc_file_type='Image' "

            If Session("Mode") <> "HOST" Then
                stSQL = stSQL & "AND d.parent_id is not null AND d.parent_id='" & documentId & "' ;"
            End If

            Dim dtPhotos As New DataTable
            dtPhotos = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), stSQL)
            gridProjectPhoto.DataSource = dtPhotos
            gridProjectPhoto.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gridProjectPhoto_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles gridProjectPhoto.ItemCommand
        If e.CommandName = "Update" Then
            Dim objDoc As New Document
            objDoc.document_id = Guid.Parse(e.Item.Cells(0).Text)
            ' In VB, True converts to -1, so negating it stores 1 for checked and 0 for unchecked.
            objDoc.flag_use = -(CType(CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked, Integer))
            objDoc.Update_document(objDoc.document_id)

        End If
    End Sub
    ''' <summary>
    ''' For each data row, cell 0 supplies the document id and cell 2 the file path, with
    ''' backslashes turned into forward slashes. hdnDocumentId is overwritten for each row, but each
    ''' row's delete onclick embeds its own encoded "id^path" value. In HOST mode the edit image
    ''' triggers the "downloadphoto" postback handled in Page_Load.
    ''' </summary>
    Private Sub gridProjectPhoto_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridProjectPhoto.ItemDataBound
        If Not e.Item.ItemType = ListItemType.Header And Not e.Item.ItemType = ListItemType.Footer Then
            Dim documentId As String


            documentId = e.Item.Cells(0).Text

            hdnDocumentId.Value = e.Item.Cells(0).Text & "^" & Server.UrlDecode(e.Item.Cells(2).Text.replace("\", "/"))

            hdnDocumentId.Value = System.Web.HttpUtility.UrlEncode(hdnDocumentId.Value)
            Try
                If Session("Mode") = "HOST" Then

                    ''---Download attachment ---'

                    CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "javascript: __doPostBack('downloadphoto', '" & Server.UrlDecode(e.Item.Cells(2).Text.replace("\", "/")) & "')")
                    CType(e.Item.FindControl("lnkEditDoc"), Image).ToolTip = "download photo"

                    CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")


                Else
                    CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('ProjectDocumentInfoView.aspx?docId=" & documentId & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');")
                    ' Outside HOST mode, a "0" at DocSec position 0 replaces the delete action
                    ' with a security message.
                    If Session("DocSec")(0) = "0" Then
                        CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document');return false;")
                    Else
                        CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")
                    End If

                End If
            Catch ex As Exception
                ' If anything above throws, the delete image still receives the BtnCallType
                ' handler.
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")
            End Try


        End If
    End Sub
    ''' <summary>
    ''' Rows with node_has_children "1" get the gridBasicServices1 child grid, filled with rows
    ''' whose parent_id is this row's project_phase_id. Deeper levels are handled by
    ''' gridBasicServicesN_RowBound.
    ''' </summary>
    Private Sub gridBasicServices_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridBasicServices.RowDataBound
        If e.Row.DataItem IsNot Nothing Then
            If e.Row.DataItem("node_has_children") & "" = "1" Then

                Dim gridBasicServices1 As GridView = CType(e.Row.FindControl("gridBasicServices1"), GridView)
                gridBasicServices1.DataSource = ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
                gridBasicServices1.DataBind()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps maxLength - 3 characters and appends " ...", which is 4 characters, so "abcdefghij"
    ''' with a limit of 8 becomes "abcde ...", 9 characters long. A limit below 3 gives Mid a
    ''' negative length, which throws.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            TruncateString = Mid(strText, 1, maxLength - 3) + " ..."
        Else
            TruncateString = strText
        End If
    End Function
    ''' <summary>
    ''' The id of the next nested grid comes from incrementing the sender's last digit:
    ''' "gridBasicServices1" becomes "gridBasicServices2". Replace changes every occurrence of that
    ''' digit in the id. A non-digit last character makes CDbl throw.
    ''' </summary>
    Public Sub gridBasicServicesN_RowBound(sender As Object, e As GridViewRowEventArgs)
        If e.Row.DataItem IsNot Nothing Then
            Dim id As String = CType(sender, GridView).ID
            Dim cNum As String = id.Substring(id.Length - 1, 1)

            id = id.Replace(cNum, CStr(CDbl(cNum) + 1))

            If e.Row.DataItem("node_has_children") & "" = "1" Then

                Dim gridBasicServices As GridView = CType(e.Row.FindControl(id), GridView)
                gridBasicServices.DataSource = ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
                gridBasicServices.DataBind()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as the basic-services grid, but keys children on project_job_code_id and
    ''' calls ff_GridSource with False.
    ''' </summary>
    Private Sub gridAdditionalServices_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridAdditionalServices.RowDataBound
        If e.Row.DataItem IsNot Nothing Then
            If e.Row.DataItem("node_has_children") & "" = "1" Then

                Dim gridAdditionalServices1 As GridView = CType(e.Row.FindControl("gridAdditionalServices1"), GridView)
                gridAdditionalServices1.DataSource = ff_GridSource(False, "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'")
                gridAdditionalServices1.DataBind()

            End If
        End If
    End Sub
    Public Sub gridAddlServicesN_RowBound(sender As Object, e As GridViewRowEventArgs)
        If e.Row.DataItem IsNot Nothing Then
            Dim id As String = CType(sender, GridView).ID
            Dim cNum As String = id.Substring(id.Length - 1, 1)

            id = id.Replace(cNum, CStr(CDbl(cNum) + 1))

            If e.Row.DataItem("node_has_children") & "" = "1" Then

                Dim gridAdditionalServices As GridView = CType(e.Row.FindControl(id), GridView)
                gridAdditionalServices.DataSource = ff_GridSource(False, "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'")
                gridAdditionalServices.DataBind()

            End If
        End If
    End Sub
    ''' <summary>
    ''' hdnActiveInactive holds "^"-separated project_contact ids. "Active" stores 1; any other
    ''' value stores 0. One object is reused for each id, and empty entries are skipped, so "a^b^"
    ''' updates two contacts.
    ''' </summary>
    Private Sub fp_ActiveInactiveTeam(Type As String)
        Try
            Dim objContact As New project_contact
            Dim intActiveInactiveFlag As Integer

            If Type = "Active" Then
                intActiveInactiveFlag = 1
            ElseIf Type = "InActive" Then
                intActiveInactiveFlag = 0
            End If


            Dim arrinActive() As String = hdnActiveInactive.Value.Split("^")
            For i As Integer = 0 To arrinActive.Length - 1
                If arrinActive(i) <> "" Then
                    objContact.is_active = CType(intActiveInactiveFlag, Int16?)
                    objContact.project_contact_id = Guid.Parse(arrinActive(i))
                    objContact.Update_project_contact(objContact.project_contact_id)

                End If
            Next

            ' Split always returns at least one element. An empty field gives a single "" entry
            ' and skips the rebind.
            If arrinActive.Length <= 1 And arrinActive(0) = "" Then
                Exit Sub
            End If

            fb_bindGridContact()

        Catch ex As Exception
            Throw

        End Try


    End Sub

    Protected Sub btnActive_Click(sender As Object, e As EventArgs) Handles btnActive.Click
        fp_ActiveInactiveTeam("Active")

    End Sub

    Protected Sub btniInactive_Click(sender As Object, e As EventArgs) Handles btniInactive.Click
        fp_ActiveInactiveTeam("InActive")
    End Sub

    ''' <summary>
    ''' Swaps two sort positions. The contact currently at intNewSortOrder moves to intOldSortOrder,
    ''' then the given contact takes intNewSortOrder. For "3,1,x", the contact at 1 moves to 3 and
    ''' contact x moves to 1. Run in the other order, the first update would also catch contact x.
    ''' Errors are swallowed, and the grid is not rebound when they occur.
    ''' </summary>
    Private Sub fnUpdateSortOrderForProjectContact(ByVal intOldSortOrder As Integer, intNewSortOrder As Integer, strOldContactId As String)

        Try
            Dim strSqlQuery As String

            strSqlQuery = "UPDATE project_contact SET sort_order='" & intOldSortOrder & "' WHERE project_id='" & Session("pid") & "' " & _
                          "AND sort_order ='" & intNewSortOrder & "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlQuery)

            strSqlQuery = "UPDATE project_contact SET sort_order='" & intNewSortOrder & "' WHERE project_id='" & Session("pid") & "' " & _
                       "AND project_contact_id='" & strOldContactId & "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlQuery)

            fb_bindGridContact()
        Catch ex As Exception

        End Try
    End Sub


End Class

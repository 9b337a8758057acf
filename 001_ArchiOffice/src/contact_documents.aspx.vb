Option Explicit On 
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
''' <summary>
''' Page that lists the documents linked to the contact held in Session("ContactId"). It supports
''' type, project and creator filters, paging, a per-user sort order saved in settings, and deletion
''' of a document link or of the whole document.
''' </summary>
Public Class contact_documents
    Inherits System.Web.UI.Page

    Dim dt As DataTable = Nothing
    Dim dr As DataRow = Nothing
    ''' <summary>
    ''' Shared query buffer. fp_GetContactDocuments and fp_populatefilterdropdowns each assign it
    ''' afresh before appending filters, so no text carries over between calls.
    ''' </summary>
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet
    ''' <summary>
    ''' Recreated at the start of each query method rather than kept from an earlier request.
    ''' </summary>
    Dim sqlnative As SQLNative
    Dim l_dtrow As DataRow

    Private sql_data As String = String.Empty

#Region "Page_Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired. The
        ' timeout text is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Register javascript objects
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        'Sort variable
        If Not Page.IsPostBack Then Me.ViewState("orderby") = "description ASC"

        ' Order matters on first load. fp_getGridSortOrder may replace the "description ASC"
        ' default before the grid is first queried, and the colour-scheme flag must be in
        ' ViewState before ItemDataBound reads it.
        If Not Page.IsPostBack Then
            Me.ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)

            'Retrieving sort order from DB if it exists
            fp_getGridSortOrder()

            getAssignedProject()
            fp_GetContactDocuments()
            fp_populatefilterdropdowns()
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Documents", CStr(Session("Contactid")))
        End If


        ' Runs on every request because attributes added to ListItems are not kept in view state.
        ' The Title attribute lets a long project name show in full on hover.
        If Not DDproj Is Nothing Then
            For Each item As ListItem In DDproj.Items
                item.Attributes.Add("Title", item.Text)
            Next
        End If
        If Page.IsPostBack Then
            ' The posted value under postEventSourceID names a client action. "Link" removes only
            ' the contact link, "Both" also removes the records and the file on disk, and
            ' "ReBindGrid" just re-queries the grid.
            If Not (IsNothing(Request.Form(postEventSourceID))) Then
                If Request.Form(postEventSourceID).Trim() = "Link" Or Request.Form(postEventSourceID).Trim() = "Both" Then
                    fp_DeleteDocumentFromGrid(Request.Form(postEventSourceID).Trim())
                End If
                If Request.Form(postEventSourceID).Trim() = "ReBindGrid" Then
                    fp_GetContactDocuments()
                End If
            End If
        End If
    End Sub
#End Region
#Region "Function"
    ''' <summary>
    ''' Passes the path held in hdnStoreDocPath to Document.gf_DownloadFile. Any exception is
    ''' swallowed, so a failed download leaves the page as it is.
    ''' </summary>
    Private Sub downLoadFile()
        Try
            Dim ls_ClientFileName As String = hdnStoreDocPath.Value
            Document.gf_DownloadFile(Me, ls_ClientFileName, "")

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Permission, id parsing and delete failures all end in the Finally block. Even the early Exit
    ''' Sub still rebinds the grid there, so the user always sees the current list.
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)
        Try


            Dim newDocument As New Document
            Dim document_project As New document_project
            Dim document_contact As New document_contact

            If Session("SecContact")(5).ToString <> "1" Then Exit Sub ' no Documents delete right, as ItemDataBound shows it
            ' hdnDocumentId holds "documentId^encodedPath" as written in ItemDataBound. Only the
            ' part before the first "^" is used as the id.
            Dim doc_Id As String = hdnDocumentId.Value.Split("^")(0)
            ' The UNC path is looked up before any of the deletes below run.
            Dim docFileUNCpath As String = Document.getdocFileUNCPath(doc_Id, False, "")
            If DocType.ToUpper() = "LINK" Then
                ' Link mode passes the document id, the current contact id and the "CONTACT"
                ' scope. The document itself and its other links are left alone.
                Document.Delete_document_Link(Guid.Parse(doc_Id), Guid.Parse(Session("ContactId").ToString()), "CONTACT")
            Else
                ' Guid.Parse throws on a malformed id. The empty Catch absorbs that and Finally
                ' still rebinds.
                newDocument.Delete_document(Guid.Parse(doc_Id))
                document_project.Delete_document_project(Guid.Parse(doc_Id), doc_Id)
                document_contact.Delete_document_contact(Guid.Parse(doc_Id), doc_Id)
                ' The document and link rows are removed for any type other than "Link", but the
                ' physical file is deleted only for "Both", and only when it exists.
                If DocType = "Both" Then
                    If System.IO.File.Exists(docFileUNCpath) Then
                        System.IO.File.Delete(docFileUNCpath)
                    End If
                End If ' DocType="Both"
            End If

        Catch ex As Exception

        Finally
            fp_GetContactDocuments()
        End Try

    End Sub
    ''' <summary>
    ''' Only when exactly one active project is linked to the contact does hdnProjectId get
    ''' "project_id^project_number^project_name". With zero or several projects, the hidden field
    ''' keeps its previous value.
    ''' </summary>
    Private Sub getAssignedProject()
        Dim ls_SQL As String = "SELECT p.project_name,p.project_id,p.project_number FROM project p INNER JOIN Project_contact pc on p.project_id=pc.project_id where p.status='Active' AND pc.contact_id='" & Session("ContactId") & "'"
        Dim project_table As New DataTable
        project_table = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_SQL)
        If ((Not project_table Is Nothing) AndAlso (project_table.Rows.Count > 0) AndAlso (project_table.Rows.Count = 1)) Then
            hdnProjectId.Value = project_table.Rows(0).Item("project_id").ToString & "^" & project_table.Rows(0).Item("project_number") & "^" & project_table.Rows(0).Item("project_name")
        End If
    End Sub
    ''' <summary>
    ''' Builds and runs the grid query from the contact, client, filters, creator restriction and
    ''' ViewState orderby. When Session("ContactId") is empty, the grid is not rebound at all.
    ''' </summary>
    Private Sub fp_GetContactDocuments()
        sqlnative = New SQLNative

        If Session("ContactId") IsNot Nothing AndAlso Session("ContactId") & "" <> "" Then

            ' Folders and attachments (NULL or 0 flags count as neither) are excluded. A missing
            ' document type falls back to the Close.gif icon, and style 101 formats the date as
            ' month/day/four-digit year.
            ls_SQL = "SELECT d.document_id, isNull(pdt.clc_image_scaled,'../AO_Images/Close.gif')as clc_file_type_icon," &
              "c.clc_user_name, DC.document_contact_id, d.title," & _
              "isnull(d.description,'')as description," & _
              "d.clc_file_type,d.clc_file_type_id,d.clc_project_id,d.file_unc_path," & _
              " CONVERT(VARCHAR(10), d.document_date,101)  as c_date,d.clc_project_number,d.clc_project_name,c.created_by_id" & _
              " from document d inner join document_contact DC on d.document_id=DC.document_id left join [user_table] c  " & _
              " on d.created_by_id = c.user_id  " & _
              " and dc.ol_client_id = 1 Left join pref_document_type pdt on d.clc_file_type_id =pdt.pref_document_type_id where (d.is_folder IS NULL or d.is_folder = 0) and (d.is_attachment IS NULL or d.is_attachment = 0) AND DC.contact_id='" & Session("ContactId").ToString & "' and d.ol_client_id = " & Session("gs_ol_client").ToString & ""
            Dim dt As DataTable

            ' Index 0 is the blank item inserted by fp_populatefilterdropdowns, so only a real
            ' choice adds a condition. Type and creator match on the displayed text, while project
            ' matches on the item value (the project id). Single quotes are doubled.
            If DDType.SelectedIndex > 0 Then
                ls_SQL &= " AND clc_file_type='" & DDType.SelectedItem.Text.Replace("'", "''") & "'"
            End If

            If DDproj.SelectedIndex > 0 Then
                ls_SQL &= " AND clc_project_id='" & DDproj.SelectedItem.Value.ToString.Replace("'", "''") & "'"
            End If

            If ddcreatedby.SelectedIndex > 0 Then
                ls_SQL &= " AND c.clc_user_name='" & ddcreatedby.SelectedItem.Text.Replace("'", "''") & "'"
            End If

            ' Without the view-all right (SecContact element 6 not "1"), the list is limited to
            ' documents the current user created.
            If Session("SecContact")(6).ToString <> "1" Then
                ls_SQL &= " AND d.created_by_id ='" & Session("gs_user_id").ToString & "'"
            End If

            ' The sort clause comes straight from ViewState, for example "title DESC" as set by
            ' fp_Sort, or the saved value restored by fp_getGridSortOrder.
            ls_SQL += " ORDER BY " & Me.ViewState("orderby") & ""

            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                gridDocument.DataSource = dt
                ' A DataBind failure, such as a CurrentPageIndex left past the last page after a
                ' filter shrank the result, is retried from page 0.
                Try
                    gridDocument.DataBind()
                Catch ex As Exception
                    gridDocument.CurrentPageIndex = 0
                    gridDocument.DataBind()
                End Try

                'TktNo:4270
                If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                    ' If the bound page produced no items, ShowNoResultFoundDatagrid is given the
                    ' bound table, the grid and the message to display.
                    If gridDocument.Items.Count <= 0 Then
                        Dim objcontact As New Contact
                        objcontact.ShowNoResultFoundDatagrid(CType(gridDocument.DataSource, DataTable), gridDocument, "No documents for this contact!")
                    End If
                End If

                'end TktNo:4270
                dt = Nothing
            Else
                ' A Nothing or empty table is bound as is, which clears the grid.
                gridDocument.DataSource = dt
                gridDocument.DataBind()
            End If
            
        End If
    End Sub

    ''' <summary>
    ''' Passes the bound data source to TypeHelper.gf_SetSessionListID with column document_id,
    ''' session key DocumentIDs and a comma separator. Any failure is ignored so binding proceeds.
    ''' </summary>
    Private Sub gridDocument_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridDocument.DataBinding
        Try
            With gridDocument
                TypeHelper.gf_SetSessionListID(.DataSource, "document_id", "DocumentIDs", ",")
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub gridDocument_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDocument.ItemCommand
    End Sub

    ''' <summary>
    ''' Each filter change re-queries with all three dropdowns applied together. Paging stays at the
    ''' current index unless binding fails.
    ''' </summary>
    Private Sub DDType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDType.SelectedIndexChanged
        fp_GetContactDocuments()
    End Sub

    Private Sub DDproj_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDproj.SelectedIndexChanged
        fp_GetContactDocuments()
    End Sub

    Private Sub ddcreatedby_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddcreatedby.SelectedIndexChanged
        fp_GetContactDocuments()
    End Sub


    ''' <summary>
    ''' Fills the type, project and creator dropdowns. Each query UNIONs documents reached through a
    ''' project of the contact with documents linked directly to the contact, excluding folders and
    ''' limited to the client. UNION drops duplicate rows.
    ''' </summary>
    Private Sub fp_populatefilterdropdowns()
        sqlnative = New SQLNative

        If Session("ContactId") IsNot Nothing AndAlso Session("ContactId") & "" <> "" Then
            ls_SQL = "  select a.clc_file_type ,a.clc_file_type_id from document a inner join document_project b" & _
            " on a.document_id = b.document_id "
            Dim dt As DataTable
            ls_SQL &= " inner join project c on b.project_id = c.project_id and c.contact_id ='" & Session("ContactId").ToString & "' "
            ls_SQL &= " where a.clc_file_type != 'Folder'"
            ls_SQL &= " AND a.ol_client_id =" & Session("gs_ol_client").ToString & " "
            ls_SQL &= " union "
            ls_SQL &= " select a.clc_file_type,a.clc_file_type_id  from document a inner join document_contact b " & _
             " on a.document_id = b.document_id "
            ls_SQL &= " and b.contact_id ='" & Session("ContactId").ToString & "'  where a.clc_file_type != 'Folder'" & _
             " and a.ol_client_id =" & Session("gs_ol_client").ToString & " order by clc_file_type asc  "

            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)

            ' The blank first item is added only when rows come back. With no rows, the dropdown
            ' keeps its earlier items.
            If dt.Rows.Count > 0 Then
                DDType.DataSource = dt
                DDType.DataTextField = dt.Columns("clc_file_type").ToString
                DDType.DataValueField = dt.Columns("clc_file_type_id").ToString
                DDType.DataBind()
                ' CType("0", Integer) is 0. The blank entry at index 0 is what
                ' fp_GetContactDocuments reads as "no filter".
                DDType.Items.Insert(CType("0", Integer), "")
                ls_SQL = String.Empty
                dt = Nothing
            End If

            ' Project entries display as "number: name", for example "1024: Library", with the
            ' project id as the value used in the grid filter.
            ls_SQL = "  select a.clc_project_number + ': ' + a.clc_project_name as display_column,a.clc_project_id from document a "
            ls_SQL &= " inner join document_project b on a.document_id = b.document_id "
            ls_SQL &= " inner join project c on b.project_id = c.project_id and c.contact_id ='" & Session("ContactId").ToString & "' where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " "
            ls_SQL &= " union "
            ls_SQL &= " select  a.clc_project_number + ': ' + a.clc_project_name as display_column,a.clc_project_id from document a "
            ls_SQL &= " inner join document_project b on a.document_id = b.document_id "
            ls_SQL &= " inner join project c on b.project_id = c.project_id "
            ls_SQL &= " inner join document_contact d on d.contact_id ='" & Session("ContactId").ToString & "' where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " order by display_column "
            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)

            If dt.Rows.Count > 0 Then

                DDproj.DataSource = dt
                DDproj.DataTextField = dt.Columns("display_column").ToString
                DDproj.DataValueField = dt.Columns("clc_project_id").ToString
                DDproj.DataBind()
                DDproj.Items.Insert(CType("0", Integer), "")
                ls_SQL = String.Empty
                dt = Nothing
            End If

            ' Creator entries use the user name as text. The grid filter matches on that text, not
            ' on created_by_id.
            ls_SQL = "  select  c.clc_user_name, a.created_by_id from document a " & _
           " inner join document_project b  on a.document_id = b.document_id "
            ls_SQL &= " inner join [user_table] c  on a.created_by_id = c.user_id inner join project d  on b.project_id = d.project_id and d.contact_id = '" & Session("ContactId").ToString & "' "
            ls_SQL &= "  where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " "
            ls_SQL &= " union "
            ls_SQL &= " select  c.clc_user_name, a.created_by_id from document a "
            ls_SQL &= " inner join document_contact b on a.document_id = b.document_id  and b.contact_id = '" & Session("ContactId").ToString & "' "
            ls_SQL &= " inner join [user_table] c  on a.created_by_id = c.user_id  "
            ls_SQL &= " where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " order by clc_user_name asc "

            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                ddcreatedby.DataSource = dt
                ddcreatedby.DataTextField = dt.Columns("clc_user_name").ToString
                ddcreatedby.DataValueField = dt.Columns("created_by_id").ToString
                ddcreatedby.DataBind()
                ddcreatedby.Items.Insert(CType("0", Integer), "")
                ls_SQL = String.Empty
                dt = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Re-enables the action strip, deletes through Contact.DeletedocumentDetail with the id in
    ''' ViewState("doc_id"), hides the confirmation panel and re-queries. Guid.Parse throws if that
    ''' value is absent or malformed.
    ''' </summary>
    Private Sub cmdDeletedocumentboth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeletedocumentboth.Click
        Dim l_objContact As New Contact
        Me.pnlactionstrip.Enabled = True
        l_objContact.DeletedocumentDetail(Guid.Parse(Me.ViewState("doc_id")))
        Me.PanelDeletedocumentAlert.Visible = False
        fp_GetContactDocuments()
    End Sub

    ''' <summary>
    ''' Dismisses the confirmation panel and restores the action strip without changing data.
    ''' </summary>
    Private Sub cmdPnlDeletedocumentcancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlDeletedocumentcancel.Click
        Me.PanelDeletedocumentAlert.Visible = False
        Me.pnlactionstrip.Enabled = True
    End Sub
    ''' <summary>
    ''' Performs the same steps as cmdDeletedocumentboth_Click.
    ''' </summary>
    Private Sub cmdPnlDeletedocumentlink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlDeletedocumentlink.Click
        Dim l_objContact As New Contact
        Me.pnlactionstrip.Enabled = True
        l_objContact.DeletedocumentDetail(Guid.Parse(Me.ViewState("doc_id")))
        Me.PanelDeletedocumentAlert.Visible = False
        fp_GetContactDocuments()
    End Sub

    ''' <summary>
    ''' Grid cell 0 carries the document id and cell 1 the file path, read per row. Pager and
    ''' separator items also pass the header/footer test.
    ''' </summary>
    Protected Sub gridDocument_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDocument.ItemDataBound
        Dim _iSort As Integer
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim docId As String = e.Item.Cells(0).Text
            Dim doFilepath As String = e.Item.Cells(1).Text
            If Me.ViewState(("ShowDocColorScheme")) = True Then
                ' DataGrid renders an empty cell as "&nbsp;". Only a real path is checked, and the
                ' row turns red when that file is not found from the web server.
                If doFilepath <> "" And doFilepath <> "&nbsp;" Then
                    If IO.File.Exists(doFilepath) Then

                    Else
                        e.Item.Style.Add("color", "red")
                    End If
                End If
            End If
            ' The path is URL-encoded before being placed in the docPath query string of the info
            ' window.
            doFilepath = System.Web.HttpUtility.UrlEncode(doFilepath)
            ' Rows whose hidden doctype is "EMAIL" open the email info window. All other rows open
            ' the project document info view.
            If Not e.Item.FindControl("doctype") Is Nothing AndAlso CType(e.Item.FindControl("doctype"), HiddenField).Value.ToUpper() = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Attributes.Add("onclick", "window.open('../DocumentManagement/EmailInfo.aspx?Id=" & docId & "&Page=Contact&cancel=contact_documents.aspx&requestFrom=../Contact/ContactEdit.aspx?ContactId=" & Session("ContactId") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5');")
            Else
            CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../Project/ProjectDocumentInfoView.aspx?docId=" & docId & "&Page=Contact&cancel=contact_documents.aspx&requestFrom=../Contact/ContactEdit.aspx?ContactId=" & Session("ContactId") & "&docPath=" & doFilepath.Replace("\", "/") & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');")
            End If

            ' An all-zero GUID row turns the delete button into a save button: CommandName
            ' "Update", a disk icon and no client script.
            If e.Item.Cells(0).Text = "00000000-0000-0000-0000-000000000000" Then

                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).CommandName = "Update"
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).ImageUrl = "~/imagescss/icons_Small/bullet_disk.png"
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).OnClientClick = ""
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).ToolTip = "Save this file"
            Else
                ' hdnDocumentId is overwritten for each row, so after binding it holds the last
                ' row's value. Each row's own "id^path" reaches the client through its BtnCallType
                ' argument.
                hdnDocumentId.Value = docId & "^" & doFilepath
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" + hdnDocumentId.Value + "');return false;")
            End If 'Row 0 

            ' When the first row of the data source has a null document_id, the edit, delete and
            ' link icons of this item are hidden.
            If IsDBNull(CType(gridDocument.DataSource, DataTable).Rows(0)(0)) Then
                CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Visible = False
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Visible = False
                CType(e.Item.FindControl("lnkimg"), ImageButton).Visible = False
            End If

        End If
        ' Every cell except column 3 gets a "Sort by <header text>" tooltip. This includes header
        ' and footer items.
        For _iSort = 0 To gridDocument.Columns.Count - 1 Step 1
            If _iSort <> 3 Then
                Dim toolTipText As String = "Sort by " & gridDocument.Columns(_iSort).HeaderText

                e.Item.Cells(_iSort).ToolTip = toolTipText
            End If
        Next _iSort
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            ' Without the delete right, the button's onclick shows the security message and
            ' returns false, matching the server-side check in fp_DeleteDocumentFromGrid.
            If Session("SecContact")(5).ToString <> "1" Then
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Documents'); return false;")
            End If

        End If
    End Sub


#End Region
    ''' <summary>
    ''' The new page index must be set before re-querying, since fp_GetContactDocuments binds using
    ''' CurrentPageIndex.
    ''' </summary>
    Private Sub gridDocument_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDocument.PageIndexChanged
        Me.gridDocument.CurrentPageIndex = e.NewPageIndex
        fp_GetContactDocuments()
    End Sub

    Private Sub gridDocument_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDocument.SortCommand
        fp_Sort(e)
    End Sub

    ''' <summary>
    ''' Clicking the same column toggles direction: "title ASC", then "title DESC", then "title
    ''' ASC". Clicking a different column always starts at ASC.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As DataGridSortCommandEventArgs)

        ' Determine whether last sort is same as current sort.  If so, reverse the sort direction.
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then

            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("orderby") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("orderby") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("orderby") = e.SortExpression.ToString & " ASC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "ASC"
        End If
        Dim ls_sortIndex As String
        Dim ls_ColName As String
        Dim ls_ColValue As String
        Dim _iSort As Integer
        ' Column 0 is skipped. The clicked column's header class cycles from its own current value
        ' (NoSort or ASC to DESC, DESC to ASC), and every other sortable column resets to
        ' gridHeaderNoSort.
        For _iSort = 1 To gridDocument.Columns.Count - 1 Step 1

            If Not gridDocument.Columns(_iSort).SortExpression = "" Then
                If e.SortExpression = gridDocument.Columns(_iSort).SortExpression Then
                    If gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_sortIndex = _iSort & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_sortIndex = _iSort & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    ElseIf gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderSortASC"
                        ls_sortIndex = _iSort & "|" & "gridHeaderSortASC"
                        Me.ViewState("sSortDir") = "Asc"
                    Else
                        gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridDocument.Columns(_iSort).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next _iSort

        'Saving Settings to DB
        ls_ColName = "ContactDocumentSortOrder|" & Session("gs_user_Id").ToString
        ' Saved as "index|cssClass|orderby", for example "2|gridHeaderSortASC|title ASC", under
        ' "ContactDocumentSortOrder|<user id>". fp_getGridSortOrder splits it back in that order.
        ls_ColValue = ls_sortIndex + "|" & Me.ViewState("orderby")
        gf_WriteSettings("", ls_ColName, ls_ColValue)

        fp_GetContactDocuments()

    End Sub

    ''' <summary>
    ''' With no saved setting, orderby becomes "description", which sorts ascending by SQL default.
    ''' Any parse or index error is swallowed, leaving whatever orderby was already assigned.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim ls_gridProjectSort As String
            Dim ls_ext_company_user_id As String = ""
            Dim ls_vtext As String = "ContactDocumentSortOrder|" + Session("gs_user_Id")
            ls_gridProjectSort = gf_GetSettings(ls_ext_company_user_id, ls_vtext, "", "String")

            If ls_gridProjectSort = "" Then
                Me.ViewState("orderby") = "description"
            Else
                ' Part 2 of the saved value is the ORDER BY text. Parts 0 and 1 restore the header
                ' class on the column that was sorted.
                Me.ViewState("orderby") = ls_gridProjectSort.Split("|")(2)
                Dim sortIndex As Integer = CType((ls_gridProjectSort.Split("|")(0)), Integer)
                Me.gridDocument.Columns(sortIndex).HeaderStyle.CssClass = ls_gridProjectSort.Split("|")(1)
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class

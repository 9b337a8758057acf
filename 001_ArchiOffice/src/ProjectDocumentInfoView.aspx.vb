Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class ProjectDocumentInfoView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs in a fixed order. First comes the session check. A first load with a docId fills the
    ''' fields, then the contact grid, then the type icon. Postbacks refresh the stored path and
    ''' then act on the __EVENTTARGET value. The contact grid must load after fp_FillDocData,
    ''' because that method sets ViewState("projectId"), which the dropdown fill reads.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session never stored an ID, Nothing compares as an empty string, so the test is
        ' true and the expiry message is sent.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request here, so none of the loading or postback handling
            ' below runs for an expired session.
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not Page.IsPostBack Then
            Session("DOCSec") = Security.gf_getSecurity(Security.SecModules.Documents)
            ' Element 0 of the Documents security array is zero when the user has no delete right.
            ' The hidden field tells the client, and fp_DeleteDocument checks the same value again
            ' on the server.
            If Session("DOCSec")(0) = 0 Then
                hdnDocDel.Value = "false"
            End If
            If Request.QueryString("docId") IsNot Nothing Then
                ' The SQL helpers read the document id from ViewState. Without a docId query
                ' value, nothing is loaded and every later query gets an empty id.
                ViewState("docId") = Request.QueryString("docId")
                fp_FillDocData()
                fp_bind_grdcontacts()
                fp_GetImageType()

            End If
        End If

        If Page.IsPostBack Then
            If ViewState("docId") IsNot Nothing Then
                ' On every postback the path box is overwritten with the database value. Download,
                ' thumbnail and save handlers all run after Page_Load, so they see the stored
                ' path, not what was posted.
                txtdocPath.Text = fp_StoredDocPath()
            End If
            If Not IsNothing(Request.Form(postEventSourceID)) Then
                ' Only the event targets "Link" and "Both" reach the delete routine. Any other
                ' value is ignored here.
                If (Request.Form(postEventSourceID).Trim = "Link") Or (Request.Form(postEventSourceID).Trim = "Both") Then
                    fp_DeleteDocument(Request.Form(postEventSourceID).Trim)
                End If
            End If
        End If

        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtdate, txtViewOn) 'this is required for bindings on text boxes - without it a wrong decimal symbol is captured

        ' In HOST mode the Links control is hidden.
        If Session("Mode") = "HOST" Then
            Links.Visible = False
        End If

        ' A missing form value compares equal to Nothing, so only a posted "DownloadFile" target
        ' streams the file. The request then ends, so no event handler runs.
        If Request.Form(postEventSourceID) <> Nothing Then
            If Request.Form(postEventSourceID).ToString().Trim() = "DownloadFile" Then
                Document.gf_DownloadFile(Me, txtdocPath.Text, "")
                Response.End()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Formats are applied again after the event handlers have run. The date box gets a date format
    ''' and the viewed-on box a date-time format.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txtdate)
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODateTime, txtViewOn)
    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string. Each single quote is doubled so the
    ''' value fits inside a quoted SQL literal; for example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Function fp_SqlValue(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    Private Function fp_StoredDocPath() As String
        ' Convert.ToString turns a missing or DBNull result into an empty string rather than
        ' failing.
        Return Convert.ToString(gf_ExecuteQueryScalar("SELECT file_unc_path FROM document WHERE document_id='" & fp_SqlValue(ViewState("docId")) & "'", Session("cnGlobal")))
    End Function

    Private Sub fp_GetImageType()
        Dim strImgName As String = ""
        ' Joins the document to its type preference to read the scaled image path for that type.
        strImgName = gf_ExecuteQueryScalar("Select clc_image_scaled from pref_document_type pd INNER JOIN document d on pd.pref_document_type_id=d.pref_document_type_id where d.document_id='" & fp_SqlValue(ViewState("docId")) & "'", Session("cnGlobal"))

        ' A VB string that is Nothing also equals "", so a document with no matching type row gets
        ' the fallback icon and tooltip.
        If strImgName = "" Then
            ImgType.ImageUrl = "../AO_Images/about16.png"
            ImgType.ToolTip = "AO2016 cannot evaluate this file format.Please contact technical support!"
        Else

            ImgType.ImageUrl = strImgName
        End If
    End Sub

    Private Sub fp_DeleteDocument(ByVal DocType As String)
        ' Checks the delete right on the server as well, so a post that bypasses the client flag
        ' still does nothing.
        If Session("DOCSec")(0) = 0 Then Exit Sub ' no Documents delete right (hdnDocDel false)
        Dim QP_DocId As String = Request.QueryString("docId")
        ' The file path is fetched before any rows are removed.
        Dim docPath As String = Document.getdocFileUNCPath(QP_DocId, False, "")
        If QP_DocId <> "" Then
            If DocType.ToUpper = "LINK" Then
                ' A link delete removes only the association. hdnopner decides whether it is the
                ' session's contact or the session's project. Guid.Parse throws if the id is not a
                ' GUID.
                If hdnopner.Value.ToUpper = "CONTACT" Then
                    Document.Delete_document_Link(Guid.Parse(QP_DocId), Guid.Parse(Session("ContactId").ToString), "CONTACT")
                Else
                    Document.Delete_document_Link(Guid.Parse(QP_DocId), Guid.Parse(Session("pid").ToString), "PROJECT")
                End If

            Else


                ' A full delete removes the document row and then its project links and contact
                ' links, all by the same id.
                Dim clsDocu As New Document
                Dim clsproj_doc As New document_project
                Dim clsdoc_cont As New document_contact


                clsDocu.Delete_document(Guid.Parse(QP_DocId))
                clsproj_doc.Delete_document_project(Guid.Parse(QP_DocId), QP_DocId)
                clsdoc_cont.Delete_document_contact(Guid.Parse(QP_DocId), QP_DocId)

                ' This compares against "Both" exactly, while the link branch compares in upper
                ' case. The file is removed only when the path is non-empty and the file exists.
                If DocType = "Both" And docPath.ToString <> Nothing AndAlso System.IO.File.Exists(docPath) Then


                    System.IO.File.Delete(docPath)


                End If

            End If
        End If
        ' Closes the popup and asks the opener to refresh with 'DocDeleted'. The try block ignores
        ' a missing opener. A user without delete rights returns earlier, so the window stays
        ' open.
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "closeme", "window.close();try{window.opener.window.refreshPage('DocDeleted');}catch(e){}", True)
    End Sub

    Private Sub fp_FillDocData()
        Try
            'GET THE PASSED DOCUMENT ID FROM THE QUERY STRING AND DISPLAY THE INFO
            Dim strSQL As String
            Dim db_dt As New DataTable

            ' Left joins bring in the creator's name and a project id. If the document is linked
            ' to several projects the join returns several rows, and only the first row is read
            ' below.
            strSQL = "SELECT d.*,ut.clc_user_name,dp.project_id FROM document d left join user_table ut on d.created_by_id = ut.user_id Left join document_project dp on d.document_id=dp.document_id WHERE d.document_id='" & fp_SqlValue(ViewState("docId")) & "'"
            db_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

            If db_dt.Rows.Count > 0 Then
                'this is required for bindings on text boxes - without it a wrong decimal symbol is captured OR THE DATE RECORD DISPLAY WRONG DATE_JAN_30 2017

                If db_dt.Rows(0)("document_date").ToString() <> "" Then
                    ' Keeps only the date part; for example, a stored 14:30 on some day is shown
                    ' as that day at midnight.
                    txtdate.Text = CDate(db_dt.Rows(0)("document_date").ToString()).Date.ToString()
                End If
                txtDescription.Text = db_dt.Rows(0)("description").ToString
                txtTitle.Text = db_dt.Rows(0)("Title")
                txtViewOn.Text = db_dt.Rows(0)("last_viewed_date").ToString
                txttype.Text = db_dt.Rows(0)("clc_file_type").ToString
                txtprojNumber.Text = db_dt.Rows(0)("clc_project_number").ToString
                txtprojName.Text = db_dt.Rows(0)("clc_project_name").ToString
                txtdocPath.Text = db_dt.Rows(0)("file_unc_path").ToString
                txtDocName.Text = db_dt.Rows(0)("file_name").ToString

                'IF I HAVE A THUMBNAIL STORED IN THE DATABASE, SHOW WHAT I HAVE BEFORE EVEN ATTEMPTING TO ASSESS THE DOCUMENT PAHT
                If db_dt.Rows(0)("thumbnail").ToString = "1" Then
                    ' The flag is set by loadThumbnailBtn_Click, so a document rendered once
                    ' before gets its thumbnail on every later first load.
                    fp_LoadThumbnail()
                End If
                ' SAVE THE UNC PATH OF THE DOCUMENT TO A HIDDEN VALUE TO USE AS THE STARTING FOLDER TO BROWSE FROM
                Dim newFile As FileInfo = New FileInfo(db_dt.Rows(0)("file_unc_path").ToString())
                ' An empty path makes FileInfo throw. The catch below then marks the document as
                ' missing and skips the remaining fields.
                hdnDocPath.Value = newFile.Directory.FullName
                Hidden_Project_Name.Value = db_dt.Rows(0)("project_id").ToString
                strSQL = "SELECT clc_user_name FROM user_table WHERE user_id='" & fp_SqlValue(db_dt.Rows(0)("last_viewed_by_id").ToString) & "';"
                ' strSQL is reused to hold the scalar result, which is the last viewer's user
                ' name.
                strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                txtViewBy.Text = strSQL
                ' check if project id is comming from session
                If Session("pid") IsNot Nothing Then
                    ViewState("projectId") = Session("pid")
                Else
                    If db_dt.Rows(0)("clc_project_id").ToString() <> "" Then
                        ViewState("projectId") = db_dt.Rows(0)("clc_project_id")
                    Else
                        ViewState("projectId") = Nothing
                    End If
                End If
                If New FileInfo(txtdocPath.Text).Exists Then
                    hdnIsDocExists.Value = True
                Else
                    hdnIsDocExists.Value = False
                End If

            End If
        Catch objException As Exception
            ' Any failure, such as a conversion, IO error or missing column, leaves the fields
            ' filled so far and reports the file as absent.
            hdnIsDocExists.Value = False
        End Try
    End Sub

    ''' <summary>
    ''' Binds the document's contacts, sorted by name, with document_contact_id as the first
    ''' selected column. It then refills the project-contact dropdown, so every rebind of the grid
    ''' also rebuilds that list.
    ''' </summary>
    Private Sub fp_bind_grdcontacts()
        Dim strsql As String
        Dim data_set As New DataTable

        'SETUP THE SQL STATEMENT TO GET THE ASSOCIATED CONTACTS FOR THE GIVEN DOCUMENT_ID
        strsql = "Select DC.document_contact_id,C.contact_name,C.company_name FROM " & _
                    "document_contact DC INNER JOIN contact C ON DC.contact_id=C.contact_id AND DC.document_id='" & fp_SqlValue(ViewState("docId")) & "' " & _
                    "ORDER BY C.contact_name;"
        ' get the associated contacts
        data_set = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)
        grd_Contacts.DataSource = data_set
        grd_Contacts.DataBind()
        fp_Fill_Project_Contact_Dropdownlist()
    End Sub

    ''' <summary>
    ''' Builds a Document object from the text boxes and records the current user as the last
    ''' viewer. Any exception is discarded, so btnDone_Click still closes the window when the save
    ''' fails.
    ''' </summary>
    Private Sub fp_UpdateDocData()
        'THIS RECORD UPDATES A RECORD IN THE DOCUMENT TABLE WITH DESCRIPTION AND TITLE ONLY AND NOTHING ELSE AS PER REQUEST
        Try
            Dim clsDoc As New Document

            clsDoc.description = txtDescription.Text
            clsDoc.title = txtTitle.Text
            clsDoc.last_viewed_by_id = Guid.Parse(CStr(Session("gs_user_id")))

            If txtViewOn.Text <> "" Then
                ' Takes the date from the client date in the session and the time of day from the
                ' server clock. The two are joined as text and parsed back with CDate.
                If Session("ClientDate") IsNot Nothing Then
                    'APPEND CURRENT TIME...!!!!
                    clsDoc.last_viewed_date = CDate(Session("ClientDate").Date & " " & Date.Now.TimeOfDay.ToString)
                Else
                    clsDoc.last_viewed_date = Date.Now
                End If
            End If
            If txttype.Text <> "" Then
                clsDoc.clc_file_type = txttype.Text
            End If
            clsDoc.clc_project_number = txtprojNumber.Text
            clsDoc.clc_project_name = txtprojName.Text
            clsDoc.doc_path = txtdocPath.Text
            clsDoc.file_name = txtDocName.Text

            ' The update is keyed by the ViewState id. If that id is not a GUID, Guid.Parse throws
            ' and the catch hides it.
            clsDoc.Update_document(Guid.Parse(CStr(ViewState("docId"))))
            clsDoc = Nothing

        Catch objException As Exception

        End Try

    End Sub

    Protected Sub btnDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDone.Click
        'UPDATE THE DATA FOR THE CURRENT DOCUMENT
        fp_UpdateDocData()
        'CLOSE THE WINDOW
        ClientScript.RegisterStartupScript(Me.Page.GetType(), "closeme", "<script> window.close();try{window.opener.window.refreshPage();}catch(e){}</script>")
    End Sub

    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        ' Runs only when fp_FillDocData found a non-empty project id.
        If Not ViewState("projectId") Is Nothing Then
            Dim strProjId As String = ViewState("projectId").ToString()
            If strProjId <> "" Then

                Dim strProjectContact_Template As String = ""

                ' Lists the project's active contacts. The display name gets " - role" appended
                ' when a role exists; for example, name A with role B shows as "A - B".
                strProjectContact_Template = _
                    "SELECT contact.contact_id,case when contact_role is null then contact.contact_name" & _
                            " else contact.contact_name + ' - ' + contact_role end as contact_name" & _
                            " FROM project_contact, contact" & _
                            " WHERE project_contact.project_id = '" & fp_SqlValue(strProjId) & "'" & _
                            " AND project_contact.is_active = 1" & _
                            " AND contact.contact_id = project_contact.contact_id" & _
                            " ORDER BY contact.contact_name "
                ViewState("_SQLContacts") = strProjectContact_Template

                Dim CT_dt As New DataTable
                Dim CT_nRow As DataRow = CT_dt.NewRow()
                CT_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strProjectContact_Template)

                ' Inserts a blank first row: column 1 (contact_name) is empty and column 0 is
                ' Guid.Empty. btnAddAllContact_Click skips items with empty text, so this row is
                ' never linked.
                CT_nRow = CT_dt.NewRow()
                Dim CT_strSelect As String = ""
                CT_nRow(1) = CT_strSelect
                CT_nRow(0) = Guid.Empty
                CT_dt.Rows.InsertAt(CT_nRow, 0)
                ddlprojectContact.Items.Add("")
                ddlprojectContact.DataSource = CT_dt
                ddlprojectContact.DataTextField = "Contact_Name"
                ddlprojectContact.DataValueField = "contact_id"
                ddlprojectContact.DataBind()

                CT_dt.Dispose()
            End If


        End If
    End Sub

    ''' <summary>
    ''' Streams the file at the current path box value; any error is discarded.
    ''' </summary>
    Private Sub downLoadFile()

        Try
            Dim path As String = txtdocPath.Text
            Document.gf_DownloadFile(Me, path, "")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a content type from the lower-cased extension. Anything not listed falls to
    ''' text/plain; for example, ".PDF" becomes ".pdf", which is not listed. forceDownload adds an
    ''' attachment header, and Response.End stops the page once the file is written.
    ''' </summary>
    Private Sub _DownloadFile(ByVal fname As String, ByVal forceDownload As Boolean)
        Dim fullPath As String = Path.GetFullPath(fname)
        Dim name As String = Path.GetFileName(fullPath)
        Dim ext As String = Path.GetExtension(fullPath)
        Dim type As String = ""

        If Not IsDBNull(ext) Then ext = LCase(ext)
        Select Case ext
            Case ".htm", ".html"
                type = "text/HTML"
            Case ".txt"
                type = "text/plain"
            Case ".doc", ".rtf"
                type = "Application/msword"
            Case ".csv", ".xls"
                type = "Application/x-msexcel"
            Case Else
                type = "text/plain"
        End Select

        If forceDownload Then
            Response.AppendHeader("content-disposition", "attachment; filename=" & name)
        End If

        If type <> "" Then Response.ContentType = type
        Response.WriteFile(fullPath)
        Response.End()
    End Sub


    ''' <summary>
    ''' Parses the first cell of the clicked row as the document_contact_id GUID, deletes that link
    ''' and rebinds the grid.
    ''' </summary>
    Private Sub grd_Contacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grd_Contacts.DeleteCommand
        Dim dc As New document_contact
        dc.Delete_document_contact(Guid.Parse(e.Item.Cells(0).Text), "")
        fp_bind_grdcontacts()
    End Sub

    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddContact.Click
        Try
            Dim document_contactObj As New document_contact
            ' hdn_contact holds the selected contact id. The count query, limited to ol_client_id
            ' 1, stops a second link to the same contact from being inserted.
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & fp_SqlValue(ViewState("docId").ToString) & "' AND dc.contact_id = '" + fp_SqlValue(hdn_contact.Value.ToString) + "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                document_contactObj.document_contact_id = Guid.NewGuid()
                document_contactObj.contact_id = Guid.Parse(hdn_contact.Value)
                document_contactObj.ol_client_id = 1
                document_contactObj.document_id = Guid.Parse(ViewState("docId").ToString)
                document_contactObj.Insert_document_contact()
            End If
            ' Refreshes the dropdown and grid even when no row was added. Any exception skips both
            ' refreshes.
            fp_Fill_Project_Contact_Dropdownlist()
            fp_bind_grdcontacts()
        Catch objException As Exception

        End Try
    End Sub

    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddAllContact.Click
        Try
            Dim document_contactObj As New document_contact
            ' Reuses one object for every insert and gives each one a new link GUID. An exception
            ' stops the loop and keeps the rows already inserted, but the grid is not refreshed.
            For i As Integer = 0 To ddlprojectContact.Items.Count - 1
                If ddlprojectContact.Items.Item(i).Text <> "" Then
                    If CInt(gf_ExecuteQueryScalar("SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & fp_SqlValue(ViewState("docId").ToString) & "' AND dc.contact_id = '" + fp_SqlValue(ddlprojectContact.Items.Item(i).Value) + "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                        document_contactObj.document_contact_id = Guid.NewGuid()
                        document_contactObj.contact_id = Guid.Parse(ddlprojectContact.Items.Item(i).Value)
                        document_contactObj.ol_client_id = 1
                        document_contactObj.document_id = Guid.Parse(ViewState("docId").ToString)
                        document_contactObj.Insert_document_contact()
                    End If
                End If
            Next
            fp_Fill_Project_Contact_Dropdownlist()
            fp_bind_grdcontacts()
        Catch objException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Renders the thumbnail and then sets the document's thumbnail flag to '1'. The flag is set
    ''' even when nothing was rendered, because fp_LoadThumbnail swallows its own errors and ignores
    ''' non-image types.
    ''' </summary>
    Protected Sub loadThumbnailBtn_Click(sender As Object, e As System.EventArgs) Handles loadThumbnailBtn.Click

        Dim strSQL As String
        fp_LoadThumbnail()
        strSQL = "UPDATE document SET thumbnail='1' WHERE document_id='" & fp_SqlValue(ViewState("docId").ToString) & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

    End Sub

    Private Sub fp_LoadThumbnail(Optional ByVal flipval As String = "")
        'THIS IS A THUMBNAIL METHOD THAT SAVES THE THUMBNAIL CREATED FROM THE CONTROLLER BUT NOT PROCESSED ON LOAD 
        'EXCEPTION: THE PROCESSING IS DONE ONLY WHEN THE DOCUMENT TYPED IS AN IMAGE
        Try
            ' Works only for documents whose type box reads IMAGE (any case) and whose path is
            ' non-empty.
            If txttype.Text.Trim.ToUpper = "IMAGE" Then
                If txtdocPath.Text.Trim <> "" Then
                    'CHECK IF THE DIRECTORY STRUCTURE EXISTS
                    Document.gf_Create_Directory(Server.MapPath("~/AOPhotos/Thumbnails"))

                    Dim ext As String
                    ext = Path.GetExtension(txtdocPath.Text.Trim)

                    ' Every document with the same extension writes to one shared file, thumbnail
                    ' plus the extension. The old file is deleted first and then replaced by the
                    ' current image.
                    If File.Exists(Server.MapPath("~/AOPhotos/Thumbnails") & "/thumbnail" & ext) Then
                        File.Delete(Server.MapPath("~/AOPhotos/Thumbnails") & "/thumbnail" & ext)
                    End If
                    Dim imagethumb As System.Drawing.Image
                    ' The original file is loaded fresh on each call, so rotations do not add up;
                    ' pressing Right twice still gives a single 90-degree turn.
                    imagethumb = System.Drawing.Image.FromFile(txtdocPath.Text.Trim)

                    If (flipval = "Left") Then
                        imagethumb.RotateFlip(System.Drawing.RotateFlipType.Rotate270FlipNone)
                    ElseIf (flipval = "Right") Then
                        imagethumb.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
                    ElseIf (flipval = "Vertical") Then
                        ' Rotating 180 degrees and then flipping on X gives a vertical flip of the
                        ' original.
                        imagethumb.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipX)
                    ElseIf (flipval = "Horizontal") Then
                        imagethumb.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipX)
                    End If

                    imagethumb.Save(Server.MapPath("~/AOPhotos/Thumbnails") & "/thumbnail" & ext)

                    'THIS FUNCTION PASSES THE IMAGE WIDTH AND HEIGHT TO BE ADJUSTED TO FIT THE DISPLAY SPACE ALLOCATED
                    fp_SetProportion(imagethumb.Width, imagethumb.Height)

                    imagethumb.Dispose()
                    imgLoadDoc.ImageUrl = "..\AOPhotos\Thumbnails\thumbnail" & ext
                End If
            End If
        Catch objException As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fits the image into a 502 by 338 box and keeps its shape. For example, 600x900 first scales
    ''' by 502/600 to 502x753; 753 is over 338, so it scales again by 338/753 to about 225x338. An
    ''' image already inside the box leaves the control's size unchanged.
    ''' </summary>
    Private Sub fp_SetProportion(ByVal width As Double, ByVal height As Double)
        Try

            Dim intDispWidth As Double = 502
            Dim intDispHeight As Double = 338
            Dim dblRatio As Double = 0

            If width > intDispWidth Then               'IF THE WIDTH IS BIGGER THEN THEN ADJUST THE WIDTH PER GIVEN RATIO
                dblRatio = intDispWidth / width
                imgLoadDoc.Width = CInt(intDispWidth)
                imgLoadDoc.Height = CInt(height * dblRatio)
                height = height * dblRatio
                width = width * dblRatio
            End If

            If height > intDispHeight Then
                dblRatio = intDispHeight / height
                imgLoadDoc.Height = CInt(intDispHeight)
                imgLoadDoc.Width = CInt(width * dblRatio)
                ' The height is not updated after this step; it is already at the display limit.
                width = width * dblRatio
            End If
        Catch objException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each rotate button re-renders from the original file with one fixed transform. The result is
    ''' not saved back to the file or to the thumbnail flag.
    ''' </summary>
    Protected Sub btnRotateRight_Click(sender As Object, e As System.EventArgs) Handles btnRotateRight.Click
        fp_LoadThumbnail("Right")
    End Sub

    Protected Sub btnRotateLeft_Click(sender As Object, e As System.EventArgs) Handles btnRotateLeft.Click
        fp_LoadThumbnail("Left")
    End Sub

    Protected Sub btnRotateHorizontal_Click(sender As Object, e As System.EventArgs) Handles btnRotateHorizontal.Click
        fp_LoadThumbnail("Horizontal")
    End Sub

    Protected Sub btnRotateVertical_Click(sender As Object, e As System.EventArgs) Handles btnRotateVertical.Click
        fp_LoadThumbnail("Vertical")
    End Sub

End Class

Imports System.io
Imports System.Data.SqlClient
Imports System.Web
Imports ArchiOffice.AOCulture
''' <summary>
'''This page is used to display email information and attachments from  [Other Documents=>Emails=>Attachment] column.
''' It will also have the option to delete record.
''' On one time one email record
''' </summary> 
Public Class EmailInfo
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the email's document id, parsed from the "id" query string on every request. It stays
    ''' Guid.Empty when the parameter is missing or is not a valid Guid, and all three fill methods
    ''' query by this value.
    ''' </summary>
    Dim emaiid As Guid = Guid.Empty
    Dim str As String

    ''' <summary>
    ''' Checks the session, passes product details to the client, and reads the email id. On the
    ''' first load it fills contacts, email fields and attachments. On postback it only starts a
    ''' delete when a delete request was posted.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Reset session time out when page load -- DO NOT DELETE THE CODE BELOW
        If Session("ID") <> Session.SessionID Then
            ' A stored session ID that differs from the current one means the session has expired.
            ' The page then writes the expiry message and ends the response, so nothing below
            ' runs.
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Exposes the product flavor and mode to client script as the hidden fields hdnFlavor and
        ' hdnMode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            If Me.Page.Request.QueryString("id") IsNot Nothing Then
                ' If parsing fails, TryParse leaves emaiid as Guid.Empty, which the first-load
                ' check below treats as "no email to show".
                Guid.TryParse(Me.Page.Request.QueryString("id"), emaiid)
            End If
            If Not Me.Page.IsPostBack Then
                If Not emaiid = Guid.Empty Then
                    ' Postback handlers (delete, assign contact) read the id from this hidden
                    ' field rather than from the query string.
                    hdnEmail_id.Value = emaiid.ToString()
                    hdnContact_id.Value = Session("ContactId")
                    ' Each fill method runs its own query keyed on emaiid, so none depends on
                    ' another having run first.
                    fp_Fillcontacts()
                    fp_FillEmailData()
                    fp_FillAttachmentGrid()

                End If


            End If

            If Me.Page.IsPostBack Then
                ' The form field named by postEventSourceID carries the requested delete kind.
                ' Only "Link" or "Both", after trimming, starts a delete; any other value is
                ' ignored.
                If Not IsNothing(Request.Form(postEventSourceID)) Then
                    If Request.Form(postEventSourceID).Trim() = "Link" Or Request.Form(postEventSourceID).Trim() = "Both" Then
                        fp_DeleteDocument(Request.Form(postEventSourceID).Trim())
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' "Link" (in any case) removes only the tie between the email's document and either the
    ''' session contact or the session project. Any other value, such as "Both", deletes the
    ''' document through the Document, document_project and document_contact classes, then runs
    ''' direct DELETEs on document, email_attachment, document_contact and email.
    ''' </summary>
    Private Sub fp_DeleteDocument(ByVal DocType As String)
        Try
            Dim docId = hdnEmail_id.Value
            Dim docfolder = Request.QueryString("docPath")
            If docId <> "" Then
                If DocType.ToUpper = "LINK" Then
                    ' hdnopner decides whose link is removed: "CONTACT" uses Session("ContactId"),
                    ' and anything else uses Session("pid").
                    If (hdnopner.Value.ToUpper = "CONTACT") Then
                        Document.Delete_document_Link(Guid.Parse(docId), Guid.Parse(Session("ContactId").ToString()), "CONTACT")
                    Else
                        Document.Delete_document_Link(Guid.Parse(docId), Guid.Parse(Session("pid").ToString()), "PROJECT")
                    End If

                Else
                    Dim dc As New Document
                    Dim dproject As New document_project
                    Dim dcontact As New document_contact
                    dc.Delete_document(Guid.Parse(docId))
                    dproject.Delete_document_project(Guid.Parse(docId), docId)
                    dcontact.Delete_document_contact(Guid.Parse(docId), docId)
                    Call gf_ExecuteQueryScalar("DELETE FROM document WHERE document_id = '" & docId & "';", HttpContext.Current.Session("cnGlobal"))
                    ' This must run before the email row is deleted two lines below, because it
                    ' finds the attachments through the email's document_id. In the reverse order
                    ' the subquery would match nothing.
                    Call gf_ExecuteQueryScalar("DELETE FROM email_attachment where email_id in (select email_id from email  WHERE document_id = '" & docId.ToString() & "');", HttpContext.Current.Session("cnGlobal"))
                    Call gf_ExecuteQueryScalar("DELETE FROM document_contact where document_id = '" & docId.ToString() & "';", HttpContext.Current.Session("cnGlobal"))
                    Call gf_ExecuteQueryScalar("DELETE FROM email WHERE document_id = '" & docId & "';", HttpContext.Current.Session("cnGlobal"))

                End If
            End If
            ' Runs even when docId is empty, but is skipped if any step above throws. It closes
            ' this popup and reloads the opener, so the opener's list is rebuilt without the
            ' email.
            ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script> window.close();parent.window.opener.document.location.reload();</script>")
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fp_Fillcontacts()
        Try
            Dim dstContact As New DataTable
            ' The link row's document_contact_id is returned under the name contact_id. The value
            ' the grid exposes therefore identifies the document_contact row, not the contact
            ' itself.
            dstContact = gf_GetDataTable("Select DC.document_contact_id as contact_id,C.contact_name,C.company_name FROM document_contact DC INNER JOIN contact C ON DC.contact_id=C.contact_id AND DC.document_id='" & emaiid.ToString & "' order by contact_name ")
            grd_Contacts.DataSource = dstContact
            grd_Contacts.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_FillAttachmentGrid()
        Try
            Dim dtselectedAttachment As New DataTable
            ' The left join on file type compares upper-cased values, so "PDF" and "pdf" match.
            ' When no pref_document_type row matches, isnull supplies Close.gif as the icon.
            dtselectedAttachment = gf_GetDataTable("select  isnull(clc_image_scaled,'../AO_Images/Close.gif') as clc_image_scaled,ea.* from email_attachment ea  inner join email e on e.email_id=ea.email_id inner join  document d on d.document_id=ea.document_id  left join pref_document_type on upper(ext_type)=upper(clc_file_type) where e.document_id='" & emaiid.ToString() & "'")
            grid_attachment.DataSource = dtselectedAttachment
            grid_attachment.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_FillEmailData()
        Try

            Dim dtb As New DataTable
            ' Left joins keep an email with no project, returning empty project fields. If the
            ' email is linked to several projects, several rows come back and only the first is
            ' shown.
            dtb = gf_GetDataTable("select e.*,p.project_number,p.project_name,p.project_id from email e  left join document_project dp on dp.document_id=e.document_id  left join project p on p.project_id=dp.project_id  where e.document_id='" & emaiid.ToString() & "'")
            If dtb IsNot Nothing AndAlso dtb.Rows.Count > 0 Then
                Dim date1 As DateTime
                ' If email_sent_on is empty or not a valid date, the date and time boxes keep
                ' their previous values.
                If (DateTime.TryParse(dtb(0).Item("email_sent_on").ToString(), date1)) Then
                    txtDate.Text = date1.Date.ToString()
                    ' TimeOfDay is a TimeSpan, so a send time of 14:05 appears as "14:05:00".
                    txtTime.Text = date1.TimeOfDay.ToString
                End If
                txtType.Text = "Email"
                txtprojectnumber.Text = dtb.Rows(0).Item("project_number").ToString()
                txtprojectName.Text = dtb.Rows(0).Item("project_name").ToString()
                txtTo.Text = dtb.Rows(0).Item("email_to").ToString()
                txtCCC.Text = dtb.Rows(0).Item("email_cc").ToString()
                txtBCC.Text = dtb.Rows(0).Item("email_bcc").ToString()
                txtsubject.Text = dtb.Rows(0).Item("email_subject").ToString()
                txtFrom.Text = dtb.Rows(0).Item("email_from").ToString()
                txtBody.Text = dtb.Rows(0).Item("email_text_body").ToString()
                ' Read by lnkProject_Click. It is empty when the email has no project, and that
                ' stops the project redirect.
                hdnProject_id.Value = dtb.Rows(0).Item("project_id").ToString()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub grd_Contacts_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grd_Contacts.RowDeleting
        Try
            Dim deleteKey As String = grd_Contacts.DataKeys(e.RowIndex).Value.ToString()
            Dim contact_id As Guid = Guid.Parse(deleteKey)
            If Not String.IsNullOrEmpty(deleteKey) Then
                Dim DocCo As New document_contact
                ' Passes the document_contact row id with an empty second argument, then rebinds
                ' the grid so the removed contact disappears.
                DocCo.Delete_document_contact(Guid.Parse(deleteKey), "")
                fp_Fillcontacts()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub grd_Contacts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grd_Contacts.SelectedIndexChanged
        Try
            ' Selecting a contact row removes that contact's link in the same way as RowDeleting.
            If Not String.IsNullOrEmpty(grd_Contacts.SelectedDataKey.Value.ToString()) Then
                Dim DocCo As New document_contact
                DocCo.Delete_document_contact(Guid.Parse(grd_Contacts.SelectedDataKey.Value.ToString()), "")
                fp_Fillcontacts()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>The contact list in assign mode; the contact picked there is linked to this email and the email opens again.</summary>
    Private Sub lnkAssignContact_Click(sender As Object, e As EventArgs) Handles lnkAssignContact.Click
        Response.Redirect("../Contact/ContactList.aspx?AssignContact=y&LogID=" & hdnEmail_id.Value & "&PName=EmailInfo.aspx")
    End Sub

    ''' <summary>Deletes the email: its document, links, attachments and the email row (fp_DeleteDocument's "Both").</summary>
    Private Sub LnkDel_Click(sender As Object, e As EventArgs) Handles LnkDel.Click
        fp_DeleteDocument("Both")
    End Sub

    ''' <summary>Opens the email's project in the window that opened this one and closes this one.</summary>
    Private Sub lnkProject_Click(sender As Object, e As EventArgs) Handles lnkProject.Click
        If hdnProject_id.Value <> "" Then
            ' The script assigns the location of window.opener.parent, so it is the opener's
            ' parent frame that navigates to the project.
            ClientScript.RegisterStartupScript(Page.GetType(), "project", "<script> window.close();window.opener.parent.location = '../Project/ProjectDetailView.aspx?pid=" & hdnProject_id.Value & "&Page=Project';</script>")
        End If
    End Sub

    ''' <summary>
    ''' Finds an attachment's folder on disk, then either deletes the file (delete = True) or sends
    ''' it to the browser. A project folder is used when the email's project has one; otherwise the
    ''' email's contacts are used. With neither, it returns without doing anything.
    ''' </summary>
    Public Sub gf_GetAttachment(attachment As Guid, Optional delete As Boolean = False)
        Dim MyFiles As String()
        Dim projectPath As String = "Project Docs"
        Dim Folder As String = gf_ExecuteQueryScalar("select p.folder from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_project dp on dp.document_id=e.document_id inner join project p on p.project_id =dp.project_id where ea.email_attachment_id ='" & attachment.ToString() & "'", HttpContext.Current.Session("cnGlobal"))
        Dim istypeContact As Boolean = False
        Dim dtDtype As DataTable = Nothing
        Dim doctype As String
        ' A null, DBNull or empty folder sends the lookup to the contact branch.
        If Folder IsNot DBNull.Value AndAlso Not Folder Is Nothing AndAlso Not String.IsNullOrEmpty(Folder) Then
            doctype = Folder.ToString
            projectPath = "Project Docs"
        Else
            dtDtype = gf_GetDataTable("select dp.contact_id,dp.is_default_contact from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_contact dp on dp.document_id=e.document_id where ea.email_attachment_id ='" & attachment.ToString() & "'")
            If dtDtype Is Nothing OrElse dtDtype.Rows.Count = 0 Then
                Exit Sub
            Else
                istypeContact = True
                projectPath = "Contact Docs"
            End If
        End If
        ' Only the first preferences row is used. If there is no row, ConStr stays "" and the path
        ' begins at "/Storage/".
        Dim DocPrefTbl As DataTable = gf_GetDataTable("SELECT doc_storage_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac,project_folder_prefix FROM [preferences] ;")
        Dim ConStr As String = ""
        If Not DocPrefTbl Is Nothing AndAlso DocPrefTbl.Rows.Count > 0 Then
            ' For example, "X:\Docs\" becomes "X:/Docs/" and then "X:/Docs" once the trailing
            ' slash is trimmed.
            ConStr = DocPrefTbl.Rows(0).Item("doc_link_path_win").ToString.Replace("\", "/")
            ConStr = If(ConStr.EndsWith("/"), ConStr.Substring(0, ConStr.Length - 1), ConStr)
            ConStr = If(ConStr.EndsWith("\"), ConStr.Substring(0, ConStr.Length - 1), ConStr)
        End If
        If istypeContact Then
            ' [DocTypeNO] is a placeholder that is replaced inside the loop below with "C"
            ' followed by each contact_id.
            doctype = ConStr & "/Storage/" & projectPath & "/[DocTypeNO]"
        Else
            doctype = ConStr & "/Storage/" & projectPath & "/" & doctype
        End If


        Dim attachmentTbl As DataTable = gf_GetDataTable("SELECT email_attachment_id,email_id,filepath,create_date,created_by_id,modified_by_id,modify_date,document_id,filename_original,filename_encoded,filename_used FROM EMAIL_ATTACHMENT EA  WHERE EA.EMAIL_ATTACHMENT_id  ='" & attachment.ToString() & "'")
        Dim attachMentRow As DataRow = Nothing
        If Not attachmentTbl Is Nothing AndAlso attachmentTbl.Rows.Count > 0 Then
            attachMentRow = attachmentTbl(0)
        End If
        ' For example, "X:/Docs/Storage/Project Docs/P100" becomes "X:/Docs/Storage/Project
        ' Docs/P100/".
        doctype = doctype.Replace("\", "/") & "/"
        Dim filename As String
        Dim path = doctype
        If Not attachMentRow Is Nothing Then
            ' The stored relative folder, for example "Mail\Sent", becomes "Mail/Sent/" and is
            ' appended to the base path.
            filename = attachMentRow("filepath")
            If Not String.IsNullOrEmpty(filename) Then
                filename = filename.Replace("\", "/")
                If Not filename.Trim().EndsWith("/") Then
                    filename = filename + "/"
                End If
                If istypeContact Then
                    ' Tries each contact's folder in row order. The default contact's folder is
                    ' created if it is missing and ends the loop. Other contacts set MyFiles only
                    ' when their folder exists. After the loop, doctype holds the last contact
                    ' tried.
                    For Each item In dtDtype.Rows
                        doctype = path
                        doctype = doctype.Replace("[DocTypeNO]", "C" + item("contact_id").ToString())
                        If item("is_default_contact").ToString() = "1" Then
                            If Not Directory.Exists(doctype + filename) Then
                                Directory.CreateDirectory(doctype + filename)
                            End If
                            MyFiles = Directory.GetFiles(doctype + filename)
                            Exit For
                        Else
                            If Directory.Exists(doctype + filename) Then
                                MyFiles = Directory.GetFiles(doctype + filename)
                            End If
                        End If
                    Next
                Else
                    If Directory.Exists(doctype + filename) Then
                        MyFiles = Directory.GetFiles(doctype + filename)
                    End If
                End If
                Dim FileName_org As String = attachMentRow("filename_original")
                filename = filename + FileName_org
                ' The final path is base + stored folder + filename_original, for example
                ' ".../Project Docs/P100/Mail/Sent/report.pdf".
                filename = doctype + filename

                If delete Then

                    If Not String.IsNullOrEmpty(filename) AndAlso File.Exists(filename) Then
                        ' Only the file on disk is removed here; the database rows are not
                        ' touched.
                        File.Delete(filename)
                    End If
                Else
                    If File.Exists(filename) Then
                        ' Takes the first file in the folder listing whose path contains the
                        ' original name. It is downloaded under filename_original.
                        Dim fileFullName As String = MyFiles.Where(Function(fl) fl.Contains(FileName_org)).Select(Function(fl) fl).First
                        If Not fileFullName Is Nothing Then
                            fileFullName = fileFullName.Replace("\", "/")
                            Document.gf_DownloadFile(Me, fileFullName, FileName_org)
                        End If
                    End If

                End If

            End If
        End If
    End Sub

    Protected Sub grid_attachment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grid_attachment.SelectedIndexChanged
        Try
            If Not String.IsNullOrEmpty(grid_attachment.SelectedDataKey.Value.ToString()) Then
                ' Selecting an attachment row downloads that file.
                gf_GetAttachment(New Guid(grid_attachment.SelectedDataKey.Value.ToString()))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs after load and postback handling, so the date format applies to the value the fill
    ''' methods set.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        'The culture file has to be included otherwise the date will not applied.
        Call gf_ApplyFormat(AOCulture.Format.AODate, txtDate)
    End Sub

    ''' <summary>
    ''' Lets other code delete an attachment file without this page: it builds a bare EmailInfo and
    ''' calls gf_GetAttachment in delete mode. It returns False only when an exception escapes, and
    ''' True even when no file was found.
    ''' </summary>
    Public Shared Function DeleteAttachment(attachment_id As Guid) As Boolean
        Try
            Dim obj As New EmailInfo()
            ' gf_GetAttachment reads the session through HttpContext.Current, so this call still
            ' needs a current web request.
            obj.gf_GetAttachment(attachment_id, True)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class

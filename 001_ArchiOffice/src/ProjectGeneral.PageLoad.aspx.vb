Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request. When Session("ID") differs from the current session ID, the
        ' session counts as expired: the timeout message is written and Response.End stops the
        ' request. Because this check sits before the Try, the Finally block below does not run in
        ' that case.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields pass the mode, product flavor and project document path to client
        ' script. Forward slashes in the path become backslashes, so "a/b" is sent as "a\b".
        hdnAOMode.Value = Session("Mode")
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        JS.RegisterHiddenField("hdnDocPath", Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project).Replace("/", "\"))
        Try
            If Not Page.IsPostBack Then
                If Session("radioAccured") Is Nothing Then
                    Session("radioAccured") = 1
                End If

                ' A PanelToShow query value opens the page in cash mode (session value 0) and
                ' hands the panel name to the client. Without it the page opens in accrual mode
                ' (1). radioCash is always set to the opposite of radioAccured.
                If Page.Request.QueryString("PanelToShow") IsNot Nothing Then
                    hdnPanelToShow.Value = Page.Request.QueryString("PanelToShow")
                    Session("radioAccured") = 0
                    radioAccured.Checked = False
                    radioCash.Checked = Not radioAccured.Checked
                Else
                    Session("radioAccured") = 1
                    radioAccured.Checked = True
                    radioCash.Checked = Not radioAccured.Checked
                End If

                ' Dropdowns, grids and the document tree are bound only on the first request.
                ' Postbacks below rebind only the grid that their event touches.
                fp_fillDropDown()
                fp_fillDropDownPrefMilestones()
                fb_bindGridContact()
                fp_FillMiscControls()
                fp_FillCustomFieldGrid()


                fb_bindGridMilestone()

                fp_bindGridTeam()

                fp_bindPublications()

                fp_bindAwards()
                fp_bindGridFunctionCode()
                fp_bindGridProfileCode()

                ' In HOST mode the photo grid lists every project photo. In other modes it stays
                ' empty until a folder is chosen in btnOk_Click.
                If Session("Mode") = "HOST" Then
                    fp_FillProjectPhotoGrid(String.Empty)
                End If
                fillAjaxSessions()
                fp_project_docs()

                'Project Security 

                If Session("ProjectSec")(5) = "0" Then
                    ' ProjectSec is indexed like a string of flags. A "0" at position 5, 27 or 28
                    ' sets hdnGeneralQV or hdnGeneralCharts to "false", or hides Panel1.
                    hdnGeneralQV.Value = "false"
                End If
                If Session("ProjectSec")(27) = "0" Then
                    hdnGeneralCharts.Value = "false"
                End If
                If Session("ProjectSec")(28) = "0" Then
                    Panel1.Visible = False
                End If
                gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectGeneral", Session("pid"))
            Else

                ' The argument field for "changeSortOrder" carries "first,second,id". For example,
                ' "3,1,x" gives FirstChange 3, SecondChange 1 and contact_type "x". A non-numeric
                ' value makes Convert.ToInt32 throw, and the outer Catch then shows the load-error
                ' alert.
                If Request.Form(postEventSourceID) IsNot Nothing AndAlso Request.Form(postEventSourceID).Trim = "changeSortOrder" Then

                    Dim arr As Array = Request.Form(postEventArgumentID).Trim.Split(",")
                    Dim FirstChange As Integer = Convert.ToInt32(arr(0))
                    Dim SecondChange As Integer = Convert.ToInt32(arr(1))
                    Dim contact_type As String = arr(2)

                    fnUpdateSortOrderForProjectContact(FirstChange, SecondChange, contact_type)
                End If
            End If


            ' This is the second dispatch on the same event source. A "changeSortOrder" event
            ' falls into the inner Else, matches none of its names and does nothing more.
            If Page.IsPostBack Then
                If Not IsNothing(Request.Form(postEventSourceID)) Then
                    ' "Link" removes only the database records. "Both" also removes the file on
                    ' disk; see fp_DeleteDocumentFromGrid.
                    If Request.Form(postEventSourceID).Trim = "Link" Or
                    Request.Form(postEventSourceID).Trim = "Both" Then
                        fp_DeleteDocumentFromGrid(Request.Form(postEventSourceID).Trim)

                    ElseIf Request.Form(postEventSourceID) = "DocDeleted" AndAlso Session("Mode") = "HOST" Then
                        fp_FillProjectPhotoGrid(String.Empty)
                    ElseIf Request.Form(postEventSourceID).Trim = "downloadphoto" Then
                        ' The argument is the path placed in the download link by
                        ' gridProjectPhoto_ItemDataBound. It is decoded, and the file is streamed
                        ' only if the path resolves inside the project's document folder.
                        Dim photoPath As String = Server.UrlDecode(Request.Form(postEventArgumentID).Trim)
                        If fp_IsInsideFolder(photoPath, Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)) Then
                            Document.gf_DownloadFile(Response, photoPath)
                        End If
                    Else


                        If Request.Form(postEventSourceID).Trim = "Award" Then
                            fp_bindAwards()
                        ElseIf Request.Form(postEventSourceID).Trim = "Publication" Then
                            fp_bindPublications()
                        ElseIf Request.Form(postEventSourceID).Trim = "ProjectPhoto" Then
                            ' A ProjectPhoto postback with no uploaded file does nothing.
                            If uploadPhoto.HasFile Then

                                Try

                                    Dim doc_PathwithPrefix As String = Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)

                                    ' Photos are stored in Project_Photos\<pid> under the project
                                    ' document path. The folder is created on the first upload.
                                    doc_PathwithPrefix += "/Project_Photos\" + Session("pid")



                                    If Not Directory.Exists(doc_PathwithPrefix) Then

                                        System.IO.Directory.CreateDirectory(doc_PathwithPrefix)

                                    End If


                                    Dim fileName As String = uploadPhoto.FileName
                                    ' The extension is the text after the last dot, so "site.jpg"
                                    ' gives "jpg". A name with no dot yields the whole name,
                                    ' because LastIndexOf returns -1.
                                    Dim extension As String = fileName.Substring(fileName.LastIndexOf(".") + 1)

                                    doc_PathwithPrefix = doc_PathwithPrefix.Replace("/", "\")

                                    Dim counter As Integer = 1
                                    Dim filvalidationmsg As String = String.Empty

                                    ' On a name clash, a counter is inserted before the extension
                                    ' until the name is free: "site.jpg" becomes "site1.jpg", then
                                    ' "site2.jpg". The message keeps the last name tried,
                                    ' JavaScript-encoded so it fits inside the script string.
                                    While File.Exists(doc_PathwithPrefix + "/" + fileName)
                                        fileName = Path.GetFileNameWithoutExtension(uploadPhoto.FileName) + counter.ToString + "." + extension

                                        filvalidationmsg = "project photo with the same name already exists for this Project \n The photo has been renamed to:[" + System.Web.HttpUtility.JavaScriptStringEncode(fileName) + "]"

                                        counter += 1
                                    End While

                                    ' The document record is created first and the file is written
                                    ' afterwards. A failure in either step is caught below and
                                    ' reported with an alert.
                                    Document.gf_SaveDocument(Me, fileName, doc_PathwithPrefix.Trim + "\" + fileName, doc_PathwithPrefix, "File")

                                    uploadPhoto.SaveAs(doc_PathwithPrefix + "/" + fileName)

                                    fp_FillProjectPhotoGrid(String.Empty)

                                    If Not String.IsNullOrEmpty(filvalidationmsg) Then
                                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "PhotoExists('" + filvalidationmsg + "');", True)
                                    End If

                                Catch ex As Exception
                                    System.Diagnostics.Trace.TraceError(ex.ToString())
                                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "uploadError", "alert('The project photo could not be uploaded.');", True)
                                End Try

                            End If

                        End If

                    End If

                End If

            End If

            ' This runs after both branches. It is skipped if an exception jumps to the Catch.
            gf_RemoveFormat(Format.AODate, txtComplete, txtDateStarted)

        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "loadError", "alert('An error occurred while loading the page.');", True)
        Finally
            ' The Finally block runs after errors as well, so the project id, the date and
            ' currency info, and panel visibility are always set for the rendered page.
            If Session("pid") IsNot Nothing Then
                hdnproject_id.Value = Session("pid").ToString()
            End If
            gf_AddDateFormatAndCurrencyInfo(Me)
            _showHidePanels()
        End Try
    End Sub

    ''' <summary>
    ''' hdnDocumentId holds a URL-encoded "id^path" pair built in gridProjectPhoto_ItemDataBound.
    ''' Splitting on "^" gives the id at index 0 and the path at index 1. If the id is not a GUID,
    ''' Guid.Parse throws and the alert below is shown.
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)
        Try
            Dim documentItem As New Document()
            Dim projectDocument As New document_project()
            Dim documentContact As New document_contact()
            Dim documentId As String
            Dim filePath As String

            documentId = Server.UrlDecode(hdnDocumentId.Value).Split("^")(0)
            filePath = Server.UrlDecode(hdnDocumentId.Value).Split("^")(1)
            ' The document row is deleted along with its links from document_project and
            ' document_contact.
            documentItem.Delete_document(Guid.Parse(documentId))
            projectDocument.Delete_document_project(Guid.Parse(documentId), documentId)
            documentContact.Delete_document_contact(Guid.Parse(documentId), documentId)
            If DocType = "Both" Then
                ' A file is deleted only in "Both" mode, only when it exists, and only when it
                ' lies inside the project folder.
                If fp_IsInsideFolder(filePath, Document.get_DocumentPath(CStr(Session("pid")), DocumentType.Project)) AndAlso IO.File.Exists(filePath) Then IO.File.Delete(filePath)
            End If
            ' Non-HOST modes rebind the grid filtered by the folder id that btnOk_Click stored in
            ' ViewState.
            If Session("Mode") = "HOST" Then
                fp_FillProjectPhotoGrid(String.Empty)
            Else
                fp_FillProjectPhotoGrid(ViewState("ProectPhotoId"))
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "deleteError", "alert('The document could not be deleted.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Both paths are resolved to full form, and the base gets a trailing separator. With base
    ''' C:\Docs\P1, the path C:\Docs\P10\x.jpg fails and C:\Docs\P1\..\P2\x.jpg resolves outside the
    ''' base and fails. An empty base means the current directory. The comparison ignores case.
    ''' </summary>
    Private Function fp_IsInsideFolder(ByVal filePath As String, ByVal baseFolder As String) As Boolean
        If String.IsNullOrEmpty(filePath) Then Return False
        Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder.Replace("/", "\")))
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then basePath += Path.DirectorySeparatorChar
        Return Path.GetFullPath(filePath.Replace("/", "\")).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

End Class

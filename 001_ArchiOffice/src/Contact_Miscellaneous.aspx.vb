' Shows and edits the miscellaneous data of the contact whose id is in Session("ContactId"). This
' covers the contact's own comments, keywords, referral, assignee, account number, terms and main
' picture, plus a grid of titled detail rows that can each carry a picture.
' fp_GetContactMiscellaneousInfo reads the contact and its contact_misc rows and rebinds the grid,
' and the grid commands, the line-item save and the line-item picture actions all call it again so
' the page reflects stored data. Picture actions arrive as postbacks whose event source names the
' action and whose argument is a grid row index; Page_Load routes them to UploadImage, which saves
' files under ~/AOPhotos/ContactMisc named by record id. Terms suggestions are cached in
' Session("Contact_Terms") for client-side search, and PreRender hides secure notes when the
' user's contact security entry at index 4 is "0".
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.IO
Imports ArchiOffice.AOCulture

Public Class Contact_Miscellaneous : Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created anew on each call of fp_GetContactMiscellaneousInfo; it runs only the contact query
    ''' there.
    ''' </summary>
    Dim sqlnative As SQLNative
    Dim dt As DataTable = Nothing
    Dim ds As DataSet = Nothing
    ''' <summary>
    ''' Shared query buffer reused by several methods, and at one point even to hold a scalar
    ''' result; each method assigns it before use, except that when no contact id is set the grid
    ''' queries bind whatever text it last held.
    ''' </summary>
    Dim ls_SQL As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When Session("ID") does not match the current session id, the page writes the expiry
        ' message and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' First load only: caches the contact security entry, fills the form and grid, caches the
        ' terms list and logs the page view; postbacks rely on ViewState for control values.
        If Not Page.IsPostBack Then
            Session("SecContact") = gf_getSecurity(SecModules.Contacts)
            fp_GetContactMiscellaneousInfo()
            fp_GetDatForAjaxSearch() 'Terms
            gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Miscellaneous", Session("Contactid"))
        End If
        ' These four event-source names are the picture actions; postEventArgumentID carries the
        ' grid row index for ChangePic and DeletePic.
        If Request.Form(postEventSourceID) = "UploadDoc" Or Request.Form(postEventSourceID) = "UploadLineItemPic" Or Request.Form(postEventSourceID) = "ChangePic" Or Request.Form(postEventSourceID) = "DeletePic" Then
            If Request.Form(postEventSourceID) = "UploadLineItemPic" Then
                'while inserting a line item  with image,a record is saved first before image is inserted
                bnnSave_Click(Nothing, Nothing)
                ' bnnSave_Click must run first because it stores the new row's id in
                ' ViewState("contacts_misc_id"), which UploadImage uses to name the file and pick
                ' the record.
                UploadImage(Request.Form(postEventSourceID), 0)
                ' Clearing the path afterwards keeps a later main save from writing this line
                ' item's file name into the contact's misc_image.
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
            ElseIf Request.Form(postEventSourceID) = "UploadDoc" Then
                If IsNumeric(Request.Form(postEventArgumentID)) Then
                    ' A numeric argument makes the first grid row's id the current line item;
                    ' UploadDoc itself names its file by Session("ContactId").
                    ViewState("contacts_misc_id") = gridContactMiscellaneous.Rows(0).Cells(0).Text.ToString
                End If
                UploadImage(Request.Form(postEventSourceID), 0)
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
                ' Reset so a later action does not pick up this id.
                ViewState("contacts_misc_id") = String.Empty
            ElseIf Request.Form(postEventSourceID) = "ChangePic" Then
                If IsNumeric(Request.Form(postEventArgumentID)) Then
                    ViewState("contacts_misc_id") = gridContactMiscellaneous.Rows(0).Cells(0).Text.ToString
                End If
                ' CInt throws on a non-numeric argument; the index selects the grid row whose
                ' first cell holds the contacts_misc_id.
                UploadImage(Request.Form(postEventSourceID), CInt(Request.Form(postEventArgumentID)))
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
            Else
                ' DeletePic branch; the argument is the row whose picture is removed.
                UploadImage(Request.Form(postEventSourceID), CInt(Request.Form(postEventArgumentID)))
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
            End If
        End If
    End Sub

    ''' <summary>
    ''' isLineItem is the action name: UploadDoc, UploadLineItemPic, ChangePic or DeletePic. Files
    ''' go to ~/AOPhotos/ContactMisc, named by id plus extension, for example "&lt;contact
    ''' id&gt;.jpg". Any exception is passed on to the caller.
    ''' </summary>
    Private Sub UploadImage(ByVal isLineItem As String, Optional ByVal rowIndex As Integer = 0)
        Dim ext As String
        Try
            'Check for Valid Product Images (*.gif,*.jpg)
            If isLineItem <> "DeletePic" Then
                ' A name without a dot, including an empty name when no file was chosen, returns
                ' silently and nothing is saved.
                If Not (fileUploaddocument.FileName.Contains(".")) Then
                    Return
                Else
                    Dim validext = {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd", ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}
                    ' FileInfo.Extension keeps the dot, so "photo.JPG" gives ".JPG", which lowers
                    ' to ".jpg" and passes.
                    Dim fi As New IO.FileInfo(fileUploaddocument.FileName)
                    Dim formimagename As String = fileUploaddocument.FileName
                    ext = fi.Extension

                    ' The extension is lower-cased before it is matched against the listed
                    ' spellings.
                    If Not validext.Contains(ext.ToLowerInvariant()) Then
                        Return
                    End If
                End If
                ' The folder is created on the first upload.
                If Not Directory.Exists(Server.MapPath("~/AOPhotos\ContactMisc")) Then
                    Directory.CreateDirectory(Server.MapPath("~/AOPhotos\ContactMisc"))
                End If
            End If
            If isLineItem = "UploadDoc" Then
                'save the file to server
                Dim path As String = Server.MapPath("~/AOPhotos\ContactMisc\" & Session("ContactId") & ext)
                ' The file is named by contact id plus extension, so a new upload with the same
                ' extension overwrites the old file.
                fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos\ContactMisc\" & Session("ContactId") & ext))
                LogoPic.ImageUrl = "..\AOPhotos\ContactMisc\" & Session("ContactId") & ext
                ' Setting hdn_imgpath is what makes fp_SaveMiscellaneousDetails store this name in
                ' misc_image.
                hdn_imgpath.Value = Session("ContactId") & ext
                fp_SaveMiscellaneousDetails()

            ElseIf isLineItem = "UploadLineItemPic" Then
                'save the file to server
                Dim path As String = Server.MapPath("~/AOPhotos\ContactMisc\" & ViewState("contacts_misc_id").ToString & ext)
                ' Needs ViewState("contacts_misc_id") to have been set by bnnSave_Click; ToString
                ' on an empty entry throws.
                fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos\ContactMisc\" & ViewState("contacts_misc_id").ToString & ext))
                hdn_imgpath.Value = ViewState("contacts_misc_id").ToString & ext
                Dim CMD As New ContactMiscellaneousDetails(ViewState("contacts_misc_id"))
                CMD.image = hdn_imgpath.Value
                CMD.UpdateMiscellaneousDetails()
                fp_GetContactMiscellaneousInfo()

            ElseIf isLineItem = "ChangePic" Then
                Dim grdrow As GridViewRow
                Dim intIndex As Integer = rowIndex
                ' An index outside the grid throws ArgumentOutOfRangeException, which Catch
                ' rethrows.
                grdrow = gridContactMiscellaneous.Rows(intIndex)
                Dim contatcts_misc_id As String
                contatcts_misc_id = gridContactMiscellaneous.Rows(intIndex).Cells(0).Text.ToString()
                Dim path As String = Server.MapPath("~/AOPhotos\ContactMisc\" & contatcts_misc_id & ext)
                fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos\ContactMisc\" & contatcts_misc_id & ext))
                hdn_imgpath.Value = contatcts_misc_id.ToString & ext
                ' Guid.Parse throws FormatException when the first cell is not a GUID, such as the
                ' placeholder row's message text.
                Dim CMD As New ContactMiscellaneousDetails(Guid.Parse(contatcts_misc_id))
                CMD.image = hdn_imgpath.Value
                CMD.UpdateMiscellaneousDetails()
                fp_GetContactMiscellaneousInfo()

            Else
                Dim intIndex As Integer = rowIndex
                Dim grdrow As GridViewRow = gridContactMiscellaneous.Rows(intIndex)
                Dim deletId As String = gridContactMiscellaneous.Rows(intIndex).Cells(0).Text.ToString()
                ' RowDataBound sets this URL on rows with no stored picture, so only rows showing
                ' a saved picture go on to delete.
                If DirectCast(gridContactMiscellaneous.Rows(intIndex).FindControl("LogoPicLineItem"), Image).ImageUrl <> "~\images\LogoError.png" Then
                    DeleteLineItemPicture(deletId, intIndex)
                    DirectCast(gridContactMiscellaneous.Rows(intIndex).FindControl("LogoPicLineItem"), Image).ImageUrl = "../images/LogoError.png"
                    fp_GetContactMiscellaneousInfo()
                End If
            End If
        Catch ex As Exception
            ' Throw without an argument rethrows with the original stack trace.
            Throw
        End Try
    End Sub

#Region "Show Miscellaneous Details"

    ''' <summary>
    ''' Loads the current contact, copies the header text boxes onto it and writes it back; without
    ''' a contact id it does nothing.
    ''' </summary>
    Private Sub fp_SaveMiscellaneousDetails()
        hdnBufferState.Value = "0"
        If Session("ContactId") IsNot Nothing Then
            Dim cd = New Contact(Guid.Parse(Session("ContactId")))
            cd.misc_comments = txt_Comments.Text.Trim
            cd.misc_keywords = txt_Keywords.Text.Trim
            cd.misc_referred = txt_Referred.Text.Trim
            If Not String.IsNullOrEmpty(hdnAssignedToID.Value) Then
                Dim userId = hdnAssignedToID.Value
                ' Through ByRef copy-back, an unparsable id sets misc_assignedto to Guid.Empty.
                Guid.TryParse(userId, cd.misc_assignedto)
            End If
            ' An empty path keeps the stored image, so saving text alone does not erase the
            ' picture.
            If hdn_imgpath.Value <> "" Then
                cd.misc_image = hdn_imgpath.Value
            End If
            cd.account_number = txt_Acct.Text.Trim
            ' Hidden_Terms holds the terms id picked by the client search; empty gives Guid.Empty,
            ' and a non-GUID value makes Guid.Parse throw.
            cd.terms = If(Hidden_Terms.Value <> "", Guid.Parse(Hidden_Terms.Value), Guid.Empty)

            cd.Update()
        End If
    End Sub

    ''' <summary>
    ''' Runs two queries: one fills the header fields and main picture from the contact row, and one
    ''' loads the contact_misc rows into the grid.
    ''' </summary>
    Private Sub fp_GetContactMiscellaneousInfo()
        sqlnative = New SQLNative
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ' Apostrophes in the id are doubled so the value stays inside its quoted literal; the
            ' join turns the terms id into its description.
            ls_SQL = "SELECT misc_assignedto,misc_comments,misc_keywords,misc_referred,contact_name,misc_image,account_number,vl.description as terms FROM contact LEFT JOIN value_lists_values vl ON contact.terms =  vl.vl_values_id WHERE contact_id = '" & Session("ContactId").ToString.Replace("'", "''") & "' "
            ds = sqlnative.ExecuteSqlDataSet(ls_SQL)
            If ds IsNot Nothing Then
                If ds.Tables(0).Rows.Count > 0 Then
                    txt_Comments.Text = Convert.ToString(ds.Tables(0).Rows(0)("misc_comments"))
                    txt_Keywords.Text = Convert.ToString(ds.Tables(0).Rows(0)("misc_keywords"))
                    txt_Referred.Text = Convert.ToString(ds.Tables(0).Rows(0)("misc_referred"))

                    ' Looks up the assignee's display name by user_id; ls_SQL then holds that
                    ' result, not a query.
                    ls_SQL = "SELECT Contact_name FROM Contact WHERE user_id ='" & Convert.ToString(ds.Tables(0).Rows(0)("misc_assignedto")).Replace("'", "''") & "';"
                    ls_SQL = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
                    txt_AssignedTo.Text = ls_SQL
                    txt_Acct.Text = Convert.ToString(ds.Tables(0).Rows(0)("account_number"))
                    ' Appending "" turns a DBNull description into an empty string.
                    txt_Terms.Text = ds.Tables(0).Rows(0)("terms") & ""
                    ' A relative URL built from the stored file name; with no stored name it
                    ' points at the folder itself.
                    LogoPic.ImageUrl = "..\AOPhotos\ContactMisc\" & Convert.ToString(ds.Tables(0).Rows(0)("misc_image"))
                End If
            End If
        End If
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_SQL = "select contacts_misc_id,field_name,field_value,contact_id,notes_secure,image FROM contact_misc where contact_id = '" & Session("ContactId").ToString.Replace("'", "''") & "' "
        End If
        gridContactMiscellaneous.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_SQL)
        gridContactMiscellaneous.DataBind()
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ' An empty result gets a placeholder row whose first cell holds "No Miscellaneous
            ' details!"; the delete command and PreRender check for this exact text.
            If gridContactMiscellaneous.Rows.Count <= 0 Then
                Dim obj As New Contact()
                obj.ShowNoResultFound(DirectCast(gridContactMiscellaneous.DataSource, DataTable), gridContactMiscellaneous, "No Miscellaneous details!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles Insert, UpdateRow and deleterow; after any command it leaves edit mode, resets the
    ''' buffer flag and reloads the grid from the database.
    ''' </summary>
    Private Sub gridContactMiscellaneous_RowCommand(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridContactMiscellaneous.RowCommand
        If e.CommandName = "Insert" Then
            Dim cmd = New ContactMiscellaneousDetails
            Dim txtContactMiscTitle = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_TitleFooter"), TextBox)
            Dim txtContactMiscDescription = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_DescriptionFooter"), TextBox)
            Dim txtSecurityNotes = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_SecurityNotesFooter"), TextBox)
            Dim imgLogoPic = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("LogoPicFooter"), Image)
            cmd.contacts_misc_id = Guid.NewGuid()
            cmd.field_name = txtContactMiscTitle.Text.Trim
            cmd.field_value = txtContactMiscDescription.Text.Trim
            ' SelectedIndex is -1 with no selection, giving sort_order 0; with the third row
            ' selected (index 2) it gives 3.
            cmd.sort_order = gridContactMiscellaneous.SelectedIndex + 1
            cmd.shuffle = 0
            cmd.ol_client_id = CInt(Session("gs_ol_client"))
            cmd.contact_id = Guid.Parse(Session("ContactId"))
            cmd.notes_secure = txtSecurityNotes.Text.Trim

            cmd.InsertMiscellaneousDetails()
            DirectCast(gridContactMiscellaneous.FooterRow.FindControl("txt_TitleFooter"), TextBox).Focus()
        End If

        If e.CommandName = "UpdateRow" Then
            Dim intIndex As Integer
            ' CommandArgument carries the row index; when it is empty, intIndex stays 0 and the
            ' first row is updated.
            If e.CommandArgument <> "" Then
                intIndex = e.CommandArgument.ToString
            End If
            Dim grdrow As GridViewRow = gridContactMiscellaneous.Rows(intIndex)

            Dim txtContactMiscTitle = DirectCast(grdrow.FindControl("txt_Title"), TextBox)
            Dim txtContactMiscDescription = DirectCast(grdrow.FindControl("txt_Description"), TextBox)
            Dim txtSecurityNotes = DirectCast(grdrow.FindControl("txt_SecurityNotes"), TextBox)

            Dim cmd As ContactMiscellaneousDetails = Nothing


            ' An unreadable id, such as the placeholder row's text, ends the handler here,
            ' skipping the reset and reload at its end.
            Try
                cmd = New ContactMiscellaneousDetails(Guid.Parse(gridContactMiscellaneous.Rows(intIndex).Cells(0).Text.ToString))
            Catch ex As Exception
                Return
            End Try

            cmd.field_name = txtContactMiscTitle.Text.Trim
            cmd.field_value = txtContactMiscDescription.Text.Trim
            ' Unlike insert, this takes SelectedIndex as is, and keeps the stored sort_order when no
            ' row is selected.
            If gridContactMiscellaneous.SelectedIndex >= 0 Then
                cmd.sort_order = gridContactMiscellaneous.SelectedIndex
            End If
            cmd.shuffle = 0
            cmd.ol_client_id = CInt(Session("gs_ol_client"))
            cmd.contact_id = Guid.Parse(Session("ContactId"))
            cmd.notes_secure = txtSecurityNotes.Text.Trim

            cmd.UpdateMiscellaneousDetails()
            DirectCast(grdrow.FindControl("txt_Title"), TextBox).Focus()
        End If

        'Delete Row from grid
        If e.CommandName = "deleterow" Then
            Dim cmd = New ContactMiscellaneousDetails
            ' The button's NamingContainer is its GridViewRow, whose first cell holds the record
            ' id.
            Dim id As String = DirectCast(CType(e.CommandSource, Control).NamingContainer, GridViewRow).Cells(0).Text
            ' The placeholder row carries message text instead of an id, so it is skipped.
            If id <> "No Miscellaneous details!" Then
                cmd.DeleteMiscellaneousDetails(Guid.Parse(id))
            End If
        End If

        gridContactMiscellaneous.EditIndex = -1
        hdnBufferState.Value = "0"
        fp_GetContactMiscellaneousInfo()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveMiscellaneousDetails()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Inserts a new line item from the standalone title, description and notes boxes with
    ''' sort_order 1, then reloads the grid and clears those boxes.
    ''' </summary>
    Protected Sub bnnSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles bnnSave.Click
        Dim cmd = New ContactMiscellaneousDetails
        ' Nothing is saved unless the grid was rendered with a footer row.
        If gridContactMiscellaneous.FooterRow IsNot Nothing Then
            Dim txtContactMiscTitle = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_TitleFooter"), TextBox)
            Dim txtContactMiscDescription = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_DescriptionFooter"), TextBox)
            Dim txtSecurityNotes = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_SecurityNotesFooter"), TextBox)
            Dim imgLogoPic = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("LogoPicFooter"), Image)
            cmd.contacts_misc_id = Guid.NewGuid()
            ' Kept in ViewState so the UploadLineItemPic branch can name the picture after this
            ' new record.
            ViewState("contacts_misc_id") = cmd.contacts_misc_id
            cmd.field_name = txt_Title.Text.Trim
            cmd.field_value = txt_Description.Text.Trim
            cmd.sort_order = 1
            cmd.shuffle = 0
            cmd.image = hdn_imgpath.Value
            cmd.ol_client_id = CInt(Session("gs_ol_client"))
            cmd.contact_id = Guid.Parse(Session("ContactId"))
            cmd.notes_secure = txt_SecurityNotes.Text.Trim
            cmd.InsertMiscellaneousDetails()
            fp_GetContactMiscellaneousInfo()
            txt_Title.Text = ""
            txt_Description.Text = ""
            txt_SecurityNotes.Text = ""
            hdnBufferState.Value = "0"
        End If
    End Sub
#End Region

#Region "Javascript Search"


    ''' <summary>
    ''' Caches the terms list for client-side search; each entry is "description |. id", so the
    ''' script can show the text and keep the id.
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch() 'Term Search

        ''Terms  
        ls_SQL = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values WHERE vl_id= 6 ORDER BY id Asc;"
        ' Stored under the key "Contact_Terms", which the txt_Terms handlers pass to GetItems.
        Session("Contact_Terms") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_SQL, 0, 4, Session("MaximumRecords"), True)

    End Sub
#End Region

#Region "Property Value"

    Private Function getPropertyValue(ByVal pname) As Object
        Dim row As DataRow
        If row.Item(pname.ToString()) IsNot Nothing Then
            Return If(row.Item(pname.ToString()) Is DBNull.Value, Nothing, row.Item(pname.ToString()))
        Else
            Return Nothing
        End If
    End Function
#End Region

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' The handlers clear text that contains '[' and then query the cached "Contact_Terms" list
        ' as the user types or focuses.
        txt_Terms.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Contact_Terms',false,'','')")
        txt_Terms.Attributes.Add("autocomplete", "off")
        txt_Terms.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Contact_Terms',false);")

        ' Fetches the security entry again if the session no longer has it.
        If Session("SecContact") Is Nothing Then
            Session("SecContact") = gf_getSecurity(SecModules.Contacts)
        End If
        ' Entry 4 equal to "0" hides every row's secure-notes box; the placeholder row is left
        ' alone because it has no such control.
        If Session("SecContact")(4) = "0" Then
            If gridContactMiscellaneous.Rows.Count >= 0 Then
                For i As Integer = 0 To gridContactMiscellaneous.Rows.Count - 1
                    If gridContactMiscellaneous.Rows(0).Cells(0).Text <> "No Miscellaneous details!" Then
                        DirectCast(gridContactMiscellaneous.Rows(i).FindControl("txt_SecurityNotes"), TextBox).Visible = False
                    End If
                Next
            End If
        End If
        ' DataSource is not kept across postbacks, so this runs only when the grid was bound in
        ' this request and shows the placeholder; it queries and rebinds once more.
        If gridContactMiscellaneous.DataSource IsNot Nothing AndAlso gridContactMiscellaneous.Rows(0).Cells(0).Text.ToString() = "No Miscellaneous details!" Then
            If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
                ls_SQL = "select contacts_misc_id,field_name,field_value,contact_id,notes_secure,image FROM contact_misc where contact_id = '" & Session("ContactId").ToString.Replace("'", "''") & "' "
            End If
            gridContactMiscellaneous.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_SQL)
            gridContactMiscellaneous.DataBind()
            If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
                If gridContactMiscellaneous.Rows.Count <= 0 Then
                    Dim obj As New Contact()
                    obj.ShowNoResultFound(DirectCast(gridContactMiscellaneous.DataSource, DataTable), gridContactMiscellaneous, "No Miscellaneous details!")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the main picture file mapped from LogoPic's URL and clears misc_image;
    ''' DBNull.Value.ToString is an empty string, and the stored value is cleared only when the file
    ''' existed.
    ''' </summary>
    Private Sub ImgDeleteMain_Click(sender As Object, e As ImageClickEventArgs) Handles ImgDeleteMain.Click
        hdnBufferState.Value = "0"
        Try
            Dim obj As New Contact(Guid.Parse(Session("ContactId")))
            Dim imgpath As String = LogoPic.ImageUrl
            Dim fi As FileInfo = New FileInfo(Server.MapPath(imgpath))
            If fi.Exists = True Then
                fi.Delete()
                obj.misc_image = DBNull.Value.ToString
                obj.Update()
            End If
            ' The picture is cleared on screen even when no file was found.
            LogoPic.ImageUrl = ""
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for a line item: the row's image URL is mapped to a file, and the record's
    ''' image is cleared only if that file existed.
    ''' </summary>
    Private Sub DeleteLineItemPicture(ByVal contact_misc_id As String, ByVal rowIndex As Integer)
        Try
            Dim obj As New ContactMiscellaneousDetails(Guid.Parse(contact_misc_id))
            Dim imgpath As String = DirectCast(gridContactMiscellaneous.Rows(rowIndex).FindControl("LogoPicLineItem"), Image).ImageUrl
            Dim fi As FileInfo = New FileInfo(Server.MapPath(imgpath))
            If fi.Exists = True Then
                fi.Delete()
                obj.image = DBNull.Value.ToString
                obj.UpdateMiscellaneousDetails()
            End If
        Catch ex As System.Exception
            Throw
        End Try
    End Sub

    Private Sub gridContactMiscellaneous_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridContactMiscellaneous.RowDataBound
        If (e.Row.RowType = DataControlRowType.DataRow) Then
            ' The row index passed to ChangePhoto and DeletePhoto matches the row index the
            ' ChangePic and DeletePic branches expect; "return false" stops the button's own
            ' postback.
            DirectCast(e.Row.FindControl("btnNewUpdate"), ImageButton).Attributes.Add("onclick", "javascript:skipWarning=true;ChangePhoto(" & e.Row.RowIndex & ");return false;")
            DirectCast(e.Row.FindControl("btnDelete"), ImageButton).Attributes.Add("onclick", "javascript:skipWarning=true;DeletePhoto(" & e.Row.RowIndex & ");return false;")
            ' Column 5 is image in the grid query's column order (contacts_misc_id, field_name,
            ' field_value, contact_id, notes_secure, image), read from the DataSource, which
            ' exists only during binding.
            If DirectCast(gridContactMiscellaneous.DataSource, DataTable).Rows(e.Row.RowIndex).Item(5).ToString <> "" Then
                DirectCast(e.Row.FindControl("LogoPicLineItem"), Image).ImageUrl = "~/AOPhotos/ContactMisc/" & DirectCast(gridContactMiscellaneous.DataSource, DataTable).Rows(e.Row.RowIndex).Item(5).ToString
            Else
                ' This placeholder URL is what UploadImage's delete branch tests to tell rows with
                ' no picture.
                DirectCast(e.Row.FindControl("LogoPicLineItem"), Image).ImageUrl = "~\images\LogoError.png"
            End If
        End If
    End Sub
End Class

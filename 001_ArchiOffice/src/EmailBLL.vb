' Saves an email that is new, a reply or a forward. gf_save fills in missing addresses from
' contact and user records, appends the user's signature, and for replies and forwards builds a
' quoted body and subject from the original email row. It then creates a Document row for the
' email, filed under the project's Emails folder when a project is set, and links contacts and the
' project to that document. It inserts or updates the email row through EmailDAL according to
' state, then stores attachments, copying the original's attachments when the user's sync option
' asks for it. The helpers share state through the instance: gf_GetUserEmailAddress sets
' FromContactID, and gf_save gives modified_by_id a value before CreateDocument and
' lf_GetEmailFolder read it. Most failures land in empty catch blocks, so a failed step leaves in
' place whatever was written before it.
Imports System.Web
Imports System.Data.SqlClient
Imports System.IO

Public Class EmailBLL

    Public Property email_id() As Guid
    Public Property category() As String
    Public Property created_by_id() As Nullable(Of Guid)
    Public Property create_date() As Nullable(Of DateTime)
    Public Property document_id() As Nullable(Of Guid)
    Public Property email_bcc() As String
    Public Property email_cc() As String
    Public Property email_date() As Nullable(Of DateTime)
    Public Property email_format_type() As String
    Public Property email_from() As String
    ''' <summary>
    ''' The raw value goes into _emailHtmlBody and is HTML-decoded on every read, so text stored
    ''' encoded (such as the quoted block built in buildOriginalMessageBody) reads back as markup.
    ''' If decoding throws, the text body is returned instead.
    ''' </summary>
    Public Property email_html_body() As String
        Get
            Try
                Return System.Web.HttpUtility.HtmlDecode(_emailHtmlBody)
            Catch ex As Exception
                Return Me.email_text_body
            End Try

        End Get
        Set(value As String)
            _emailHtmlBody = value
        End Set
    End Property
    ''' <summary>
    ''' Backing store for email_html_body, holding the value exactly as it was set, before any
    ''' decoding.
    ''' </summary>
    Private _emailHtmlBody As String
    Public Property email_sent_on() As Nullable(Of DateTime)
    Public Property email_status() As String
    Public Property email_subject() As String
    Public Property email_text_body() As String
    Public Property email_to() As String
    Public Property modify_date() As Nullable(Of DateTime)
    Public Property modified_by_id() As Nullable(Of Guid)
    Public Property not_in_email() As Nullable(Of Integer)
    Public Property receive_date() As Nullable(Of DateTime)
    ''' <summary>
    ''' Defaults to 1 in the constructor, and every row this class inserts also uses 1.
    ''' </summary>
    Public Property ol_client_id() As Int32
    Public Property email_path() As String
    Public Property clc_project_name() As String
    ''' <summary>
    ''' Chooses the write in gf_save: New inserts through EmailDAL.gf_save and Dirty updates through
    ''' EmailDAL.gf_Update. Any other state writes no email row, but the attachments are still
    ''' saved.
    ''' </summary>
    Public Property state() As BoState
    Public Property project_id() As Nullable(Of Guid)
    Public Property project_number() As String
    ''' <summary>
    ''' Used as a user id: it is matched against user_table.user_id, contact.user_id and
    ''' user_sync_options.user_id, and it becomes created_by_id when set.
    ''' </summary>
    Public Property Email_From_id() As Nullable(Of Guid)
    Public Property contact_id() As Nullable(Of Guid)
    Public Property type() As EmailType
    ''' <summary>
    ''' Holds the document_id of the email being replied to or forwarded, not its email_id; the
    ''' queries match it against email.document_id and document_contact.document_id.
    ''' </summary>
    Public Property oldEmailId() As Nullable(Of Guid)
    Public Property Attachments() As List(Of EmailAttactmentBLL)
    Public Enum EmailType
        [New]
        Forward
        Reply
        ReplyAll
    End Enum
    ''' <summary>
    ''' Optional table whose contact_id column lists the recipients. The first row with a parseable
    ''' GUID becomes the default contact of the document, and every later one is linked as
    ''' non-default.
    ''' </summary>
    Public Property EmailContacts As DataTable = Nothing
    Public Property isOutlookMail As Boolean = False
    ''' <summary>
    ''' Filled as a side effect of gf_GetUserEmailAddress with the contact that owns the sender's
    ''' address. gf_save links it to the document when it differs from contact_id.
    ''' </summary>
    Public Property FromContactID As Guid
    ''' <summary>
    ''' A new instance gets a fresh email_id, the New state and the New type, so gf_save inserts it
    ''' unless a caller changes state to Dirty.
    ''' </summary>
    Public Sub New()
        state = BoState.New
        ol_client_id = 1
        email_id = Guid.NewGuid
        type = EmailType.New
        Attachments = New List(Of EmailAttactmentBLL)

    End Sub

    ''' <summary>
    ''' Every path returns 0: the BASIC check returns it explicitly, and every other path falls
    ''' through to the default Int32 value, including failures caught below.
    ''' </summary>
    Function gf_save() As Int32

        Try

            ' The BASIC product flavor stores no emails, and the check runs before any connection
            ' is opened.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                Return 0
            End If
            ' This connection carries only the EmailDAL and EmailAttachmentDAL writes. The other
            ' lookups and inserts go through TypeHelper, through the Document and link classes, or
            ' through the session's cnGlobal connection.
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then cn.Open()
                ' In VB, Not binds looser than =, so this reads as Not (IsNullOrEmpty = False).
                ' The recipient is therefore looked up only when email_to is empty and a non-empty
                ' contact_id is set.
                If Not String.IsNullOrEmpty(Me.email_to) = False AndAlso Me.contact_id IsNot Nothing AndAlso Me.contact_id <> Guid.Empty Then
                    Me.email_to = EmailBLL.lf_GetContactEmailAddress(Me.contact_id.ToString)
                End If
                If Me.Email_From_id IsNot Nothing AndAlso Me.Email_From_id <> Guid.Empty Then
                    ' Besides returning the address, this call sets FromContactID, which the else
                    ' branch below uses when it links contacts.
                    Me.email_from = gf_GetUserEmailAddress(Me.Email_From_id.ToString)
                    Me.created_by_id = Me.Email_From_id
                End If

                ' Add Signature
                lf_AddSignature()
                ' Clears the landing folder, which happens only for Outlook mails.
                lf_DeleteFilesInLandingFolder()
                ' A reply or forward, which needs a non-New type and an original id, rebuilds the
                ' addressing, body and subject from the original row. Otherwise a project email
                ' with no subject gets one built from the project.
                If Me.type <> EmailType.New AndAlso Me.oldEmailId IsNot Nothing AndAlso Me.oldEmailId <> Guid.Empty Then
                    buildOriginalMessageBody()

                ElseIf Me.project_id IsNot Nothing AndAlso Me.project_id <> Guid.Empty Then
                    ' In VB a string comparison treats Nothing as equal to "", so an unset subject
                    ' also qualifies here.
                    If Me.email_subject = "" Then
                        ' Builds the subject as "[number][name]"; for example, project number P12
                        ' named Villa gives "[P12][Villa]". If several rows came back, the last
                        ' one would win.
                        Dim result As DataTable = TypeHelper.gf_GetDataTable("Select Project_Number,Project_name FROM project where  project_id='" & Me.project_id.Value.ToString & "'")
                        For Each row In result.Rows
                            Me.email_subject = "[" & row("Project_number") & "][" & row("Project_Name") & "]"
                        Next
                    End If
                End If
                ' CreateDocument reads modified_by_id.Value, so an unset modified_by_id takes the
                ' creator here. If neither holds a value, the exception ends the save through the
                ' catch below, with no email row written.
                If Me.modified_by_id Is Nothing Then Me.modified_by_id = Me.created_by_id
                ' CreateDocument runs before email_sent_on is defaulted below, so unless the
                ' caller set email_sent_on, the document is dated DateTime.Now.
                Me.document_id = Me.CreateDocument()

                ' Holds the is_default_contact value passed for each contact copied from the
                ' original. Byte matches the parse below.
                Dim iRowCount As Byte = 1
                ' A reply or forward copies every contact linked to the original document, each
                ' keeping its own default flag.
                If Me.type <> EmailType.New AndAlso Me.oldEmailId IsNot Nothing AndAlso Me.oldEmailId <> Guid.Empty Then
                    Dim tcon As DataTable = TypeHelper.gf_GetDataTable("Select contact_id,is_default_contact FROM document_contact where  document_id='" & Me.oldEmailId.Value.ToString & "'")
                    Dim conID As Guid
                    Dim IsFound As Boolean = False
                    For Each row In tcon.Rows
                        If Guid.TryParse(row("contact_id").ToString(), conID) Then
                            ' Resets the flag for each row, so a NULL is_default_contact is linked
                            ' as 0 rather than taking the previous row's value.
                            iRowCount = 0
                            ' If the value is present but does not parse as a Byte, TryParse
                            ' already leaves the flag at 0, and it is set to 0 again here.
                            If row("is_default_contact") IsNot Nothing AndAlso row("is_default_contact") IsNot DBNull.Value AndAlso Not Byte.TryParse(row("is_default_contact"), iRowCount) Then
                                iRowCount = 0
                            End If

                            Me.lf_CreteConatctDoc(conID, Me.document_id.Value, iRowCount)
                            ' Records whether the sender id was among the copied contact ids, so
                            ' that it is not linked a second time.
                            If conID = Me.Email_From_id Then
                                IsFound = True
                            End If
                        End If

                    Next
                    ' If no copied contact id equals Email_From_id, that id is linked as a
                    ' non-default contact. The .Value read needs Email_From_id to be set, and
                    ' otherwise the catch ends the save.
                    If IsFound = False Then Me.lf_CreteConatctDoc(Me.Email_From_id.Value, Me.document_id.Value, 0)
                ElseIf Me.EmailContacts IsNot Nothing Then
                    ' Tracks whether a default contact has been chosen. For example, rows A, B and
                    ' C with valid ids link A with 1, then B and C with 0. A row whose id does not
                    ' parse is skipped, and the next valid row becomes the default instead.
                    Dim isFirst As Boolean = False
                    Dim conID As Guid
                    For Each row In EmailContacts.Rows
                        If Guid.TryParse(row("contact_id").ToString(), conID) Then
                            If isFirst = False Then
                                Me.lf_CreteConatctDoc(conID, Me.document_id.Value, 1)
                                isFirst = True
                            Else
                                Me.lf_CreteConatctDoc(conID, Me.document_id.Value, 0)
                            End If
                        End If
                    Next
                Else
                    ' Without a contact table, contact_id is the default contact. If it is
                    ' Nothing, reading .Value throws and the save ends before any email row is
                    ' written.
                    Me.lf_CreteConatctDoc(Me.contact_id.Value, Me.document_id.Value, 1)

                    ' The sender's contact, found while resolving email_from, is added with the
                    ' optional default of 0, unless it equals the recipient contact or is empty.
                    If Me.contact_id <> Me.FromContactID AndAlso FromContactID <> Guid.Empty Then
                        lf_CreteConatctDoc(FromContactID, Me.document_id.Value)
                    End If
                End If


                ' modified_by_id may have come from the caller before CreateDocument. Here it is
                ' reset to the creator for the email row.
                Me.modified_by_id = Me.created_by_id
                ' Only the email row gets this default. The document was dated before this point.
                If Me.email_sent_on Is Nothing Then
                    Me.email_sent_on = DateTime.Now
                End If

                If Me.project_id IsNot Nothing AndAlso Me.project_id <> Guid.Empty Then
                    Me.lf_CreteProjectDoc(Me.project_id.Value, Me.document_id.Value)
                End If

                Select Case Me.state

                    Case BoState.New
                        EmailDAL.gf_save(Me, cn, Nothing)
                    Case BoState.Dirty
                        EmailDAL.gf_Update(Me, cn, Nothing)
                End Select
                If Me.type <> EmailType.New AndAlso Me.oldEmailId IsNot Nothing AndAlso Me.oldEmailId <> Guid.Empty Then
                    If Me.Email_From_id Is Nothing Then
                        Me.Email_From_id = Guid.Empty
                    End If

                    ' Copying the original's attachments is an opt-in per user, read from
                    ' user_sync_options over the session connection. A missing row throws when
                    ' ToString runs on the result and ends in the catch.
                    If gf_ExecuteQueryScalar("select top(1) isnull(flag_upload_attachment_on_server,0) from user_sync_options where user_id='" & Me.Email_From_id.Value.ToString() & "'", HttpContext.Current.Session("cnGlobal")).ToString().Trim() = "1" Then

                        lf_CreateEmailAttachment()
                    End If

                End If

                ' These are the attachments the caller added to this email, not the ones copied
                ' from the original. Each one is tied to this email and to its document, then
                ' inserted on the open connection.
                For Each emailAttObj In Me.Attachments
                    emailAttObj.email_id = Me.email_id
                    emailAttObj.document_id = Me.document_id
                    EmailAttachmentDAL.gf_save(emailAttObj, cn, Nothing)
                Next
            End Using

        Catch ex As SqlException

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Builds and inserts the Document row for the email and returns its new id. It reads
    ''' modified_by_id.Value, so that property must be set before the call, as gf_save arranges.
    ''' </summary>
    Function CreateDocument() As Guid
        Dim doc As New Document
        Dim _email As EmailBLL = Me
        With doc
            .document_id = Guid.NewGuid
            If _email.email_sent_on Is Nothing Then
                .create_date = DateTime.Now
                .document_date = DateTime.Now
            Else
                .create_date = _email.email_sent_on
                .document_date = _email.email_sent_on
            End If

            .modify_date = .create_date
            ' The file type id is replaced below by the EMAIL entry from pref_document_type when
            ' that row exists; a value that fails to parse turns into Guid.Empty.
            .pref_document_type_id = Guid.NewGuid
            .title = _email.email_subject
            .ol_client_id = 1
            .clc_file_type_id = Guid.NewGuid
            .clc_file_type = "Email"
            .clc_file_ext = "eml"
            .created_by_id = _email.modified_by_id.Value
            .modified_by_id = _email.modified_by_id.Value
            .clc_project_number = _email.project_number
            .clc_project_name = _email.clc_project_name
            ' If() mixes Guid? with Guid, so the result is Guid? and .Value yields Guid.Empty for
            ' an email without a project.
            .clc_project_id = If(_email.project_id IsNot Nothing, _email.project_id, Guid.Empty).Value
            ' The project number and name read from the database take the place of the values
            ' carried on the email object, and they also build the full name, for example "P12:
            ' Villa".
            If _email.project_id IsNot Nothing Then
                Dim tsql As String = "SELECT project_name,project_number FROM project WHERE project_id='" & _email.project_id.ToString & "';"
                Dim table As DataTable = TypeHelper.gf_GetDataTable(tsql)
                If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
                    .clc_project_number = table.Rows(0).Item("project_number").ToString
                    .clc_project_name = table.Rows(0).Item("project_name").ToString
                    .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                End If
            End If

            ' parent_id and clc_file_type_icon set here are both replaced further down: parent_id
            ' by lf_GetEmailFolder and the icon by a fixed image path.
            .parent_id = System.Guid.Parse("00000001-0000-0000-0000-000000000000") 'override root folder for email
            Dim sql As String = "SELECT top (1) isnull(clc_image_scaled,'') as clc_image_scaled ,pref_document_type_id  from pref_document_type where upper(ext_type)='EMAIL'"
            Dim cnGlobal As SqlConnection = HttpContext.Current.Session("cnGlobal")
            Dim dt As DataTable = gf_GetDataTable2(cnGlobal, sql)
            If dt IsNot Nothing Then
                For Each dr In dt.Rows
                    .clc_file_type_icon = dr("clc_image_scaled")
                    System.Guid.TryParse(dr("pref_document_type_id").ToString(), .clc_file_type_id)
                Next
            End If

            .document_status = "Active"
            .is_email = 1
            ' Files the document in the project's Emails folder. With no project, or when no
            ' folder is found, this is Guid.Empty.
            .parent_id = lf_GetEmailFolder(_email)
            .clc_file_type_icon = "../AO_Images/EMail.jpg"

            .doc_path = "Email\"
            If _email.project_id IsNot Nothing Then
                sql = "SELECT  folder from project where project_id='" & _email.project_id.ToString & "';"
                ' The project folder comes from the session connection and is looked up only when
                ' project_id has a value.
                .clc_project_folder = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
            End If
            .Insert_document()
        End With

        Return doc.document_id
    End Function
    ''' <summary>
    ''' Resolves a user's email address in three tiers, and each hit also stores its contact id in
    ''' FromContactID. The first tier looks for an email-type communication on an address with the
    ''' mailing flag, the second drops the mailing-flag requirement, and the third takes any
    ''' communication of the contact whose user_id matches, reached through the address or directly.
    ''' The first two tiers skip empty descriptions; the third returns whatever description it
    ''' finds.
    ''' </summary>
    Function gf_GetUserEmailAddress(userid As String) As String

        Try

            ' Single quotes in the id are doubled before it is embedded in the SQL literal.
            Dim dtEmail As DataTable = TypeHelper.gf_GetDataTable("select top(1) co.description,a.contact_id from user_table ut " &
" INNER JOIN address A ON ut.contact_id = A.contact_id  " &
" INNER JOIN communications CO ON A.address_id = CO.address_id " &
" INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " &
" where " &
" (pc.item_image=1 or pc.item_image=2) " &
" and a.mailing_flag=1 And " &
" co.description is not null And " &
" 	ut.user_id = '" & userid.Replace("'", "''") & "'")
            If dtEmail IsNot Nothing AndAlso dtEmail.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dtEmail(0)("description").ToString()) Then
                Guid.TryParse(dtEmail(0)("contact_id").ToString(), FromContactID)
                Return dtEmail(0)("description").ToString
            End If
            dtEmail = TypeHelper.gf_GetDataTable("select top(1) co.description,a.contact_id from user_table ut " &
" INNER JOIN address A ON ut.contact_id = A.contact_id  " &
" INNER JOIN communications CO ON A.address_id = CO.address_id " &
" INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " &
" where " &
" (pc.item_image=1 or pc.item_image=2) " &
" And " &
" co.description is not null And " &
" 	ut.user_id = '" & userid.Replace("'", "''") & "'")
            If dtEmail IsNot Nothing AndAlso dtEmail.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dtEmail(0)("description").ToString()) Then
                Guid.TryParse(dtEmail(0)("contact_id").ToString(), FromContactID)
                Return dtEmail(0)("description").ToString
            End If

            ' This last tier has no communication-type filter and no null check, so it can return
            ' a non-email description or an empty string.
            dtEmail = TypeHelper.gf_GetDataTable("select top(1) co.description,c.contact_id from contact C " _
                                                 & " inner join address a on a.contact_id=c.contact_id " _
                                                 & " inner join communications co on co.address_id=a.address_id or co.contact_id=c.contact_id " _
                                                 & " where c.user_id='" & userid.Trim.Replace("'", "''") & "'")
            If dtEmail IsNot Nothing AndAlso dtEmail.Rows.Count > 0 Then
                Guid.TryParse(dtEmail(0)("contact_id").ToString(), FromContactID)
                Return dtEmail(0)("description").ToString
            End If
        Catch ex As Exception

        End Try

        ' Reached when no tier finds a row or any query throws. FromContactID then keeps its
        ' previous value.
        Return String.Empty
    End Function
    ''' <summary>
    ''' Finds a contact's email address: first one on a mailing-flagged address, then one on any
    ''' address, in both cases only with item_image 1 or 2 and a non-empty description. It returns
    ''' String.Empty when neither finds one. There is no catch here, so a query failure reaches the
    ''' caller.
    ''' </summary>
    Public Shared Function lf_GetContactEmailAddress(contactid As String) As String
        Dim dtEmail As DataTable = TypeHelper.gf_GetDataTable("select top(1) co.description from  contact c  " &
                                                                   " INNER JOIN address A ON C.contact_id = A.contact_id  " &
                                                                   " INNER JOIN communications CO ON A.address_id = CO.address_id " &
                                                                      " INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " &
                                                                   " where " &
                                                                  " (pc.item_image=1 or pc.item_image=2)" &
                                                                   " and a.mailing_flag=1 " &
                                                                      " and co.description is not null  " &
                                                                    "And " &
                                                                       "	c.contact_id = '" & contactid.Replace("'", "''") & "'")
        If dtEmail IsNot Nothing AndAlso dtEmail.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dtEmail(0)("description").ToString()) Then
            Return dtEmail(0)("description").ToString
        End If
        dtEmail = TypeHelper.gf_GetDataTable("select top(1) co.description from  contact c  " &
                                                                   " INNER JOIN address A ON C.contact_id = A.contact_id  " &
                                                                   " INNER JOIN communications CO ON A.address_id = CO.address_id " &
                                                                      " INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " &
                                                                   " where " &
                                                                  " (pc.item_image=1 or pc.item_image=2)  " &
                                                                      " and co.description is not null  " &
                                                                    "And " &
                                                                       "	c.contact_id = '" & contactid.Replace("'", "''") & "'")
        If dtEmail IsNot Nothing AndAlso dtEmail.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dtEmail(0)("description").ToString()) Then
            Return dtEmail(0)("description").ToString
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Links a document to a project with a fresh link id. Failures are swallowed, so the email
    ''' still saves without the project link.
    ''' </summary>
    Public Sub lf_CreteProjectDoc(Projectid As Guid, docid As Guid)
        Try

            Dim prjDoc As New document_project
            prjDoc.project_id = Projectid
            prjDoc.ol_client_id = 1
            prjDoc.document_id = docid
            prjDoc.document_project_id = Guid.NewGuid
            prjDoc.Insert_document_project()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Links a contact to a document, with isdefault given as 1 or 0. An empty contact id is
    ''' skipped silently, which lets callers pass FromContactID or copied ids without checking them
    ''' first.
    ''' </summary>
    Public Sub lf_CreteConatctDoc(contactid As Guid, docid As Guid, Optional isdefault As Integer = 0)
        Try
            If contactid = Guid.Empty Then
                Exit Sub
            End If

            Dim prjDoc As New document_contact
            prjDoc.contact_id = contactid

            prjDoc.ol_client_id = 1
            prjDoc.document_id = docid
            prjDoc.document_contact_id = Guid.NewGuid
            prjDoc.is_default_contact = isdefault
            prjDoc.Insert_document_contact()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the addressing, quoted body and subject from the original email, which is found by
    ''' its document id together with its project. Forward leaves the addresses unchanged, Reply
    ''' answers the original sender, and ReplyAll also copies the original's to, cc and bcc.
    ''' </summary>
    Public Sub buildOriginalMessageBody()
        Try
            Dim subject As String = String.Empty
            Dim orig As String
            Dim sub_original As String
            Dim projectName As String = String.Empty
            'ako reply reply-to ide na from
            Dim dtEmail As DataTable = TypeHelper.gf_GetDataTable("select e.*,p.project_number,p.project_name,p.project_id from email e " _
                                                                & " left join document_project dp on dp.document_id=e.document_id " _
                                                                & " left join project p on p.project_id=dp.project_id " _
                                                                & " where e.document_id='" & Me.oldEmailId.Value.ToString & "'")
            If dtEmail IsNot Nothing AndAlso dtEmail.Rows.Count > 0 Then

                ' AndAlso binds tighter than OrElse, so Reply always moves email_to into
                ' email_from, while ReplyAll does so only when email_to is non-empty.
                If Me.type = EmailType.Reply OrElse Me.type = EmailType.ReplyAll AndAlso Not String.IsNullOrEmpty(Me.email_to) Then
                    Me.email_from = Me.email_to
                End If
                If Me.type = EmailType.Reply Then

                    Me.email_to = lf_GetFieldValue(dtEmail(0)("email_from"))

                ElseIf Me.type = EmailType.ReplyAll Then
                    ' For example, original from "a@x;" and to "b@x;c@x" give "a@x;b@x;c@x":
                    ' semicolons are stripped only from the sender part.
                    Me.email_to = lf_GetFieldValue(dtEmail(0)("email_from")).Replace(";", "") & ";" & lf_GetFieldValue(dtEmail(0)("email_to"))
                    Me.email_cc = lf_GetFieldValue(dtEmail(0)("email_cc"))
                    Me.email_bcc = lf_GetFieldValue(dtEmail(0)("email_bcc"))
                End If
                orig = Environment.NewLine.ToString & "-----Original Message-----" & Environment.NewLine.ToString
                orig = orig & "From: " & lf_GetFieldValue(dtEmail(0)("email_from")) & Environment.NewLine.ToString
                orig = orig & "Sent: " & lf_GetFieldValue(dtEmail(0)("email_sent_on")) & Environment.NewLine.ToString
                orig = orig & "To: " & lf_GetFieldValue(dtEmail(0)("email_to")) & Environment.NewLine.ToString
                If Not String.IsNullOrEmpty(lf_GetFieldValue(dtEmail(0)("email_cc"))) Then
                    orig = orig & "CC: " & lf_GetFieldValue(dtEmail(0)("email_cc")) & Environment.NewLine.ToString
                End If
                If Not String.IsNullOrEmpty(lf_GetFieldValue(dtEmail(0)("email_bcc"))) Then
                    orig = orig & "BCC: " & lf_GetFieldValue(dtEmail(0)("email_bcc")) & Environment.NewLine.ToString
                End If
                orig = orig & "Subject: " & lf_GetFieldValue(dtEmail(0)("email_subject")) & Environment.NewLine.ToString & Environment.NewLine.ToString
                orig = orig & lf_GetFieldValue(dtEmail(0)("email_text_body"))
                ' projectName starts empty here, so the Contains test only guards the project_name
                ' step below. Number P12 with name Villa builds "[P12][Villa]".
                If (dtEmail(0)("project_number") IsNot DBNull.Value AndAlso Not String.IsNullOrEmpty(dtEmail(0)("project_number").ToString)) AndAlso Not projectName.Contains("[" & dtEmail(0)("project_number").ToString & "]") Then
                    projectName = "[" & dtEmail(0)("project_number").ToString & "]"
                End If
                If (dtEmail(0)("project_name") IsNot DBNull.Value AndAlso Not String.IsNullOrEmpty(dtEmail(0)("project_name"))) AndAlso Not projectName.Contains("[" & dtEmail(0)("project_name").ToString & "]") Then
                    projectName = projectName & "[" & dtEmail(0)("project_name").ToString & "]"
                End If

                sub_original = lf_GetFieldValue(dtEmail(0)("email_subject"))
                ' An original subject that lacks the tag gets it prefixed, for example "Plans"
                ' becomes "[P12][Villa] RE: Plans". With no project, projectName is "" and
                ' Contains("") is true, so the original subject is kept as it is.
                If Not sub_original.Contains(projectName) Then
                    subject = projectName & " RE: " & sub_original
                Else
                    subject = sub_original
                End If
            End If
            ' Without an original row, orig stays Nothing. The text body then gains only a
            ' newline, and the Replace on the next line throws, so the catch leaves the HTML body
            ' and the subject unchanged.
            Dim temp As String = Me.email_text_body
            Me.email_text_body = Me.email_text_body & Environment.NewLine.ToString & orig
            ' The HTML body is built from the text body, not the previous HTML body. The <br/>
            ' tags are inserted before encoding, so they are stored as &lt;br/&gt; and turn back
            ' into tags when email_html_body is read.
            Me.email_html_body = temp & "<br/>" & System.Web.HttpUtility.HtmlEncode(orig.Replace(Environment.NewLine, "<br/>"))
            ' Every "RE:" and "FW: " is removed anywhere in the text, and only the ends are
            ' trimmed. For example, "[P12][Villa] RE: Plans" becomes "[P12][Villa]  Plans", with
            ' two spaces, and a reply then gives "RE: [P12][Villa]  Plans".
            subject = subject.Replace("RE:", "").Trim
            subject = subject.Replace("FW: ", "").Trim
            If Me.type = EmailType.Forward Then
                subject = "FW: " & subject
                Me.email_subject = subject
            ElseIf Me.type = EmailType.Reply OrElse Me.type = EmailType.ReplyAll Then
                Me.email_subject = "RE: " & subject
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns a data-row value into text, with DBNull becoming "".
    ''' </summary>
    Private Function lf_GetFieldValue(fild) As String
        On Error Resume Next
        If fild IsNot DBNull.Value Then
            Return fild.ToString
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Returns the document id of the project's Emails folder, creating the folder on disk and its
    ''' folder document the first time. With no project, or after a failure, the result is
    ''' Guid.Empty.
    ''' </summary>
    Function lf_GetEmailFolder(_email As EmailBLL) As Guid
        Try
            If _email.project_id Is Nothing OrElse _email.project_id = Guid.Empty Then
                Return Guid.Empty
            End If
            Dim sPath As String = Document.get_DocumentPath(_email.project_id.ToString, DocumentType.Project)
            Dim sPathEmail As String = sPath & "Emails"
            ' The folder document is inserted only in the same call that creates the directory.
            ' When the directory already exists, the id comes from the lookup in the else branch.
            If Not Directory.Exists(sPath & "Emails") Then
                Directory.CreateDirectory(sPath & "Emails")
                If Directory.Exists(sPathEmail) Then


                    Dim doc As New Document
                    doc.document_id = Guid.NewGuid

                    doc.create_date = DateTime.Now
                    doc.modify_date = DateTime.Now
                    doc.document_date = DateTime.Now
                    doc.pref_document_type_id = Guid.Parse("00000016-0000-0000-0000-000000000000")
                    doc.title = "Emails"
                    doc.ol_client_id = 1
                    doc.clc_file_type_id = Guid.Parse("00000016-0000-0000-0000-000000000000")
                    doc.clc_file_type = "Email"
                    doc.clc_file_ext = "eml"
                    With doc
                        ' Reads modified_by_id.Value like CreateDocument does, and gf_save sets it
                        ' before the call chain reaches here.
                        .created_by_id = _email.modified_by_id.Value
                        .modified_by_id = _email.modified_by_id.Value
                        .clc_project_number = _email.project_number
                        .clc_project_name = _email.clc_project_name
                        .clc_project_id = If(_email.project_id IsNot Nothing, _email.project_id, Guid.Empty).Value
                        .document_status = "Active"
                        .is_email = 1
                        .is_folder = 1
                        .doc_path = "Email\"
                        .file_unc_path = sPathEmail.Replace("/", "\")
                        .Insert_document()
                        Me.lf_CreteProjectDoc(_email.project_id.Value, doc.document_id)
                    End With

                    Return doc.document_id
                End If
            Else
                ' The existing folder is matched by title "EMAILS" in any case, by is_folder and
                ' by its project link. The first match wins, and no match falls through to
                ' Guid.Empty.
                Dim dtDocfold As DataTable = TypeHelper.gf_GetDataTable("select d.document_id from document d inner join document_project dp on dp.document_id=d.document_id " _
                                                           & " where upper(title) = 'EMAILS' " _
                                                            & " and is_folder=1 and dp.project_id='" & _email.project_id.ToString & "'")
                Dim _EmailFolderID As Guid = Guid.Empty
                If dtDocfold IsNot Nothing AndAlso dtDocfold.Rows.Count > 0 Then
                    Guid.TryParse(dtDocfold(0)("document_id").ToString(), _EmailFolderID)
                    Return _EmailFolderID
                End If
            End If
            Return Guid.Empty
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' For Outlook mails, deletes every file directly inside ../Sync/Landings, resolved against the
    ''' current request. Subfolders are left alone. A failing delete stops the loop, and the error
    ''' is swallowed.
    ''' </summary>
    Sub lf_DeleteFilesInLandingFolder()

        Try
            If isOutlookMail = True Then
                Try

                    Dim files As String()
                    If (IO.Directory.Exists(HttpContext.Current.Server.MapPath("../Sync/Landings"))) Then
                        files = IO.Directory.GetFiles(HttpContext.Current.Server.MapPath("../Sync/Landings"))
                        For Each filename In files
                            IO.File.Delete(filename)
                        Next
                    End If
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Copies each attachment row of the original email onto this email. Each copy gets a new
    ''' attachment document and a new attachment id, and for Outlook mails it is also queued through
    ''' AOAjax.fp_AddToDownloadFolder with the original's document id.
    ''' </summary>
    Function lf_CreateEmailAttachment()
        Try
            Dim dtAtt As DataTable = TypeHelper.gf_GetDataTable("select ea.* from email_attachment ea inner join email e on e.email_id=ea.email_id where e.document_id='" & Me.oldEmailId.Value.ToString & "'")
            Dim emailatt As EmailAttactmentBLL
            For Each dr_att In dtAtt.Rows
                emailatt = New EmailAttactmentBLL
                TypeHelper.gf_FillObjectProperties(emailatt, dr_att)
                ' email_id has to be set before lf_CreateAttachmentDocument runs, because that
                ' method files the document under Me.email_id.
                emailatt.email_id = Me.email_id
                emailatt.document_id = Me.lf_CreateAttachmentDocument(emailatt)
                emailatt.email_attachment_id = Guid.NewGuid
                emailatt.gf_save()
                If isOutlookMail Then
                    AOAjax.fp_AddToDownloadFolder(emailatt.email_id.ToString, Me.oldEmailId.Value.ToString, emailatt.filename_original, emailatt.email_attachment_id.ToString, emailatt.filepath, True)

                End If
            Next
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Inserts a Document for an attachment, filed under this email's id, and returns its id, or
    ''' Guid.Empty on any failure.
    ''' </summary>
    Public Function lf_CreateAttachmentDocument(attachment As EmailAttactmentBLL) As Guid
        Try
            Dim doc As New Document
            Dim tsql As String
            Dim _email As EmailBLL = Me
            Dim ext As String = attachment.filename_original
            ' Takes the text after the last dot: "plan.v2.pdf" gives "pdf", "file." gives "", and
            ' a name with no dot is used whole, such as "README".
            If ext.IndexOf(".") > -1 AndAlso ext.LastIndexOf(".") + 1 <= ext.Length Then
                ext = ext.Substring(ext.LastIndexOf(".") + 1)
            End If
            With doc
                .document_id = Guid.NewGuid
                .create_date = DateTime.Now
                .modify_date = DateTime.Now
                .document_date = DateTime.Now
                .title = attachment.filename_original
                .ol_client_id = 1
                .clc_file_type_id = Guid.NewGuid
                .clc_file_type = "EmailAttachment"
                .clc_file_ext = ext
                .created_by_id = _email.modified_by_id.Value
                .modified_by_id = _email.modified_by_id.Value
                ' Matches the extension as a substring of ext_pc, so "pdf" searches LIKE '%PDF%'.
                ' The value found replaces the "EmailAttachment" type set above, and no match
                ' leaves whatever gf_ExecuteQueryScalar returns.
                tsql = "select top(1) ext_type from pref_document_type where upper( ext_pc) like '%" & ext.ToUpper.Replace("'", "''") & "%'"

                .clc_file_type = gf_ExecuteQueryScalar(tsql, HttpContext.Current.Session("cnGlobal"))
                .document_status = "Active"
                .is_email = 1
                .is_attachment = 1
                .parent_id = Me.email_id
                .Insert_document()
            End With
            Return doc.document_id
        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function

    ''' <summary>
    ''' When the user has a sync options row, the signature is appended to the text body, and the
    ''' HTML body is set to the result.
    ''' Without a row, the bodies stay unchanged.
    ''' </summary>
    Sub lf_AddSignature()

        Try
            ' Leaves Email_From_id set to Guid.Empty when it was Nothing. That value persists on
            ' the instance, and gf_save's later check for Nothing then sees it as set.
            If Me.Email_From_id Is Nothing Then
                Me.Email_From_id = Guid.Empty
            End If

            Dim dt As DataTable = TypeHelper.gf_GetDataTable("select top(1) ISNULL(email_signature,'') as email_signature, isnull(email_signature_type,'') as email_signature_type from user_sync_options where user_id='" & Me.Email_From_id.Value.ToString() & "'")
            ' gf_save calls this before buildOriginalMessageBody, so in a reply or forward the
            ' signature sits above the quoted original. Any HTML body set earlier is replaced by
            ' the plain text body.
            For Each dr In dt.Rows
                Me.email_text_body = Me.email_text_body & Environment.NewLine.ToString() & Environment.NewLine.ToString()
                Me.email_text_body = Me.email_text_body & dr("email_signature")
                Me.email_html_body = Me.email_text_body

            Next
        Catch ex As Exception

        End Try
    End Sub

End Class

Imports AO.CB
Imports System.Net.Mail
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web

Partial Public Class frmEmail
    Inherits System.Web.UI.Page
    Dim f_EmailFormat As String
    ' The report the form mails, kept in the user's session so that it reaches the Send postback
    Private Property f_ReportObj As ReportDocument
        Get
            Return CType(Session("frmEmail_ReportObj"), ReportDocument)
        End Get
        Set(value As ReportDocument)
            Session("frmEmail_ReportObj") = value
        End Set
    End Property
    Public f_AttachmentName As New System.Collections.ArrayList

    ''' <summary>
    ''' Page_Load rejects requests whose session was not set up by login, then does first-load setup
    ''' of recipients, subject, message and the report to mail. On a postback it only re-adds user
    ''' attachments. On every request it then fixes the export format and attachment name from
    ''' EmailType and reapplies the configured CC/BCC.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") holds the SessionID stored at login, so a new or expired session fails
        ' this test and gets the timeout message instead of the form.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End aborts the request, so nothing below runs for a stale session.
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            txtSubject.Text = Request.QueryString("EasyName")
            If Request.QueryString("EmailSessionID") <> Nothing Then
                ' EmailSessionID indexes g_ReportObjectMulEmail in fp_SendMail and
                ' fp_SetCustomSubjectAndAttachments. It is kept in ViewState so it is still there
                ' on the Send postback; a missing value means index 0, and CInt throws on a
                ' non-numeric value.
                ViewState("EmailSessionID") = CInt(Request.QueryString("EmailSessionID").ToString)
            Else
                ViewState("EmailSessionID") = 0
            End If
            ' Only the part after the last backslash is tested, case-insensitively. For example
            ' "C:\t\inv.rpc" gives "INV.RPC", so invoice templates load the user's saved message
            ' stored under "<USERID>_EMAIL_MESSAGE".
            If Request.QueryString("FullFileName") IsNot Nothing AndAlso Request.QueryString("FullFileName").Substring((Request.QueryString("FullFileName").LastIndexOf("\") + 1)).ToUpper.EndsWith(".RPC") Then
                txtMessage.Text = gf_GetSettings("", UCase(Session("gs_UserID")) & "_EMAIL_MESSAGE", "", "String")
            End If
            If txtMessage.Text <> "" Then
                ' The stored message is kept in a rich-text form and is converted to plain text
                ' before it is shown.
                txtMessage.Text = New project_doc_mergefield().CRTF2Text(txtMessage.Text)
            End If
            ' The disclaimer is appended after a carriage return even when no message was loaded,
            ' so the body then starts with that line break.
            txtMessage.Text = txtMessage.Text + vbCr + gf_GetSettings("", "SMTP_DISCLAIMER", "", "String")
            ' The client script cancels the postback when both To and CC are empty; fp_SendMail
            ' repeats the same test on the server.
            lnkSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")
            lnkCancel.Attributes.Add("onclick", "javascript:window.close();")

            ' UniqueKeyInvoice is appended to the "DynamicControls" session key, so each invoice
            ' keeps its own list of user-added attachment checkboxes. The list is reset here so a
            ' fresh window starts without earlier uploads.
            ViewState("UniqueKeyInvoice") = ""
            If Not IsNothing(Request.Params.Item("pInvNumber")) Then ViewState("UniqueKeyInvoice") = Request.Params.Item("pInvNumber")
            Session("DynamicControls" & ViewState("UniqueKeyInvoice")) = Nothing
            ' Two modes: False mails one report taken from the session, True mails every report
            ' collected in g_ReportObjectMulEmail as attachments of a single message.
            If Session("gbAttachInvtoSingleEmail") = False Then
                If Request.QueryString.Item("ReportDoc") IsNot Nothing Then
                    ' ReportDoc names the session key under which the calling page stored the
                    ' report; the report is copied into this page's own session slot so the Send
                    ' postback can reach it.
                    f_ReportObj = CType(Session.Item(Request.QueryString.Item("ReportDoc")), ReportDocument)
                    Dim lc_To As String = If(Request.Params("EmailTo") IsNot Nothing, Request.Params("EmailTo").Trim, "")
                    ' With no EmailTo parameter, the To box defaults to the configured sender
                    ' address.
                    If lc_To = "" Then lc_To = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                    Dim lc_Subject As String = If(Request.Params("pSubject") IsNot Nothing, Request.Params("pSubject").Trim, "")
                    If Not IsPostBack Then
                        txtTo.Text = lc_To
                        ' UrlDecode turns "%20" and "+" into spaces, so "Invoice%20INV01" shows as
                        ' "Invoice INV01".
                        txtSubject.Text = HttpUtility.UrlDecode(lc_Subject)
                    Else
                        If txtTo.Text = "" AndAlso lc_To <> "" Then txtTo.Text = lc_To
                        If txtSubject.Text = "" AndAlso lc_Subject <> "" Then txtSubject.Text = HttpUtility.UrlDecode(lc_Subject)
                    End If
                Else
                    ' Without a ReportDoc key, the report stored under "RptInEmail" is used.
                    f_ReportObj = CType(Session("RptInEmail"), ReportDocument)
                End If
                fp_SetCustomSubjectAndAttachments(f_ReportObj)
            Else
                ' Each entry of g_ReportObjectMulEmail is enumerated as a collection of reports.
                ' Every report adds its name to f_AttachmentName and sets the subject and message,
                ' so the last report's values remain in the text boxes.
                For Each lc_ReportObjMul As Object In g_ReportObjectMulEmail
                    For Each lc_Obj As Object In lc_ReportObjMul
                        Dim lc_ReportObjMul1 As ReportDocument = CType(lc_Obj, ReportDocument)
                        fp_SetCustomSubjectAndAttachments(lc_ReportObjMul1)
                        lc_Obj = lc_ReportObjMul1
                    Next
                Next
                If Request.QueryString("EmailTo") IsNot Nothing AndAlso Request.QueryString("EmailTo") <> "" Then
                    txtTo.Text = Request.QueryString("EmailTo")
                Else
                    txtTo.Text = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                End If
            End If

        ElseIf AttachmentTempName.Value <> "" Then
            ' On a postback, a non-empty AttachmentTempName carries the encoded path of a newly
            ' uploaded file; fp_AddAttachments adds its checkbox and rebuilds the earlier ones.
            fp_AddAttachments(AttachmentTempName.Value)
        End If

        ' EmailType is read on every request, postbacks included, because f_EmailFormat is a page
        ' field and must be set again before fp_SendMail reads it.
        If Not (Request.QueryString("EmailType") Is Nothing) Then
            Dim strOption As String = Request.QueryString("EmailType")
            Dim strFirst() As String = {"AND"}
            Dim strFileName As String = ""
            Dim strProjectNumber As String = ""
            If Me.ViewState("FileName") Is Nothing AndAlso Me.ViewState("FileName") = "" AndAlso f_ReportObj IsNot Nothing Then
                ' The invoice number is taken from the record selection formula: it is uppercased,
                ' split on "AND", and the first clause's text after "=" is kept. For example,
                ' {INVOICE.INVOICE_NUMBER} = "INV01" AND {X} = 1 gives "INV01" in quotes, which
                ' trims and strips to INV01.
                If f_ReportObj.RecordSelectionFormula.ToUpper.Split(strFirst, StringSplitOptions.None)(0).Split("=").Length > 1 Then strFileName = f_ReportObj.RecordSelectionFormula.ToUpper.Split(strFirst, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1).Trim.Replace("  )", "").Replace("""", "")
            Else
                strFileName = Me.ViewState("FileName")
            End If

            If strFileName <> "" Then
                ' Looks up the project number of that invoice, with single quotes doubled for the
                ' SQL literal. For project P100 and invoice INV01 the name becomes
                ' "P100_InvINV01", and it is cached in ViewState for later requests.
                strProjectNumber = "SELECT project_number FROM project WHERE project_id = (SELECT TOP 1 project_id FROM invoice WHERE invoice_number = '" + strFileName.Replace("'", "''") + "')"
                strProjectNumber = gf_ExecuteQueryScalar(strProjectNumber, HttpContext.Current.Session("cnGlobal"))
                If strProjectNumber <> "" Then
                    strFileName = strProjectNumber + "_Inv" + strFileName
                    Me.ViewState("FileName") = strFileName
                End If
            End If

            ' "0", "1" and "2" choose PDF, Excel and Word with a matching extension. The
            ' attachment box is only filled on first load in single-report mode, so user edits
            ' survive postbacks. Any other value leaves f_EmailFormat empty, which fp_SendMail
            ' exports as Word.
            Select Case strOption

                Case "0"
                    f_EmailFormat = "PDF"
                    If Session("gbAttachInvtoSingleEmail") = False AndAlso Not IsPostBack Then txtAttachment.Text = strFileName + ".pdf"
                Case "1"
                    f_EmailFormat = "EXCEL"
                    If Session("gbAttachInvtoSingleEmail") = False AndAlso Not IsPostBack Then txtAttachment.Text = strFileName + ".xls"
                Case "2"
                    f_EmailFormat = "WORD"
                    If Session("gbAttachInvtoSingleEmail") = False AndAlso Not IsPostBack Then txtAttachment.Text = strFileName + ".doc"
            End Select
        End If

        ' This second call runs after the attachment box got its extension above, so
        ' fp_SetCustomSubjectAndAttachments can now swap the base name for a custom one and keep
        ' the extension: "P100_InvINV01.pdf" with custom name "Inv_ABC" becomes "Inv_ABC.pdf".
        If Not IsPostBack AndAlso Session("gbAttachInvtoSingleEmail") = False Then fp_SetCustomSubjectAndAttachments(f_ReportObj)
        Dim lc_EmailCC As String = ""
        Dim lc_EmailBCC As String = ""
        ' When the posted hid_f field reads "1", the CC and BCC boxes keep what the user typed.
        ' Otherwise non-empty CC/BCC settings overwrite them on each request.
        If Request.Form("hid_f") Is Nothing OrElse Request.Form("hid_f") <> "1" Then
            lc_EmailCC = gf_GetSettings("", "SMTP_EMAIL_CC", "", "String")
            If lc_EmailCC <> "" Then
                txtCC.Text = lc_EmailCC
            End If
            lc_EmailBCC = gf_GetSettings("", "SMTP_EMAIL_BCC", "", "String")
            If lc_EmailBCC <> "" Then
                txtBCC.Text = lc_EmailBCC
            End If
        End If
    End Sub
    ''' <summary>
    ''' The button and the link share one handler, so both send the same way.
    ''' </summary>
    Protected Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click, lnkSend.Click
        fp_SendMail()
    End Sub
    ''' <summary>
    ''' fp_SendMail checks recipients and the SMTP server setting, and makes sure the exports folder
    ''' exists. It exports each report to a file there and attaches it, then adds the checked user
    ''' attachments. It then picks the sender, configures SmtpClient from the settings and sends.
    ''' The Finally block always releases files, session lists and the exports folder.
    ''' </summary>
    Sub fp_SendMail()

        ' Uses the same rule as the client script: with neither To nor CC filled, nothing is
        ' exported or sent.
        If txtTo.Text.Trim = "" And txtCC.Text.Trim = "" Then Exit Sub

        Dim lc_NewAttachmentPath As String = ""
        Dim strTo(5) As String
        ' strTo carries To, CC, subject, body and BCC in slots 0 to 4. Semicolons become commas
        ' because MailAddressCollection.Add parses a comma-separated list.
        strTo(0) = txtTo.Text.Trim.Replace(";", ",")
        strTo(1) = txtCC.Text.Trim.Replace(";", ",")  ''CC
        strTo(2) = txtSubject.Text.Trim 'Subject
        strTo(3) = txtMessage.Text 'Message
        strTo(4) = txtBCC.Text.Trim.Replace(";", ",") 'BCC

        '------------get settings if all set to send mail for basic SMTP-----------
        Dim strSenderName As String = "SMTPOUTGOINGMAILSERVER"
        ' The outgoing server setting is checked before any export, so a misconfigured system
        ' fails fast with an alert.
        strSenderName = gf_GetSettings("", strSenderName, "", "String")

        If strSenderName = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Warning!", "<script language=Javascript> alert('Invalid or Incomplete Mail settings specified in Preferences > System > Email Settings.'); </script>")
            Exit Sub
        End If

        ' One destination options object and one ExportOptions are reused for every report; only
        ' the disk file name and format change per iteration.
        Dim PDFFileOption As CrystalDecisions.Shared.DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions
        Dim ReportExportOptions As New ExportOptions
        Dim m_FileName As String = ""
        ' The exports folder is deleted with all its contents at the end of each send, so it is
        ' created again here. If creation fails, an HTML error is written and the response ends.
        m_FileName = gf_GetReportExportsPhysicalFolderPath(True)
        Try
            If (Not System.IO.Directory.Exists(m_FileName)) Then
                System.IO.Directory.CreateDirectory(m_FileName)
            End If
        Catch ex As Exception
            Dim lc_Msg As String = ""
            lc_Msg = "Report export request was denied by your server.<BR>"
            lc_Msg &= "It seems ReportExports folder is not given proper permissions on your web server.<BR>"
            lc_Msg += "Please contact " + Session("gs_MyProductName") + " administrator and refer to installation guide section - ReportExports Folder Permission.<BR>"

            Response.Write(gf_BuildHTMLErrMsg(lc_Msg, "", ""))
            Response.End()
        End Try
        Dim lc_FileName As String = txtAttachment.Text

        'delete existing file
        Try
            ' A leftover file with the target name is removed first; errors here are ignored.
            If (System.IO.File.Exists(m_FileName + "\" + lc_FileName)) Then System.IO.File.Delete(m_FileName + "\" + lc_FileName)
        Catch ex As Exception

        End Try

        If Session("gbAttachInvtoSingleEmail") = False Then
            ' In single-report mode the report is pushed into the same list the multi-report mode
            ' uses, so the loop below handles both modes alike. The EmailSessionID index must
            ' already exist in g_ReportObjectMulEmail.
            If f_ReportObj IsNot Nothing Then g_ReportObjectMulEmail(CInt(ViewState("EmailSessionID"))).Add(f_ReportObj)
        End If
        Dim smtp As New SmtpClient
        Dim message As New MailMessage
        Dim lc_From As String = ""
        Dim lc_Host As String = ""
        Dim lc_Port As String = ""
        Dim lc_Attachment As System.Net.Mail.Attachment = Nothing
        Dim i As Integer = 0
        ''Add attachment for each report
        For Each lc_rpt As ReportDocument In g_ReportObjectMulEmail(CInt(ViewState("EmailSessionID")))
            If Session("gbAttachInvtoSingleEmail") = True Then
                Dim lc_tempNewName As String = ""
                Dim stemp() As String = {"AND"}
                ' In multi-report mode, a first name is taken from the text after "=" in the first
                ' selection clause, but only when the formula has more than one "AND" clause.
                If lc_rpt.RecordSelectionFormula.ToUpper.Split(stemp, StringSplitOptions.RemoveEmptyEntries).Length > 1 AndAlso lc_rpt.RecordSelectionFormula.ToUpper.Split(stemp, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                    lc_tempNewName = lc_rpt.RecordSelectionFormula.ToUpper.Split(stemp, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
                End If
                ' With collected names or more than one report, the name is the second
                ' space-separated token after "=". For example, " "INV01" " splits to "", "INV01"
                ' in quotes, … and gives "Invoice No INV01.pdf". When that token is empty, the
                ' collected name plus the counter i is used instead, e.g. "Inv0.pdf".
                If f_AttachmentName.Count <> 0 Or g_ReportObjectMulEmail(CInt(ViewState("EmailSessionID"))).Count > 1 Then
                    lc_tempNewName = lc_rpt.RecordSelectionFormula.ToUpper.Split(stemp, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1).Split(" ")(1).Replace("""", "")
                    If lc_tempNewName <> "" Then
                        lc_FileName = "Invoice No " + lc_tempNewName + ".pdf"
                    Else
                        lc_FileName = f_AttachmentName(i).ToString + i.ToString + ".pdf"
                    End If
                    i = i + 1
                End If
                ' If that file already exists, the invoice text is appended before ".pdf" to keep
                ' names apart: "Invoice No INV01.pdf" becomes "Invoice No INV01INV01.pdf".
                If System.IO.File.Exists(m_FileName + "\" + lc_FileName) Then
                    lc_FileName = lc_FileName.Replace(".pdf", lc_tempNewName.Trim.Replace("'", "") + ".pdf")
                End If
            End If
            Try
                If f_EmailFormat = "PDF" Then
                    lc_NewAttachmentPath = m_FileName + "\" + lc_FileName
                    ' "<" and ">" are not allowed in Windows file names, so they are stripped from
                    ' the path before export.
                    If lc_NewAttachmentPath.Contains("<") Then lc_NewAttachmentPath = Replace(lc_NewAttachmentPath, "<", "")
                    If lc_NewAttachmentPath.Contains(">") Then lc_NewAttachmentPath = Replace(lc_NewAttachmentPath, ">", "")
                    ExportOptions.CreatePdfFormatOptions()
                    PDFFileOption.DiskFileName = lc_NewAttachmentPath
                    ReportExportOptions.ExportDestinationOptions = PDFFileOption
                    ReportExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    ReportExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
                ElseIf f_EmailFormat = "EXCEL" Then
                    lc_NewAttachmentPath = m_FileName + "\" + lc_FileName
                    If lc_NewAttachmentPath.Contains("<") Then lc_NewAttachmentPath = Replace(lc_NewAttachmentPath, "<", "")
                    If lc_NewAttachmentPath.Contains(">") Then lc_NewAttachmentPath = Replace(lc_NewAttachmentPath, ">", "")
                    ExportOptions.CreateExcelFormatOptions()
                    PDFFileOption.DiskFileName = lc_NewAttachmentPath
                    ReportExportOptions.ExportDestinationOptions = PDFFileOption
                    ReportExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    ReportExportOptions.ExportFormatType = ExportFormatType.Excel
                Else
                    lc_NewAttachmentPath = m_FileName + "\" + lc_FileName
                    If lc_NewAttachmentPath.Contains("<") Then lc_NewAttachmentPath = Replace(lc_NewAttachmentPath, "<", "")
                    If lc_NewAttachmentPath.Contains(">") Then lc_NewAttachmentPath = Replace(lc_NewAttachmentPath, ">", "")
                    ExportOptions.CreatePdfRtfWordFormatOptions()
                    PDFFileOption.DiskFileName = lc_NewAttachmentPath
                    ReportExportOptions.ExportDestinationOptions = PDFFileOption
                    ReportExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    ReportExportOptions.ExportFormatType = ExportFormatType.WordForWindows
                End If
                ' An empty list entry falls back to the report in "RptInEmail". Any export error
                ' is swallowed, and the attach step below then fails quietly too, so that report
                ' is simply missing from the mail.
                If lc_rpt Is Nothing AndAlso Session("RptInEmail") IsNot Nothing Then lc_rpt = CType(Session("RptInEmail"), ReportDocument)
                lc_rpt.Export(ReportExportOptions)
            Catch ex As Exception

            End Try
            Try
                ' Attachment opens the exported file. Only the last one is held in lc_Attachment;
                ' the rest are released when the message is disposed.
                lc_Attachment = New System.Net.Mail.Attachment(lc_NewAttachmentPath)
                message.Attachments.Add(lc_Attachment)
            Catch ex As Exception

            End Try
            ' Multi-report mode closes each report after export; in single-report mode the report
            ' stays in the session.
            If Session("gbAttachInvtoSingleEmail") = True Then
                lc_rpt.Close()
                lc_rpt.Dispose()
            End If
        Next
        Try
            message.To.Add(strTo(0))
            message.IsBodyHtml = True
            If strTo(1) <> "" Then message.CC.Add(strTo(1))
            If strTo(2) <> "" Then message.Subject = strTo(2)
            ' The body is sent as HTML, so CR-LF pairs typed in the message box become <br/> tags.
            If strTo(3) <> "" Then message.Body = strTo(3).Replace(Environment.NewLine, "<br/>")
            If strTo(4) <> "" Then message.Bcc.Add(strTo(4))
            If Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
                ' DynamicCheckBoxState holds checkbox IDs joined by "*", e.g. "chk0*chk2". Each
                ' listed checkbox is unchecked before attachments are added, so those files are
                ' left out.
                If DynamicCheckBoxState.Value <> "" Then
                    Dim lc_DynamicCheckBoxState() As String
                    lc_DynamicCheckBoxState = Nothing
                    lc_DynamicCheckBoxState = DynamicCheckBoxState.Value.Split("*")
                    Dim lc_len As Integer = lc_DynamicCheckBoxState.Length - 1
                    For sr As Integer = 0 To lc_len
                        For Each chkbox As CheckBox In Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice"))
                            If chkbox.ID = lc_DynamicCheckBoxState(sr) Then chkbox.Checked = False
                        Next
                    Next
                End If
                For Each chkbox As CheckBox In Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice"))
                    If chkbox.Checked Then
                        ' ToolTip holds the server path of the uploaded file, set by
                        ' fp_AddAttachments.
                        Dim lc_AddAttachment As New System.Net.Mail.Attachment(chkbox.ToolTip)
                        message.Attachments.Add(lc_AddAttachment)
                    End If
                Next
            End If

            ' The sender is the user's contact communication record of one fixed type, with quotes
            ' in the user ID doubled. Without one, the configured SMTP_EMAIL_FROM address is used,
            ' and if that is blank too the send stops with an alert.
            Dim aoFromContactEmail As String = gf_ExecuteQueryScalar(" SELECT TOP 1 CC.description FROM user_table UT INNER JOIN contact C ON UT.contact_id = C.contact_id INNER JOIN communications CC ON C.contact_id = CC.contact_id WHERE UT.user_id = '" & CStr(Session("gs_UserID") & "").Replace("'", "''") & "' AND CC.communication_type_id='00000002-0000-0000-0000-000000000000';", HttpContext.Current.Session("cnGlobal"))
            If aoFromContactEmail <> "" Then
                lc_From = aoFromContactEmail
            Else
                lc_From = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                If lc_From.Trim = "" Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Warning!", "<script language=Javascript> alert('Please specify an Email From Address in Mail Settings.'); </script>")
                    ' Exit Sub inside Try still runs the Finally cleanup, but skips the closing
                    ' script calls after it.
                    Exit Sub
                End If
            End If

            message.From = New MailAddress(lc_From)
            message.IsBodyHtml = True
            '--------------------SEND EMAIL WITH SMTP Client--------------------
            'SEND mail
            lc_Host = gf_GetSettings("", "SMTPOUTGOINGMAILSERVER", "", "String")
            If lc_Host.Trim <> "" Then
                smtp.Host = lc_Host
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Warning!", "<script language=Javascript> alert('Please specify SMTP Address in Mail Settings.'); </script>")
                ' Exit Try skips the rest of the setup and sending, runs Finally, and then carries
                ' on after End Try, so the CheckAfterSend script is still registered.
                Exit Try
            End If
            smtp.UseDefaultCredentials = False
            lc_Host = gf_GetSettings("", "SMTPOUTGOINGMAILSERVER", "", "String")
            If lc_Host <> "" Then
                smtp.Host = lc_Host  ''Get SMTP server
                lc_From = lc_Host
            End If
            lc_Port = gf_GetSettings("", "SMTPPORTNO", "", "String")
            If lc_Port <> "" Then
                ' CInt throws on a non-numeric port; the outer Catch then shows the generic
                ' failure alert.
                smtp.Port = CInt(lc_Port)
            End If
            lc_Host = gf_GetSettings("", "SMTPDELIVERYMETHOD", "", "String")
            If lc_Host <> "" Then
                ' "1" sends over the network and "2" drops the mail into the configured pickup
                ' folder. "3" or any other value uses the IIS pickup folder. A blank setting
                ' leaves SmtpClient's default.
                Select Case UCase(lc_Host)
                    Case "1"
                        smtp.DeliveryMethod = SmtpDeliveryMethod.Network  ''SEND on network
                    Case "2"
                        smtp.PickupDirectoryLocation = gf_GetSettings("", "SMTPPICKUPDIRNAME", "", "String")
                        smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory  ''Specified Pickup Directory
                    Case "3"
                        smtp.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis ''Pickup Directory From Iis
                    Case Else
                        smtp.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis ''Pickup Directory From Iis
                End Select
            End If
            lc_Host = gf_GetSettings("", "SMTPAUTHTYPE", "", "String")
            If lc_Host <> "" Then
                Dim credentials As New System.Net.NetworkCredential()
                ' "1" sends without credentials. Any other value loads the stored login and
                ' decrypts the stored password. Because Credentials is assigned after
                ' UseDefaultCredentials, the stored login is what gets used in both the "3" and
                ' the default case.
                Select Case UCase(lc_Host)
                    Case "1"
                        smtp.UseDefaultCredentials = False  '' anonymous
                    Case "3"
                        smtp.UseDefaultCredentials = True  ''Use Defined Credentials
                        lc_Host = gf_GetSettings("", "smtpLoginID", "", "String")
                        If lc_Host <> "" Then
                            credentials.UserName = lc_Host
                        End If
                        lc_Host = gf_GetSettings("", "smtpPassword", "", "String")
                        If lc_Host <> "" Then
                            credentials.Password = DoDecrypt(lc_Host)
                        End If
                        smtp.Credentials = credentials
                    Case Else
                        smtp.UseDefaultCredentials = False
                        lc_Host = gf_GetSettings("", "smtpLoginID", "", "String")
                        If lc_Host <> "" Then
                            credentials.UserName = lc_Host
                        End If
                        lc_Host = gf_GetSettings("", "smtpPassword", "", "String")
                        If lc_Host <> "" Then
                            credentials.Password = DoDecrypt(lc_Host)
                        End If
                        smtp.Credentials = credentials

                End Select

            End If
            lc_Host = gf_GetSettings("", "SMTPUSESSL", "", "String")
            ' A blank setting means no SSL; CBool accepts "True"/"False" or numeric text such as
            ' "1", and other text throws into the outer Catch.
            smtp.EnableSsl = (lc_Host <> "" AndAlso CBool(lc_Host))
            Try
                ' The flag is kept per session: once the server has rejected the user's own From
                ' address, later sends go straight to the configured sender with the user's
                ' address as Reply-To.
                If Session(Session.SessionID + "_USE_REPLY_TO") Is Nothing Then
                    smtp.Send(message)
                Else
                    Dim l_from As String = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                    message.ReplyTo = message.From
                    message.From = New MailAddress(l_from)
                    smtp.Send(message)
                End If
            Catch ex As Exception
                ' When the server's error text contains one of these responses, the mail is resent
                ' from the configured address with the original sender as Reply-To, and the flag
                ' is set for later sends. A failure of this resend falls to the outer Catch.
                If ex.Message.Contains("5.7.60 SMTP") OrElse ex.Message.Contains("5.7.1 Client") Then
                    Dim l_from As String = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                    message.ReplyTo = message.From
                    message.From = New MailAddress(l_from)
                    smtp.Send(message)
                    Session(Session.SessionID + "_USE_REPLY_TO") = "True"
                ElseIf ex.Message.ToUpper.Contains("FAILURE SENDING MAIL") Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> alert('" + ex.Message + "'); </script>")
                End If
            End Try
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
        Finally
            ' All cleanup steps share one Try, so the first failure silently skips the rest. The
            ' message is disposed before Kill because its attachments keep the exported files
            ' open, and deleting the folder removes every file exported there.
            Try
                message.Dispose()
                f_AttachmentName.Clear()
                ' Resets to single-report mode and empties the shared report list, so the next
                ' email window starts clean.
                Session("gbAttachInvtoSingleEmail") = False
                Session(" gs_EmailstrOption") = ""
                g_ReportObjectMulEmail(CInt(ViewState("EmailSessionID"))).Clear()
                If lc_Attachment IsNot Nothing Then lc_Attachment.Dispose()
                Kill(lc_NewAttachmentPath)
                Session.Item("DynamicControls") = Nothing
                Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")) = Nothing
                System.IO.Directory.Delete(m_FileName, True)
            Catch ex As Exception

            End Try
        End Try
        ' In a single-line If, both statements joined by ":" run only when ReportDoc is present;
        ' the caller's session copy of the report is then released.
        If Request.QueryString.Item("ReportDoc") IsNot Nothing Then Session.Remove(Request.QueryString.Item("ReportDoc")) : Session.Remove("DynamicControls" & ViewState("UniqueKeyInvoice"))
        ' CheckAfterSend is called on the client for every path that reaches this line, whether or
        ' not the mail went out.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> CheckAfterSend(window);</script>")

    End Sub
    ''' <summary>
    ''' The path arrives with "%2F" in place of each backslash, as written by fp_SaveUploadedFile.
    ''' "D:%2FExp%2Fa.pdf" shows the label "a.pdf" and stores "D:\Exp\a.pdf". A path outside the
    ''' exports folder is refused, and only the earlier checkboxes are rebuilt.
    ''' </summary>
    Private Sub fp_AddAttachments(ByVal pFilePath As String)
        Dim lc_obj As New CheckBox
        lc_obj.Text = pFilePath.Substring(pFilePath.LastIndexOf("%2F") + 3)
        pFilePath = pFilePath.Replace("%2F", "\")
        If Not fp_IsInReportExportsFolder(pFilePath) Then
            fp_RecreateDynamicControls()
            AttachmentTempName.Value = ""
            Exit Sub
        End If
        lc_obj.ToolTip = pFilePath
        lc_obj.Checked = True
        lc_obj.BackColor = System.Drawing.Color.AliceBlue
        If Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
            ' IDs follow the list length, so the checkboxes are chk0, chk1, and so on in upload
            ' order, matching the IDs the client sends back in DynamicCheckBoxState.
            lc_obj.ID = "chk" & CType(Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")), ArrayList).Count.ToString
        Else
            lc_obj.ID = "chk0"
        End If
        ' Earlier checkboxes are re-added first so the panel order matches the session list.
        fp_RecreateDynamicControls()
        lc_obj.Attributes.Add("onclick", "JavaScript:StoreState('" + lc_obj.ID + "');")
        pnlUserAttachments.Controls.Add(lc_obj)
        Dim lc_Dynamic As New ArrayList
        If Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
            lc_Dynamic = CType(Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")), ArrayList)
            lc_Dynamic.Add(lc_obj)
        Else
            lc_Dynamic.Add(lc_obj)
        End If
        Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")) = lc_Dynamic
        AttachmentTempName.Value = ""

        'Resize message box when new attachment added
        Dim l_UsrAttHeight As Integer = CInt(pnlUserAttachments.Height.ToString.Substring(0, pnlUserAttachments.Height.ToString.LastIndexOf("p")))
        Dim top As Integer = CInt(txtMessage.Style("top").ToString.Substring(0, txtMessage.Style("top").ToString.LastIndexOf("p")))
        txtMessage.Style("top") = (top + l_UsrAttHeight).ToString & "px"
        Dim l_txtMessageheight As String = txtMessage.Style("height").Replace("px", "")
        If l_txtMessageheight <> "" AndAlso CInt(l_txtMessageheight) > 0 Then
            Dim l_height As Integer = CInt(l_txtMessageheight) - l_UsrAttHeight
            txtMessage.Style("height") = (l_height).ToString & "px"
        End If

    End Sub
    ''' <summary>
    ''' Both paths go through GetFullPath so ".." segments are resolved before the prefix test. The
    ''' trailing backslash keeps a sibling such as "ReportExports2" from matching "ReportExports".
    ''' The test ignores case, and an invalid path returns False.
    ''' </summary>
    Private Function fp_IsInReportExportsFolder(ByVal pFilePath As String) As Boolean
        Dim lc_Base As String = gf_GetReportExportsPhysicalFolderPath(True)
        If lc_Base.EndsWith("\") = False Then lc_Base = lc_Base + "\"
        Try
            Dim lc_FullBase As String = System.IO.Path.GetFullPath(lc_Base)
            Dim lc_FullPath As String = System.IO.Path.GetFullPath(pFilePath)
            Return lc_FullPath.StartsWith(lc_FullBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Dynamically created controls do not survive between requests, so the checkboxes kept in the
    ''' session are added to the panel again with their onclick handler. When no list is stored,
    ''' nothing is added.
    ''' </summary>
    Private Sub fp_RecreateDynamicControls()
        Dim lc_RecreateCtrls As New ArrayList
        lc_RecreateCtrls = CType(Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")), ArrayList)
        If Session.Item("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
            For Each lc_attachment As Object In lc_RecreateCtrls
                lc_attachment.Attributes.Add("onclick", "JavaScript:StoreState('" & lc_attachment.ID & "');")
                pnlUserAttachments.Controls.Add(lc_attachment)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Only .RPC report files are treated as invoices and get an invoice number from the selection
    ''' formula, using the same parsing as Page_Load. The array from gf_BuildEmailElements is read
    ''' as custom subject, attachment name and message in slots 0 to 2, and a blank slot keeps the
    ''' current text.
    ''' </summary>
    Private Sub fp_SetCustomSubjectAndAttachments(ByRef pReportObj As ReportDocument)
        Dim strReportType As String = ""
        Dim strInvNumber As String = ""
        If pReportObj.FileName.Substring((pReportObj.FileName.LastIndexOf("\") + 1)).ToUpper.EndsWith(".RPC") Then
            strReportType = "INVOICE"
            Dim tempFormula() As String = {"AND"}
            If pReportObj.RecordSelectionFormula.ToUpper.Split(tempFormula, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then strInvNumber = pReportObj.RecordSelectionFormula.ToUpper.Split(tempFormula, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1).Trim.Replace("  )", "").Replace("""", "")
        End If
        Dim lc_CustomSubjectAttachmentMessage(3) As String
        If strReportType = "STATEMENT" Then
            lc_CustomSubjectAttachmentMessage = gf_BuildEmailElements(strReportType, strInvNumber, pReportObj.RecordSelectionFormula)
        Else
            lc_CustomSubjectAttachmentMessage = gf_BuildEmailElements(strReportType, strInvNumber, "")
        End If
        '---Check for single email
        If Session("gbAttachInvtoSingleEmail") = True Then
            lc_CustomSubjectAttachmentMessage = gf_BuildEmailElements(strReportType, strInvNumber, "")
            HttpContext.Current.Session("gs_Coname") = gf_ExecuteQueryScalar("SELECT company_name FROM ol_client;", HttpContext.Current.Session("cnGlobal"))
            If lc_CustomSubjectAttachmentMessage(0) <> Nothing Then
                txtSubject.Text = lc_CustomSubjectAttachmentMessage(0)
            Else
                txtSubject.Text = "Invoices from " + Trim(HttpContext.Current.Session("gs_CoName") & "")
            End If
            If lc_CustomSubjectAttachmentMessage(1) <> Nothing Then
                f_AttachmentName.Add(lc_CustomSubjectAttachmentMessage(1))
            Else
                ' Without a custom name, the report file name is used with ".rpc" removed; the
                ' Replace is case-sensitive, so "Inv.rpc" gives "Inv" but "Inv.RPC" keeps its
                ' extension.
                f_AttachmentName.Add(pReportObj.FileName.Substring((pReportObj.FileName.LastIndexOf("\") + 1)).Replace(".rpc", ""))
            End If
            If lc_CustomSubjectAttachmentMessage(2) <> "" Then txtMessage.Text = lc_CustomSubjectAttachmentMessage(2)
            Dim lc_RptName As String = pReportObj.FileName.Substring((pReportObj.FileName.LastIndexOf("\") + 1)).Replace(".rpc", ".pdf")
            ' The box only shows a summary such as "3 Attachments of Inv.pdf"; fp_SendMail builds
            ' the real per-report names.
            txtAttachment.Text = g_ReportObjectMulEmail(CInt(ViewState("EmailSessionID"))).Count.ToString & " Attachments of " & lc_RptName
        Else
            If txtAttachment.Text <> "" Then
                ' The current extension, from the last ".", is kept, so a custom name replaces
                ' only the base name.
                Dim lc_select As String = txtAttachment.Text.Substring(txtAttachment.Text.LastIndexOf("."))
                If lc_CustomSubjectAttachmentMessage IsNot Nothing AndAlso lc_CustomSubjectAttachmentMessage.Length <> 0 Then ''Custom sub,send, msg
                    If lc_CustomSubjectAttachmentMessage(0) <> "" Then txtSubject.Text = lc_CustomSubjectAttachmentMessage(0)
                    If lc_CustomSubjectAttachmentMessage(1) <> "" Then txtAttachment.Text = lc_CustomSubjectAttachmentMessage(1) + lc_select
                    ' The custom message replaces the body only while hdnChangeInMailMsg reads
                    ' "false".
                    If lc_CustomSubjectAttachmentMessage(2) <> "" AndAlso hdnChangeInMailMsg.Value = "false" Then txtMessage.Text = lc_CustomSubjectAttachmentMessage(2)
                End If
                Dim filename As String = txtAttachment.Text.Substring(0, txtAttachment.Text.LastIndexOf("."))
            End If
        End If
    End Sub
    Protected Sub cmdAddFile_Click(sender As Object, e As EventArgs) Handles cmdAddFile.Click
        fp_UploadFile()
    End Sub
    ''' <summary>
    ''' In HOST mode the upload goes to the template upload path; otherwise it becomes a mail
    ''' attachment.
    ''' </summary>
    Protected Sub fp_UploadFile()
        If Session("Mode") = "HOST" Then
            fp_UploadCustomReportsAndInvoices()
            Exit Sub
        End If
        If Not (fuFile.PostedFile Is Nothing) Then
            fp_SaveUploadedFile()
        End If
    End Sub

    Private Sub fp_UploadCustomReportsAndInvoices()
        If Not (fuFile.PostedFile Is Nothing) Then
            Dim filePath As String = ""
            Dim FileExtn As String = ""
            ' EntryType "21" stores a report template (.RPT) and "22" an invoice template (.RPC)
            ' under a per-database folder. Any other Source is handled as a normal mail
            ' attachment.
            If (ViewState("Source") = "ReportCenter" OrElse ViewState("Source") = "GlobalSettings") Then
                If ViewState("EntryType") = "21" Then
                    filePath = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                    FileExtn = ".RPT"
                ElseIf ViewState("EntryType") = "22" Then
                    filePath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                    FileExtn = ".RPC"
                End If

                Dim lc_PostedFile As HttpPostedFile = fuFile.PostedFile

                If lc_PostedFile.FileName <> "" Then
                    If Not System.IO.Directory.Exists(filePath) Then
                        Try
                            gp_ApplyFolderPermission(System.IO.Directory.CreateDirectory(filePath))
                        Catch ex As Exception
                            'If the target directory cannot be found message will be display to the user
                            divProgress.Style("display") = "none"
                            Alert.Show("Unable to locate the Custom Reports\Custom Invoices folder\n" +
                                    "\nEither the folder does not exist or you do not have proper permissions\n" +
                                    "to access this folder.\n")
                        End Try
                    End If
                    If filePath.EndsWith("\") = False Then
                        filePath = filePath + "\"
                        Session("CustomRepInv_filePath") = filePath
                    End If
                    ' GetFileName drops any client-side folder part of the posted name.
                    Dim vFileName As String = System.IO.Path.GetFileName(lc_PostedFile.FileName)
                    Dim vFullFileName As String = (filePath + vFileName)
                    Dim vFileNameWithoutExtension As String = ""
                    Dim vFileNameExtension As String = ""
                    Dim count As Integer
                    vFileNameExtension = System.IO.Path.GetExtension(vFileName)
                    If vFileNameExtension = "" Then
                        'The attached file does not have a program associated with it
                        divProgress.Style("display") = "none"
                        Alert.Show("This file does not have a program associated with it and therefore cannot be attached.")
                        Exit Sub
                    Else
                        ' The upload must have the extension the entry type expects; when
                        ' EntryType matches neither, FileExtn stays empty and no extension is
                        ' enforced.
                        If FileExtn.ToUpper = ".RPC" Then
                            If vFileNameExtension.ToUpper <> ".RPC" Then
                                'The attached file is not a RPC file
                                divProgress.Style("display") = "none"
                                Alert.Show("Please choose a valid Invoice Template.")
                                Exit Sub
                            End If
                        ElseIf FileExtn = ".RPT" Then
                            If vFileNameExtension.ToUpper <> ".RPT" Then
                                'The attached file is not a RPT file
                                divProgress.Style("display") = "none"
                                Alert.Show("Please choose a valid Report Template.")
                                Exit Sub
                            End If
                        End If
                    End If

                    vFileNameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(vFileName)
                    ' Existing names get a counter before the extension: with "inv.rpc" present
                    ' the file is saved as "inv1.rpc", then "inv2.rpc", and so on.
                    While System.IO.File.Exists(vFullFileName)
                        vFileNameExtension = System.IO.Path.GetExtension(vFileName)
                        count += 1
                        vFileName = vFileNameWithoutExtension & count & vFileNameExtension
                        vFullFileName = (filePath + vFileName)
                    End While
                    Try
                        gp_ApplyFolderFilePermission(vFullFileName)
                        lc_PostedFile.SaveAs(vFullFileName)
                    Catch ex As Exception
                        Alert.Show("Unable to save the selected file\n" +
                                "\nEither the folder does not exist or you do not have proper permissions\n" +
                                "to access this folder.\n")
                    End Try
                    divProgress.Style("display") = "none"
                    Dim l_File As String = System.IO.Path.GetFileName(vFullFileName)
                End If
                divProgress.Style("display") = "none"
            Else
                fp_SaveUploadedFile()
            End If
            divProgress.Style("display") = "none"
        End If
    End Sub

    ''' <summary>
    ''' fp_SaveUploadedFile saves the upload into the exports folder under a unique name and passes
    ''' its encoded path through AttachmentTempName to fp_AddAttachments. That adds a checked
    ''' checkbox whose file fp_SendMail attaches.
    ''' </summary>
    Private Sub fp_SaveUploadedFile()
        Dim lc_PostedFile As HttpPostedFile = fuFile.PostedFile
        If (Not (lc_PostedFile Is Nothing) AndAlso lc_PostedFile.FileName <> "") Then
            Dim filePath As String = ""
            filePath = gf_GetReportExportsPhysicalFolderPath(True)
            If filePath.EndsWith("\") = False Then
                filePath = filePath + "\"
                Session("LinkedFilePath") = filePath
            End If

            Dim vFileName As String = System.IO.Path.GetFileName(lc_PostedFile.FileName)
            Dim vFullFileName As String = (filePath + vFileName)
            Dim vFileNameWithoutExtension As String = ""
            Dim vFileNameExtension As String = ""
            Dim count As Integer
            vFileNameExtension = System.IO.Path.GetExtension(vFileName)
            If vFileNameExtension = "" Then
                'The attached file does not have a program associated with it
                Alert.Show("This file does not have a program associated with it and therefore cannot be attached.")
                Exit Sub
            End If
            vFileNameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(vFileName)
            While System.IO.File.Exists(vFullFileName)
                vFileNameExtension = System.IO.Path.GetExtension(vFileName)
                count += 1
                vFileName = vFileNameWithoutExtension & count & vFileNameExtension
                vFullFileName = (filePath + vFileName)
            End While
            Try
                lc_PostedFile.SaveAs(vFullFileName)
                Dim l_File As String = System.IO.Path.GetFileName(vFullFileName)
                ' Backslashes are stored as "%2F" and turned back by fp_AddAttachments, e.g.
                ' "D:\Exp\a1.pdf" becomes "D:%2FExp%2Fa1.pdf".
                Dim lc_update As String = vFullFileName.Replace("\", "%2F")
                AttachmentTempName.Value = lc_update
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try
        End If
        If AttachmentTempName.Value <> "" Then
            fp_AddAttachments(AttachmentTempName.Value)
        End If
    End Sub

End Class

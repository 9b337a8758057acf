' Formats contact names from a preference template, inserts and updates contact communication
' rows, writes a comma-separated row back into a Contact data table, and builds the settings text
' that the AppleScript side reads before a sync. The two communication helpers read the connection
' ("cnGlobal") and the client id ("gs_ol_client") from session state. They also thread a sort
' counter: the caller passes iSort and uses the returned value for the next entry.
' fp_UpdateContactTable depends on the dsSync and fAdap_Contact fields being loaded and configured
' before it is called. Every method catches its own exceptions and hands them to fp_LogSyncError,
' so a failure comes back as a default return value rather than as a thrown error.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports Microsoft.Win32
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' A 12-hour pattern with an AM/PM designator, for example "10:05:00 PM".
    ''' PrepAppleScriptControlFile formats the shifted last-sync date with it under the en-US
    ''' culture.
    ''' </summary>
    Private formatterWithTimeMeridian As String = "MM/dd/yyyy h:mm:ss tt"

    ''' <summary>
    ''' Pushes changed Contact rows back to the database in fp_UpdateContactTable. It must be
    ''' assigned, with an update command, before that method runs; otherwise the Update call throws
    ''' and the error is only logged.
    ''' </summary>
    Private fAdap_Contact As SqlDataAdapter
    ''' <summary>
    ''' Holds the table named "Contact" that fp_UpdateContactTable searches by ContactID. Its
    ''' columns must be in the same order as the comma-separated fields that method receives.
    ''' </summary>
    Private dsSync As New DataSet

    ''' <summary>
    ''' Formates the name of the contact according to format specified in preference.
    ''' </summary>
    ''' <param name="pFirstName">The p first name.</param>
    ''' <param name="pLastName">The p last name.</param>
    ''' <param name="pFirstInitial">The p first initial.</param>
    ''' <param name="pLastInitial">The p last initial.</param>
    ''' <param name="pMiddleInitial">The p middle initial.</param>
    ''' <returns>System.String.</returns>
    Private Function ff_FormatContactName(ByVal pFirstName As String, ByVal pLastName As String, ByVal pFirstInitial As String, ByVal pLastInitial As String, ByVal pMiddleInitial As String) As String
        'Return value
        Try
            ' The preference is a template with placeholders, and each placeholder is replaced by
            ' its argument. For example, "{lastname}, {firstname}" with "Smith" and "John" gives
            ' "Smith, John".
            Dim FormattedName As String = pref_User_functions.gf_GetPreferenceLocaleValue("contact_name_display_format")
            FormattedName = FormattedName.Replace("{firstname}", pFirstName)
            FormattedName = FormattedName.Replace("{lastname}", pLastName)
            FormattedName = FormattedName.Replace("{first-initial}", pFirstInitial)
            FormattedName = FormattedName.Replace("{last-initial}", pLastInitial)
            FormattedName = FormattedName.Replace("{middle-initial}", pMiddleInitial)
            FormattedName = FormattedName.Trim()
            ' Trim runs first, then one dangling comma left by an empty part is removed. With an
            ' empty last name, ", John" trims to ", John" and becomes " John", keeping its leading
            ' space. With an empty first name, "Smith, " trims to "Smith," and becomes "Smith".
            ' Because of ElseIf, at most one end is stripped.
            If FormattedName.StartsWith(",") Then
                FormattedName = FormattedName.Substring(1)
            ElseIf FormattedName.EndsWith(",") Then
                FormattedName = FormattedName.Substring(0, FormattedName.Length - 1)
            End If
            Return FormattedName

        Catch ex As Exception
            ' Errors are logged and the function ends without a Return, so the caller gets Nothing
            ' instead of a name.
            fp_LogSyncError(ex, "fp_FormatContactName", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Ff_s the save_ comuication.
    ''' </summary>
    ''' <param name="pCommuicationType">Type of the p comuication.</param>
    ''' <param name="pValue">The p value.</param>
    ''' <param name="pSystemTypeID">The p system type ID.</param>
    ''' <param name="pAddressID">The p address ID.</param>
    ''' <param name="pContactID">The p contact ID.</param>
    ''' <param name="iSort">The i sort.</param>
    ''' <param name="pPhoneLabel">The p phone label.</param>
    ''' <returns>System.Int32.</returns>
    Private Function ff_Save_Commuication(ByVal pCommuicationType As Guid, ByVal pValue As String, ByVal pSystemTypeID As Integer, _
                                         ByVal pAddressID As Guid, ByVal pContactID As Guid, ByVal iSort As Integer, Optional ByVal pPhoneLabel As String = "") As Integer


        Try
            ' Blank or whitespace-only values are skipped without an insert. iSort comes back
            ' unchanged, so the next saved value takes this sort slot.
            If pValue.Trim = "" Then Return iSort

            Dim cc As New ContactCommunicationDetails
            ' Each insert gets a fresh id. Changes to an existing row go through
            ' ff_Update_Commuication, which keeps the id it is given.
            cc.communication_id = Guid.NewGuid
            cc.address_id = pAddressID
            cc.contact_id = pContactID

            'Assumes ID of Communication Type Phone is correct. This is always set. If it does not exist in database,
            'RI constraints will throw an error during the cc.insertCommunication() method.
            'Preferences: If sync preferences has commands to save communication label, labels will be saved with values entered in sync.ini            
            'values dictionary
            'If pPhoneLabel blank, set defaults
            If Not pPhoneLabel = "" Then
                'Does label exist exist
                Dim sSQL As String = "SELECT communication_type_id FROM [pref_communication_types] WHERE UPPER(Description)='" & pPhoneLabel.ToUpper.Replace("'", "''") & "' AND system_type_id=1"
                ' The label is matched case-insensitively by uppercasing both sides, and single
                ' quotes are doubled so the label fits inside the SQL literal. An empty result
                ' means the label was not found, and pCommuicationType is used instead.
                Dim sLabelID As String = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                ' Guid.Parse throws on text that is not a GUID. That exception is caught below and
                ' logged, so nothing is inserted.
                If Not sLabelID = "" Then
                    'Label exists
                    cc.communication_type_id = Guid.Parse(sLabelID)
                Else
                    cc.communication_type_id = pCommuicationType
                End If
            Else
                cc.communication_type_id = pCommuicationType
            End If


            'Truncate communication description so that even if it is an address, it fits the table row width
            pValue = Left(pValue, 50)

            ' Left returns shorter strings unchanged. A 60-character value keeps only its first 50
            ' characters, whichever system type it belongs to.
            If pSystemTypeID = 1 OrElse pSystemTypeID = 2 OrElse pSystemTypeID = 6 Then
                cc.description = pValue

            Else
                cc.description = pValue
            End If

            ' Both the client id and the connection used for the label lookup come from session,
            ' so this must run inside a request whose session has been populated.
            cc.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            cc.system_type_id = pSystemTypeID
            cc.sort_order = iSort

            ' The insert happens before the counter moves. Example: iSort 3 stores sort_order 3
            ' and returns 4, which the caller passes in for the next value. If the insert throws,
            ' the catch logs it and the function returns 0, because no Return follows.
            cc.InsertCommunicatDetails()
            iSort = iSort + 1

            Return iSort

        Catch ex As Exception
            fp_LogSyncError(ex, "ff_SaveCommunication", "", "", "")
        End Try


    End Function
    ''' <summary>
    ''' Ff_s the update_ commuication.
    ''' </summary>
    ''' <param name="pCommuicationType">Type of the p comuication.</param>
    ''' <param name="pValue">The p value.</param>
    ''' <param name="pSystemTypeID">The p system type ID.</param>
    ''' <param name="pAddressID">The p address ID.</param>
    ''' <param name="pContactID">The p contact ID.</param>
    ''' <param name="iSort">The i sort.</param>
    ''' <param name="pCommunication_ID">The p communication_ ID.</param>
    ''' <param name="pPhoneLabel">The p phone label.</param>
    ''' <returns>System.Int32.</returns>
    Private Function ff_Update_Commuication(ByVal pCommuicationType As Guid, ByVal pValue As String, ByVal pSystemTypeID As Integer, _
                                          ByVal pAddressID As Guid, ByVal pContactID As Guid, ByVal iSort As Integer, ByVal pCommunication_ID As Guid, Optional ByVal pPhoneLabel As String = "") As Integer


        Try
            ' No new id is generated here; the given pCommunication_ID is kept. Blank values are
            ' not skipped as they are in ff_Save_Commuication, so an empty pValue is written as an
            ' empty description.
            Dim cc As New ContactCommunicationDetails(pCommunication_ID)
            cc.communication_id = pCommunication_ID
            cc.address_id = pAddressID
            cc.contact_id = pContactID
            'Preferences: If sync preferences has commands to save communication label, labels will be saved with values entered in sync.ini            
            'values dictionary
            'If pPhoneLabel blank, set defaults
            If Not pPhoneLabel = "" Then
                'Does label exist exist
                Dim sSQL As String = "SELECT communication_type_id FROM [pref_communication_types] WHERE UPPER(Description)='" & pPhoneLabel.ToUpper.Replace("'", "''") & "' AND system_type_id=1"
                ' Uses the same label lookup as the insert path: a case-insensitive match, falling
                ' back to pCommuicationType when the query returns an empty string.
                Dim sLabelID As String = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                If Not sLabelID = "" Then
                    'Label exists
                    cc.communication_type_id = Guid.Parse(sLabelID)
                Else
                    cc.communication_type_id = pCommuicationType
                End If
            Else
                cc.communication_type_id = pCommuicationType
            End If

            'Truncate communication description so that even if it is an address, it fits the table row width
            pValue = Left(pValue, 50)

            ' The description is truncated to 50 characters, as on insert, before it is stored.
            If pSystemTypeID = 1 OrElse pSystemTypeID = 2 OrElse pSystemTypeID = 6 Then
                cc.description = pValue

            Else
                cc.description = pValue
            End If

            cc.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            ' sort_order is not assigned, and iSort is returned unchanged, so an update never
            ' consumes a sort slot for the caller.
            cc.system_type_id = pSystemTypeID

            cc.UpdateCommunicationDetails()

            Return iSort

        Catch ex As Exception
            ' On error the failure is logged and the Integer function returns 0, not the caller's
            ' iSort.
            fp_LogSyncError(ex, "ff_UpdateCommunication", "", "", "")
        End Try


    End Function

    ''' <summary>
    ''' Fp_s the update_ contact table.
    ''' </summary>
    ''' <param name="pData">The p data.</param>
    ''' <returns>System.Object.</returns>
    Private Function fp_UpdateContactTable(ByRef pData As String)
        Try

            ' pData is one comma-separated row. Field 0 is the ContactID, and field i is written
            ' to column i. Values therefore cannot contain commas, and there must be at least as
            ' many fields as columns; fewer fields throw an index error, which is logged. When no
            ' row matches, Update still runs on the empty array and changes nothing.
            Dim strArr() As String = pData.Split(",")
            Dim mySelectedRows() As Data.DataRow

            'Select the row to be updated
            mySelectedRows = dsSync.Tables("Contact").Select("ContactID='" & strArr(0) & "'")

            'put values into those fields
            If mySelectedRows.Length > 0 Then
                ' Only the first matching row is written, column by column in ordinal order. Text
                ' that cannot be stored in a column's type makes the assignment throw, and the row
                ' is not saved.
                Dim i As Int32
                For i = 0 To dsSync.Tables("Contact").Columns.Count - 1
                    mySelectedRows(0).Item(i) = strArr(i)
                Next

            End If
            'Update the table with data in the dataset
            fAdap_Contact.Update(mySelectedRows)

        Catch ex As Exception
            ' All errors, including a failing Update, end here. The function has no declared
            ' return type and returns Nothing.
            fp_LogSyncError(ex, "fp_UpdateContactTable", "", "", "")
        End Try
    End Function

    ''' <summary>
    ''' Prepares the apple script control file.
    ''' </summary>
    ''' <param name="pType">Type of the p.</param>
    ''' <param name="pLastSyncDate">The p last sync date.</param>
    ''' <param name="pExportFolder">The p export folder.</param>
    ''' <param name="pEmailAttachmentFolder">The p email attachment folder.</param>
    ''' <param name="pContactApp">The p contact app.</param>
    ''' <param name="pEventApp">The p event app.</param>
    ''' <param name="pEmailApp">The p email app.</param>
    ''' <param name="pTimeDiffInSeconds">The p time diff in seconds.</param>
    ''' <returns>System.String.</returns>
    ''' <remarks>
    ''' PrepAppleScriptControlFile creates the file that AppleScript reads to get the settings it needs to begin the sync
    '   
    ''' </remarks>
    Private Function PrepAppleScriptControlFile(ByRef pType As String, ByRef pLastSyncDate As String, ByRef pExportFolder As String, ByRef pEmailAttachmentFolder As String, ByRef pContactApp As String, ByRef pEventApp As String, ByRef pEmailApp As String, Optional ByRef pTimeDiffInSeconds As Double = 0) As String
        Try
            ' Every command flag starts OFF. The Select below turns exactly one flag ON for a
            ' recognised pType; an unrecognised pType leaves all commands OFF in the output.
            Const endl As String = vbCrLf
            Dim sCreateContacts As String = "OFF"
            Dim sCreateMails As String = "OFF"
            Dim sCreateEvents As String = "OFF"
            Dim sDisplayContacts As String = "OFF"
            Dim sDisplayMails As String = "OFF"
            Dim sDisplayEvents As String = "OFF"
            Dim sSyncContacts As String = "OFF"
            Dim sSyncEmails As String = "OFF"
            Dim sSyncEvents As String = "OFF"

            ' DATEFORMAT is always written as US, which matches the en-US parsing and formatting
            ' of the last sync date below.
            Dim sDateFormat As String = "US"

            'Check type
            Select Case pType
                Case "SYNC_CONTACTS"
                    sSyncContacts = "ON"
                Case "SYNC_EMAILS"
                    sSyncEmails = "ON"
                    ' pLastSyncDate is ByRef, so clearing it here also clears the caller's
                    ' variable. The empty value then skips the time shift below.
                    If pEmailApp = "AppleMail" Then
                        'Sync records must start with current date during initial sync. Also, we don't increment this date because we want Apple Mail to process ALL existing email on first sync
                        pLastSyncDate = ""
                    End If
                Case "SYNC_EVENTS"
                    sSyncEvents = "ON"
                Case "DISPLAY_CONTACTS"
                    sDisplayContacts = "ON"
                Case "DISPLAY_EMAILS"
                    sDisplayMails = "ON"
                Case "DISPLAY_EVENTS"
                    sDisplayEvents = "ON"
                Case "CREATE_CONTACTS"
                    sCreateContacts = "ON"
                Case "CREATE_EMAILS"
                    sCreateMails = "ON"
                Case "CREATE_EVENTS"
                    sCreateEvents = "ON"
            End Select
            'Fix date so that sync date is adjusted to local time
            If pTimeDiffInSeconds <> 0 Then
                If pLastSyncDate <> "" Then
                    ' The date is first checked for validity in its US-converted form. It is then
                    ' parsed in en-US with the pattern from GetDateFormatter, shifted by
                    ' pTimeDiffInSeconds, and rewritten with formatterWithTimeMeridian. Example:
                    ' 10:00:00 AM with -3600 becomes 9:00:00 AM. A value that fails the check is
                    ' written out exactly as passed.
                    If IsDate(ConvertToUSDateFormat(pLastSyncDate)) Then
                        Dim sDate As DateTime = Nothing
                        ' If ParseExact rejects the text even though the check passed, the
                        ' exception is logged and the function returns Nothing.
                        sDate = DateAdd(DateInterval.Second, pTimeDiffInSeconds, DateTime.ParseExact(pLastSyncDate, GetDateFormatter(pLastSyncDate), New System.Globalization.CultureInfo("en-US")))
                        ' The result is assigned back to the ByRef argument, so the caller also
                        ' sees the shifted date.
                        pLastSyncDate = sDate.ToString(formatterWithTimeMeridian, New System.Globalization.CultureInfo("en-US", True))
                    End If
                End If
            End If
            ' The output is INI-style text. Lines starting with an apostrophe are comments, and
            ' the rest are KEY=VALUE pairs, grouped into misc settings, command toggles, target
            ' apps, last sync date, paths, file names, default labels and field mappings. In each
            ' path every "/" becomes ":", so "Users/x/Export" is written as "Users:x:Export". The
            ' last line writes the time difference negated, so -3600 appears as
            ' SERVER_CLIENT_TIME_DIFF_SECONDS=3600, with no line break after it.
            Return "" _
                & "' SynManager INI File" & endl _
                & "' Updated June 6, 2011" & endl _
                & "' Copyright 2011, BRINOMEX Software" & endl _
                & endl _
                & "'MISC" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "PARENT_PRODUCT_NAME=" & gs_ProductMode & endl _
                & "PURGE_LOG_DAYS=30" & endl _
                & "DATEFORMAT=" & sDateFormat & endl _
                & endl _
                & endl _
                & "'COMMANDS - One ore more of these commands may be toggled On or Off" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "CREATE_CONTACTS=" & sCreateContacts & endl _
                & "CREATE_EMAILS=" & sCreateMails & endl _
                & "CREATE_EVENTS=" & sCreateEvents & endl _
                & "DISPLAY_CONTACTS=" & sDisplayContacts & endl _
                & "DISPLAY_EMAILS=" & sDisplayMails & endl _
                & "DISPLAY_EVENTS=" & sDisplayEvents & endl _
                & "SYNC_CONTACTS=" & sSyncContacts & endl _
                & "SYNC_EMAILS=" & sSyncEmails & endl _
                & "SYNC_EVENTS=" & sSyncEvents & endl _
                & endl _
                & endl _
                & "' TARGET APPLICATIONS" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "APP_CONTACT=" & pContactApp & endl _
                & "APP_EMAIL=" & pEmailApp & endl _
                & "APP_EVENT=" & pEventApp & endl _
                & endl _
                & endl _
                & "' LAST SYNC DATE - The date of the last sync" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "LAST_SYNC_DATE=" & pLastSyncDate & endl _
                & endl _
                & endl _
                & "'PATHS" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "MER_PATH=" & pExportFolder.Replace("/", ":") & endl _
                & "DEFAULT_STORE_ATTACHMENTS_PATH_MAIL=" & pEmailAttachmentFolder.Replace("/", ":") & endl _
                & "DEFAULT_STORE_APPLESCRIPT_LOG_PATH=" & pExportFolder.Replace("/", ":") & endl _
                & endl _
                & endl _
                & "'MER FILES" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "EVENT_MER_FILE=AO_Event.mer" & endl _
                & "CONTACT_MER_FILE=AO_Contact.mer" & endl _
                & "EMAIL_MER_FILE=AO_EMail.mer" & endl _
                & "DELETED_MER_FILE=AO_Deleted_Items.mer" & endl _
                & endl _
                & "'CONTACT DEFAULT LABELS" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "CONTACT_PHONE1_LABEL=AO Phone 1" & endl _
                & "CONTACT_PHONE2_LABEL=AO Phone 2" & endl _
                & "CONTACT_PHONE3_LABEL=AO Phone 3" & endl _
                & "CONTACT_EMAIL1_LABEL=AO Email 1" & endl _
                & "CONTACT_EMAIL2_LABEL=AO Email 2" & endl _
                & "CONTACT_EMAIL3_LABEL=AO Email 3" & endl _
                & "CONTACT_FAX_LABEL=AO Fax" & endl _
                & "CONTACT_URL_LABEL=AO URL" & endl _
                & "CONTACT_MOBILE_LABEL=AO Mobile" & endl _
                & "CONTACT_ADDRESS_LABEL=AO Address" & endl _
                & endl _
                & "'CONTACT FIELD MAPPING - AppleScript_Field=Mer Field" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "FIELD_CONTACT_ID=ID" & endl _
                & "FIELD_CONTACT_SYNCID=SyncID" & endl _
                & "FIELD_CONTACT_MODIFY_DATE=Modify_Date" & endl _
                & "FIELD_CONTACT_MODIFY_TIME=Modify_Time" & endl _
                & "FIELD_CONTACT_COMPANY=Company" & endl _
                & "FIELD_CONTACT_FILE_AS=File_As" & endl _
                & "FIELD_CONTACT_FILE_SAL=Sal" & endl _
                & "FIELD_CONTACT_FIRST_NAME=First_Name" & endl _
                & "FIELD_CONTACT_LAST_NAME=Last_Name" & endl _
                & "FIELD_CONTACT_MIDDLE_NAME=Middle_Name" & endl _
                & "FIELD_CONTACT_JOB_TITLE=Job_Title" & endl _
                & "FIELD_CONTACT_BUSINESS_ADDRESS=Business_Address" & endl _
                & "FIELD_CONTACT_BUSINESS_CITY=Business_City" & endl _
                & "FIELD_CONTACT_BUSINESS_STATE=Business_State" & endl _
                & "FIELD_CONTACT_BUSINESS_ZIP=Business_Zip" & endl _
                & "FIELD_CONTACT_BUSINESS_COUNTRY=Business_Country" & endl _
                & "FIELD_CONTACT_NOTES=Notes" & endl _
                & "FIELD_CONTACT_CATEGORIES=Categories" & endl _
                & "FIELD_CONTACT_BUSINESS_FAX=Business_Fax" & endl _
                & "FIELD_CONTACT_BUSINESS_URL=BusinessHomePage" & endl _
                & "FIELD_CONTACT_BUSINESS_PHONE1=Business_Phone1" & endl _
                & "FIELD_CONTACT_BUSINESS_PHONE2=Business_Phone2" & endl _
                & "FIELD_CONTACT_BUSINESS_PHONE3=Business_Phone3" & endl _
                & "FIELD_CONTACT_EMAIL1=Email1" & endl _
                & "FIELD_CONTACT_EMAIL2=Email2" & endl _
                & "FIELD_CONTACT_EMAIL3=Email3" & endl _
                & "FIELD_CONTACT_MOBILE_PHONE=Mobile_Phone" & endl _
                & "FIELD_CONTACT_PATH=PATH" & endl _
                & "FIELD_CONTACT_PHONE1_LABEL=Phone1_Label" & endl _
                & "FIELD_CONTACT_PHONE2_LABEL=Phone2_Label" & endl _
                & "FIELD_CONTACT_PHONE3_LABEL=Phone3_Label" & endl _
                & "FIELD_CONTACT_EMAIL1_LABEL=Email1_Label" & endl _
                & "FIELD_CONTACT_EMAIL2_LABEL=Email2_Label" & endl _
                & "FIELD_CONTACT_EMAIL3_LABEL=Email3_Label" & endl _
                & "FIELD_CONTACT_FAX_LABEL=Fax_Label" & endl _
                & "FIELD_CONTACT_URL_LABEL=URL_Label" & endl _
                & "FIELD_CONTACT_MOBILE_LABEL=Mobile_Label" & endl _
                & "FIELD_CONTACT_ADDRESS_LABEL=Address_Label" & endl _
                & "' FIELD_CONTACT_ATTACHMENTS_PATH=Attachments_Path" & endl _
                & "' FIELD_CONTACT_ATTACHMENTS_ORIGINAL=Attachments_Original" & endl _
                & "' FIELD_CONTACT_ATTACHMENTS_ENCODED=Attachments_Encoded" & endl _
                & "' FIELD_CONTACT_MESSAGE_CLASS=Message_Class" & endl _
                & endl _
                & endl _
                & "'EMAIL FIELD MAPPING - AppleScript_Field=Mer Field" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "FIELD_EMAIL_ID=ID" & endl _
                & "FIELD_EMAIL_SYNCID=SyncID" & endl _
                & "FIELD_EMAIL_MODIFY_DATE=Modify_Date" & endl _
                & "FIELD_EMAIL_MODIFY_TIME=Modify_Time" & endl _
                & "FIELD_EMAIL_ATTACHMENTS_ORIGINAL=Attachments_Original" & endl _
                & "FIELD_EMAIL_ATTACHMENTS_ENCODED=Attachments_Encoded" & endl _
                & "FIELD_EMAIL_EMAIL_TO=Email_To" & endl _
                & "FIELD_EMAIL_EMAIL_CC=Email_CC" & endl _
                & "FIELD_EMAIL_EMAIL_BCC=Email_BCC" & endl _
                & "FIELD_EMAIL_EMAIL_BODY=Email_TextBody" & endl _
                & "FIELD_EMAIL_EMAIL_FROM=Email_From" & endl _
                & "FIELD_EMAIL_EMAIL_SENT_ON=SentOn" & endl _
                & "FIELD_EMAIL_EMAIL_SUBJECT=Email_Subject" & endl _
                & "FIELD_EMAIL_PATH=PATH" & endl _
                & "FIELD_EMAIL_CATEGORY=Category" & endl _
                & "' FIELD_EMAIL_EMAIL_TYPE=Email_Type" & endl _
                & "' FIELD_EMAIL_MESSAGE_CLASS=Message_Class" & endl _
                & "' FIELD_EMAIL_EMAIL_HTMLBODY=Email_HTMLBody" & endl _
                & "' FIELD_EMAIL_ATTACHMENTS=Attachments" & endl _
                & "' FIELD_EMAIL_ATTACHMENTS_PATH=Attachments_Path" & endl _
                & endl _
                & endl _
                & "'EVENT FIELD MAPPING - AppleScript_Field=Mer Field" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "FIELD_EVENT_ID=ID" & endl _
                & "FIELD_EVENT_SYNCID=SyncID" & endl _
                & "FIELD_EVENT_MODIFY_DATE=Modify_Date" & endl _
                & "FIELD_EVENT_MODIFY_TIME=Modify_Time" & endl _
                & "FIELD_EVENT_SUBJECT=Subject" & endl _
                & "FIELD_EVENT_STARTDATE=StartDate" & endl _
                & "FIELD_EVENT_ENDDATE=EndDate" & endl _
                & "FIELD_EVENT_DURATION=Duration" & endl _
                & "FIELD_EVENT_BODY=Body" & endl _
                & "FIELD_EVENT_FULLDAY=FullDay" & endl _
                & "FIELD_EVENT_ATTENDEES=Attendees" & endl _
                & "FIELD_EVENT_PATH=PATH" & endl _
                & "' FIELD_EVENT_ATTACHMENTS_PATH=Attachments_Path" & endl _
                & "' FIELD_EVENT_ATTACHMENTS_ORIGINAL=Attachments_Original" & endl _
                & "' FIELD_EVENT_ATTACHMENTS_ENCODED=Attachments_Encoded" & endl _
                & "' FIELD_EVENT_MESSAGE_CLASS=Message_Class" & endl _
                & endl _
                & endl _
                & "'DELETED ITEMS FIELD MAPPING - AppleScript_Field=Mer Field" & endl _
                & "'--------------------------------------------------------------" & endl _
                & "FIELD_DELETEDITEMS_SYNCID=SyncID" & endl _
                & "FIELD_DELETEDITEMS_ITEMTYPE=ItemType" & endl _
                & "FIELD_DELETEDITEMS_DELETEDATE=DeleteDate" & endl _
                & "FIELD_DELETEDITEMS_DELETETIME=DeleteTime" & endl _
                & "FIELD_DELETEDITEMS_ITEMPATH=ItemPath" & endl _
                & "SERVER_CLIENT_TIME_DIFF_SECONDS=" & pTimeDiffInSeconds * -1
        Catch ex As Exception
            ' Errors are logged and the function returns Nothing, so the caller receives no
            ' control text to write.
            fp_LogSyncError(ex, "PrepAppleScriptControlFile", "", "", "")
        End Try
    End Function

End Class

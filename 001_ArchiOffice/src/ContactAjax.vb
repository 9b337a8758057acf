Imports ArchiOffice
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Mail
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Handles AJAX requests for the contact screens, choosing the work from the "operation" query
''' value; IRequiresSessionState gives the handler the Session values that every method reads.
''' </summary>
Public Class ContactAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set by ProcessRequest just before calling saveContactActiveInactive, which reads it to pick
    ''' between the active/inactive branch and the billing-checkbox branch.
    ''' </summary>
    Private ls_FunctionName As String


    ''' <summary>
    ''' Each branch upper-cases the operation and compares it, so matching ignores case
    ''' ("swapAddressTabs" matches SWAPADDRESSTABS); an operation that matches no branch writes
    ''' nothing to the response.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        If context.Request.QueryString("operation").ToUpper = "SAVECONTACTACTIVEINACTIVE" Then

            ' SAVECONTACTACTIVEINACTIVE and SAVECONTACTBILLINGCHECKBOX both call
            ' saveContactActiveInactive; only the value stored in ls_FunctionName tells them
            ' apart.
            ls_FunctionName = "saveContactActiveInactive"
            saveContactActiveInactive(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "SAVECONTACTBILLINGCHECKBOX" Then
            ls_FunctionName = "saveContactBillingCheckbox"
            saveContactActiveInactive(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "SAVENEWCONTACTNAME" Then
            ls_FunctionName = "SaveNewContactName"
            SaveNewContactName(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "RENAMEADDRESSTAB" Then
            ' The operations from here on leave ls_FunctionName unset, because none of their
            ' methods reads it.
            RenameAddressTab(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "SWAPADDRESSTABS" Then
            SwapAddressTabs(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "CHECKFORDEFAULTTABNAMES" Then
            CheckForDefaultTabNames(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "CANDELETETAB" Then
            CanDeleteTab(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "GETNEWCOMMUNICATIONTYPE" Then
            GetNewCommunicationType(context)
            Exit Sub
        ElseIf context.Request.QueryString("operation").ToUpper = "SHOWTOTALRECORDS" Then
            showTotalRecords(context)

        End If
    End Sub

    ''' <summary>
    ''' Doubles every apostrophe so the value stays inside the single-quoted SQL literal it is
    ''' joined into, e.g. O'Neil becomes O''Neil; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function lf_SqlText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Looks up the icon and system type for the posted communication type and writes them as a
    ''' JSON object with URL and System_ID; any exception ends the request with an empty response.
    ''' </summary>
    Protected Sub GetNewCommunicationType(ByVal context As HttpContext)

        Try

            Dim ls_contactId As String = context.Session("ContactId")
            Dim ls_newCommID As String = context.Request.Form("Communication_type")

            ' item_image holds a number that is read as a value of the Image_Type_Vale enum below.
            Dim ls_imageType As String = gf_ExecuteQueryScalar("Select item_image FROM pref_communication_types where communication_type_id='" & lf_SqlText(ls_newCommID) & "'", HttpContext.Current.Session("cnGlobal"))

            ' An empty item_image, or one that is only "&nbsp;", counts as 0; the enum member name
            ' becomes the file name with "__" turned into ".", so a member named icon__gif gives
            ' ../images/icon.gif.
            Dim ls_imageSrc As String = "../images/" & [Enum].GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(If(ls_imageType.Replace("&nbsp;", "") = "", 0, ls_imageType))).Replace("__", ".")

            ' The system type comes from the DataTable cached in Session("CommunicationDD"), not
            ' from the database; if no row matches, (0) throws and the catch leaves the response
            ' empty.
            Dim ls_newCommSystemType As String = CType(HttpContext.Current.Session("CommunicationDD"), DataTable).Select("communication_type_id ='" & lf_SqlText(ls_newCommID) & "'")(0).
           Item("system_type_id").ToString()

            Dim communicationDetails As String = ""

            ' The JSON text is built by concatenation, e.g.
            ' {"URL":"../images/icon.gif","System_ID":"3"}.
            communicationDetails = "{""URL"":""" & ls_imageSrc & """,""System_ID"":""" & ls_newCommSystemType & """}"
            context.Response.Write(communicationDetails)

        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' Counts the rows of the query stored in Session("ShowTotalRecordsSQL") by wrapping it as a
    ''' derived table, e.g. SELECT * FROM CONTACT becomes Select count(*) from ( SELECT * FROM
    ''' CONTACT ) AO.
    ''' </summary>
    Protected Sub showTotalRecords(ByVal context As HttpContext)

        Try

            ' Appending "" turns a missing session value into an empty string; the whole query,
            ' including any quoted literals, is upper-cased before it runs.
            Dim SQL As String = (context.Session("ShowTotalRecordsSQL") & "").ToUpper
            If (SQL.Contains("SELECT")) Then
                SQL = "Select count(*) from ( " & SQL & " ) AO "
                context.Response.Write(gf_ExecuteQueryScalar(SQL, HttpContext.Current.Session("cnGlobl")))
            Else
                ' Text without SELECT is not run; it is echoed HTML-encoded, so a missing session
                ' value writes an empty response.
                context.Response.Write(HttpUtility.HtmlEncode(SQL))
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Renames one address tab, then reads the name back from the database and writes it, so the
    ''' client shows the stored value rather than what it sent.
    ''' </summary>
    Protected Sub RenameAddressTab(ByVal context As HttpContext)
        Try
            Dim ls_SQL As String = ""
            Dim ls_contactId As String = context.Request.Form("ContactId")
            ' The form key is spelled "adressid"; the client must post that exact name.
            Dim ls_addressId As String = context.Request.Form("adressid")
            Dim ls_newTabName As String = context.Request.Form("tab_name")

            ls_SQL = "UPDATE address SET tab_name='" & lf_SqlText(ls_newTabName) & "' WHERE address_id='" & lf_SqlText(ls_addressId) & "'"

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobl"), ls_SQL)

            ls_SQL = "Select tab_name FROM address WHERE address_id='" & lf_SqlText(ls_addressId) & "'"

            context.Response.Write(gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobl")))
        Catch ex As Exception

            ' An empty response is the failure signal for the client.
            context.Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Reorders a contact's address tabs: the posted "Tabs" text is read in pairs and each pair's
    ''' second item is an address id, numbered 1, 2, 3 in list order; e.g. "A#id1#B#id2" sets id1 to
    ''' tab 1 and id2 to tab 2.
    ''' </summary>
    Protected Sub SwapAddressTabs(ByVal context As HttpContext)
        Try
            Dim ls_SQL As String = ""
            ' Only the odd indexes of the split list are read, as address ids; with an odd item
            ' count, t + 1 runs past the end and the catch fires after the earlier updates have
            ' already run.
            Dim ls_Tabs() As String = context.Request.Form("Tabs").Split("#")
            Dim ls_contactId As String = context.Request.Form("ContactId")
            Dim i As Integer = 1
            'perform the updates to the database 
            For t As Integer = 0 To ls_Tabs.Length - 1 Step 2
                ' The contact_id condition limits the change to addresses of the posted contact.
                ls_SQL = "UPDATE address SET tab_number='" & i.ToString & "' WHERE contact_id='" & lf_SqlText(ls_contactId) & "' AND address_id='" & lf_SqlText(ls_Tabs(t + 1).ToString.Trim) & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                i += 1
            Next

            'now get the tab names 
            ls_SQL = "Select tab_name FROM address WHERE contact_id='" & lf_SqlText(ls_contactId) & "' ORDER BY tab_number"
            ' The names are read back in the new tab_number order so the client can relabel its
            ' tabs.
            Dim dt As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)
            Dim tab_names As String = ""
            For Each dr As DataRow In dt.Rows
                ' Blank names are skipped, so the result can hold fewer names than tabs; the rest
                ' are joined with "#", e.g. "Home#Office".
                If dr.Item("tab_name").ToString.Trim <> "" Then
                    If tab_names = "" Then
                        tab_names = dr.Item("tab_name")
                    Else
                        tab_names = tab_names & "#" & dr.Item("tab_name")

                    End If
                End If
            Next

            context.Response.Write(tab_names.Trim)

        Catch ex As Exception
            context.Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the tab names still free. With a contact id, it uses descriptions from value list
    ''' vl_id 19 of the session's client that none of that contact's addresses use, comparing a
    ''' stored 'undefined' as ''. Without one, it uses pref_address_tab descriptions not used by any
    ''' address.
    ''' </summary>
    Protected Sub CheckForDefaultTabNames(ByVal context As HttpContext)

        Try
            Dim ls_SQL As String = ""
            Dim ls_contactId As String = context.Request.Form("ContactId")
            Dim dt As DataTable
            Dim responseRecord As String = ""
            If ls_contactId IsNot Nothing AndAlso ls_contactId <> "" Then
                ls_SQL = "SELECT DISTINCT  Case WHEN convert(varchar(100),[value_lists_values].description)='' THEN 'undefined' ELSE convert(varchar(100),[value_lists_values].description) END  AS tab_name"
                ls_SQL = ls_SQL & " from  [value_lists_values] where vl_id=19 AND "
                ls_SQL = ls_SQL & "convert(varchar(100),[value_lists_values].description ) NOT IN "
                ls_SQL = ls_SQL & "(SELECT Case WHEN convert(varchar(100),tab_name)='undefined' THEN '' Else convert(varchar(100),tab_name)  END  from address"
                ' The client id is passed through CInt, so a number is placed into the SQL text.
                ls_SQL = ls_SQL & " where contact_id = '" & lf_SqlText(ls_contactId.ToString()) & "') and ol_client_id = " & CInt(HttpContext.Current.Session("gs_ol_client")) & " AND description <> '';"
            Else
                ls_SQL = "SELECT DISTINCT  convert(varchar(100),[pref_address_tab].description) AS tab_name"
                ls_SQL = ls_SQL & " from  [pref_address_tab] WHERE convert(varchar(100),[pref_address_tab].description ) NOT IN (SELECT convert(varchar(100),tab_name) from address) "
            End If


            dt = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), ls_SQL, 0, 4, CInt(HttpContext.Current.Session("MaximumRecords")), True)
            context.Response.ContentType = "application/json"
            If dt.Rows.Count > 0 Then
                ' The keys after valuesLeft are row indexes, e.g.
                ' {"valuesLeft":"true","0":"Home","1":"Office"}.
                responseRecord = "{""valuesLeft"":""true"""
                For rowCount As Integer = 0 To dt.Rows.Count - 1
                    responseRecord = responseRecord & ",""" & rowCount.ToString & """:""" & dt.Rows(rowCount).Item("tab_name").ToString & """"
                Next
                responseRecord = responseRecord & "}"
            Else

                ' With no free names left, the client gets only valuesLeft false.
                responseRecord = "{""valuesLeft"":""false""}"
            End If
            context.Response.Write(responseRecord)

        Catch ex As Exception

            context.Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether an address tab may be deleted. If its billing_flag is not "1", the answer is
    ''' yes. For a billing address, the answer is yes only when the contact has zero invoice rows
    ''' and zero transaction rows; e.g. billing 1, 0 invoices, 2 transactions gives no.
    ''' </summary>
    Protected Sub CanDeleteTab(ByVal context As HttpContext)
        Try
            Dim ls_SQL As String = ""
            Dim ls_contactId As String = context.Request.Form("ContactId")
            Dim ls_addressId As String = context.Request.Form("AddressId")
            Dim responseRecord As String = ""
            Dim ls_recordCount As String = ""
            If ls_contactId IsNot Nothing Or ls_contactId <> "" Then
                ls_SQL = "Select billing_flag from address where contact_id='" & lf_SqlText(ls_contactId.ToString()) & "' and address_id='" & lf_SqlText(ls_addressId.ToString()) & "'"
            End If

            ' Any scalar other than the text "1" counts as a non-billing address and answers yes
            ' at once.
            If Convert.ToString(gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))) <> "1" Then
                responseRecord = "{""canDelete"":""yes""}"
                context.Response.Write(responseRecord)
                Exit Sub
            Else

                ls_SQL = "SELECT COUNT(contact_id) FROM invoice WHERE contact_id='" & lf_SqlText(ls_contactId) & "'"
                ls_recordCount = gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))

                ' An empty or non-numeric invoice count fails this test and falls through to the
                ' "no" answer.
                If ls_recordCount <> "" AndAlso IsNumeric(ls_recordCount) AndAlso CInt(ls_recordCount) = 0 Then
                    ls_SQL = "SELECT COUNT(contact_id) FROM transaction_table WHERE contact_id='" & lf_SqlText(ls_contactId) & "'"
                    ls_recordCount = gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal"))
                    If CInt(ls_recordCount) = 0 Then

                        responseRecord = "{""canDelete"":""yes""}"
                        context.Response.Write(responseRecord)
                        Exit Sub
                    End If
                End If
            End If


            responseRecord = "{""canDelete"":""no""}"

            context.Response.Write(responseRecord)
        Catch ex As Exception

            context.Response.Write("")
        End Try
    End Sub
    ''' <summary>
    ''' When IsSave is true, updates the contact's name columns and the linked user name; in both
    ''' cases it then returns first|middle|last, e.g. "John|Q|Smith", prefixed with "FillDialog|"
    ''' when nothing was saved so the client can fill its dialog.
    ''' </summary>
    Protected Sub SaveNewContactName(ByVal context As HttpContext)

        Try
            Dim ls_SQL As String = ""
            Dim ls_contactId As String = context.Request.Form("hiddenContactId")
            Dim FirstName As String = context.Request.Form("CFN")
            Dim MiddleName As String = context.Request.Form("CMI")
            Dim LastName As String = context.Request.Form("CLN")
            ' The posted text is converted to Boolean, so "true" and "false" work; a missing or
            ' other value throws and the catch writes an empty response.
            Dim Issave As Boolean = context.Request.Form("IsSave")
            Dim Clc_Name As String = context.Request.Form("Clc_Name")

            If Issave Then
                ' The N'' literals keep Unicode text; contact_name joins first, middle and last
                ' with single spaces, so an empty middle name gives "John  Smith" with two spaces.
                ls_SQL = "UPDATE Contact SET first_name = N'" & lf_SqlText(FirstName) & "',middle_initial = N'" & lf_SqlText(MiddleName) & "',last_name = N'" & lf_SqlText(LastName) &
                    "', clc_contact_name_display = N'" & lf_SqlText(Clc_Name) & "',contact_name = N'" & lf_SqlText(FirstName) & " " & lf_SqlText(MiddleName) & " " & lf_SqlText(LastName) & "' WHERE contact_id='" & lf_SqlText(ls_contactId) & "'"


                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobl"), ls_SQL)

                ' The user display name is first and last name only, with no middle initial, for
                ' user_table rows linked to this contact.
                ls_SQL = "UPDATE user_table SET clc_user_name = N'" & lf_SqlText(FirstName) & "' + ' ' + N'" & lf_SqlText(LastName) & "' WHERE contact_id='" & lf_SqlText(ls_contactId) & "'"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobl"), ls_SQL)
            End If

            ls_SQL = "select ISNULL(first_name,'') + '|' + ISNULL(middle_initial,'') + '|' + ISNULL(last_name,'') as Name from Contact WHERE contact_id='" & lf_SqlText(ls_contactId) & "'"
            If (Issave = False) Then
                context.Response.Write("FillDialog|" & gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobl")))
            Else
                context.Response.Write(gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobl")))
            End If

        Catch ex As Exception

            context.Response.Write("")
        End Try
    End Sub
    '*************************************************************************
    ' 
    ' From the Active/InActive Check box function to save the active and inactive
    ' status.
    ' we need also call the  billing, directory, mailing and sync flag 
    ' which are used in the list part. The flag those will check from the same 
    ' click event.
    '**************************************************************************
#Region "saveContactActiveInactive"

    ''' <summary>
    ''' Handles both checkbox operations for one contact and writes "true" when every step finishes
    ''' or "false" on any exception, including a hiddenContactId that is not a GUID. Contact flags
    ''' are saved through contact.Update; address flags are saved to the selected tab.
    ''' </summary>
    Protected Sub saveContactActiveInactive(ByVal context As HttpContext)

        Try

            context.Response.ContentType = "text/plain"

            Dim ls_contactId As String = context.Request.Form("hiddenContactId")
            Dim contact As Contact = New Contact(Guid.Parse(ls_contactId))
            Dim addressdetails As ContactAddressdetails = New ContactAddressdetails
            contact.contact_id = Guid.Parse(ls_contactId)
            addressdetails.contact_id = Guid.Parse(ls_contactId)
            '**************************************************************************
            ' As per todays change the address information also save, there we need the 
            ' active tab(address id) 
            '**************************************************************************
            Dim address_tab_id As String = Mid(context.Request.Form("selectedtab"), 3, 1)

            If address_tab_id <> "" Then
                addressdetails.tab_number = address_tab_id
            End If

            Dim ls_sql As String = ""
            ' A checked box inserts a user_contact row for the session user and client, and an
            ' unchecked box deletes it; clc_flag_active is saved by the contact.Update call after
            ' the Select.
            If (ls_FunctionName = "saveContactActiveInactive") Then

                If (context.Request.Form("clc_flag_active")) Then
                    contact.clc_flag_active = 1
                    ' ls_contactId is joined unescaped, but it has already passed Guid.Parse, so
                    ' it is GUID text.
                    ls_sql = "INSERT INTO user_contact (user_contact_id,contact_id, user_id,ol_client_id) VALUES (NEWID(), '" + ls_contactId + "', '" & HttpContext.Current.Session("gs_user_id") & "', '" & HttpContext.Current.Session("gs_ol_client") & "')"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)


                Else
                    contact.clc_flag_active = 0
                    ls_sql = "DELETE FROM user_contact WHERE contact_id = '" + ls_contactId + "' AND user_id = '" & HttpContext.Current.Session("gs_user_id") & "'AND ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                End If

            End If
            '**************************************************************************
            'And also we need save the billing flag in check box click  also(this have the two script)
            '**************************************************************************
            If ls_FunctionName = "saveContactBillingCheckbox" Then
                ' ObjId names the clicked checkbox; a value other than the four cases changes no
                ' flag here.
                Dim Billing_ObjId As String = context.Request.Form("ObjId")
                Select Case Billing_ObjId

                    Case "chkBilling"

                        'incase if the invoice details are there then do not change mean not changing color too.
                        ls_sql = "SELECT COUNT(I.contact_id) FROM invoice I LEFT JOIN transaction_table T ON I.contact_id=T.contact_id WHERE I.contact_id='" & ls_contactId & "'"
                        ' ls_sql is reused to hold the invoice count string returned by the query.
                        ls_sql = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))

                        If (context.Request.Form("objFlag")) Then

                            ' The billing colour changes only when the contact has no invoices,
                            ' but the address billing_flag is set either way.
                            If CInt(ls_sql) = 0 Then contact.clc_flag_billing = "yellow"
                            addressdetails.billing_flag = 1
                            contact.Update()
                        Else
                            If CInt(ls_sql) = 0 Then contact.clc_flag_billing = "white"
                            addressdetails.billing_flag = 0
                            contact.Update()
                        End If

                    ' The directory, mailing and sync cases only set fields on addressdetails;
                    ' those fields are written to the address table further down.
                    Case "chkDirectory"

                        If (context.Request.Form("objFlag")) Then
                            addressdetails.directory_flag = 1
                            contact.Update()
                        Else
                            addressdetails.directory_flag = 0
                            contact.Update()
                        End If

                        '**************************************************************************
                        ' The mailing and sync flag have saving in the address table , As per new
                        ' application adding the address tabs and save the value will changed my the active tab 
                        ' name(which is selected by user). To changes that we used this code to save in address table
                        '**************************************************************************
                    Case "chkMailing"

                        If (context.Request.Form("objFlag")) Then
                            addressdetails.mailing_flag = 1
                            contact.Update()
                        Else
                            addressdetails.mailing_flag = 0
                            contact.Update()
                        End If

                    Case "chkSync"

                        If (context.Request.Form("objFlag")) Then
                            addressdetails.sync_flag = 1
                            contact.Update()
                        Else
                            addressdetails.sync_flag = 0
                            contact.Update()
                        End If
                End Select
            End If
            'beacuse of some function in contact class change the Address details class, we have to call the all time the function,
            'if we are doing like that, we will no need to make two function(above)
            contact.Update()
            ' Each Update_Address call gets the contact id, the tab number and the flag value set
            ' above; without a tab number no address flag is written.
            If address_tab_id <> "" Then
                Dim Billing_ObjId As String = context.Request.Form("ObjId")
                Select Case Billing_ObjId

                    Case "chkBilling"
                        addressdetails.Update_AddressBillingFlag(addressdetails.contact_id, addressdetails.tab_number, addressdetails.billing_flag)

                    Case "chkDirectory"
                        addressdetails.Update_AddressDirectoryFlag(addressdetails.contact_id, addressdetails.tab_number, addressdetails.directory_flag)

                    Case "chkMailing"
                        addressdetails.Update_AddressMailingFlag(addressdetails.contact_id, addressdetails.tab_number, addressdetails.mailing_flag)

                    Case "chkSync"
                        addressdetails.Update_AddressSyncFlag(addressdetails.contact_id, addressdetails.tab_number, addressdetails.sync_flag)

                End Select
            End If

            ' "true" tells the client that all steps finished without an exception.
            context.Response.Write("true")
        Catch
            context.Response.Write("false")
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Returning False means ASP.NET does not hand this instance to another request, so
    ''' ls_FunctionName cannot leak between requests.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class

Imports System.Web.Services.WebService
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports ArchiOffice.pref_Action

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Applies a merge file sent back by a Mac client to the database for one record type
    ''' (contacts, events or e-mails). It creates or updates rows and records each client sync id in
    ''' the matching user_sync_* table. Every query runs on the SqlConnection held in
    ''' Session("cnGlobal"). The session must also hold gs_user_id as a GUID string and gs_ol_client
    ''' as an integer, or the Guid.Parse and CType calls below throw. The function name doubles as
    ''' its result variable. Apart from the early "False" return, only the EMAILS branch assigns it,
    ''' with the list of attachment entries for the client.
    ''' </summary>
    Private Function fp_FinalizeSync(ByRef pType As String, _
                                     ByRef pFinalMERFile As String, _
                                     ByRef pSyncApp As String, _
                                     Optional ByRef pMoreEmailInfo As String = "") As String

        Try
            Dim lResult As String()

            ' Records are separated by "|^|" and fields by "|<|". A doubled record separator is
            ' collapsed first, so an empty record between two separators disappears. The separator
            ' then becomes a single "^" for splitting. Every double quote is removed from the
            ' whole payload, so no field keeps one, and a literal "^" inside a field value also
            ' splits the record there. Example: "H|^|R1|^||^|R2" becomes "H^R1^R2" and splits into
            ' H, R1 and R2.
            lResult = pFinalMERFile.Replace("|^||^|", "|^|").Replace("|^|", "^").Replace("""", "").Split("^")
            ' Element 0 is never applied, because every loop below starts at 1. A payload that
            ' splits into one piece, or into two pieces with an empty second one, holds no
            ' records, so the function returns the text "False" before touching the database.
            If lResult.Length = 1 _
                OrElse (lResult.Length = 2 _
                AndAlso lResult(1) = "") Then
                Return CStr(False)
            End If

            Dim ArrListAllData As New ArrayList()
            For i As Integer = 0 To lResult.Length - 1
                ArrListAllData.Add(lResult(i))
            Next

            ' The field separator, in the String-array form that String.Split needs for a
            ' multi-character delimiter. Each Split below uses StringSplitOptions.None, which
            ' keeps empty fields, so every value stays at its fixed index even when the fields
            ' before it are blank.
            Dim lsplitlist As String() = {"|<|"}
            Select Case ArrListAllData.Count

                Case Is = 0
                    Return CStr(False)

                Case Else

                    ' The test is case-insensitive here, unlike the exact "Entourage" test in the
                    ' find functions. The flag only picks which column, sync_id_entourage or
                    ' sync_id_apple, receives the client's sync id when sync rows are written.
                    ' Lookups by sync id always check both columns.
                    Dim blnIsEntourage As Boolean = False
                    If pSyncApp.ToUpper() = "ENTOURAGE" Then
                        blnIsEntourage = True
                    End If

                    ' pType is matched case-insensitively. Any value other than CONTACTS, EVENTS
                    ' or EMAILS falls through both Select Case blocks, writes nothing and leaves
                    ' the result Nothing.
                    Select Case pType.ToString().ToUpper()
                        Case "CONTACTS"
                            ' Loaded once per run and reused for every new contact. It is the
                            ' first description in value list 19 with addflag=1, and it becomes
                            ' the new address's tab_name, which fp_FindContactsToSync sends back
                            ' as Address_Label. Appending "" turns a null result into an empty
                            ' string.
                            Dim lComType As String = gf_ExecuteQueryScalar("Select TOP 1 Description  from value_lists_values  WHERE vl_id=19  AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND addflag=1;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                            ' Maps each system_type_id to this client's communication_type_id and
                            ' is queried in memory with DataTable.Select for each kind of entry.
                            ' The kinds line up with the column aliases in fp_FindContactsToSync:
                            ' 1 phone, 2 fax, 3 web page, 4 e-mail and 6 mobile.
                            Dim lCommuicationType As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT communication_type_id,system_type_id FROM pref_communication_types WHERE ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                            ' The value-list 20 rows with addflag=1. Each contact created below
                            ' gets one checkbox row per entry, carrying that entry's vl_values_id
                            ' and sort_order. The table is read once, before the loop.
                            Dim lCheckbox As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT vl_values_id,sort_order FROM value_lists_values  WHERE vl_id=20  AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND addflag=1;")
                            ' Field indexes follow the column order of the contacts query in
                            ' fp_FindContactsToSync: 0 ID, 1 SyncID, 9 Company, 10 File_As, 11 to
                            ' 14 the name parts, 15 Job_Title, 16 to 20 the address, 21 Notes, 22
                            ' Categories, 23 fax, 24 web page, 25 to 27 phones, 28 to 30 e-mails,
                            ' 31 mobile and 32 to 34 the phone labels. A record with fewer than 35
                            ' fields throws at the first index past its end.
                            For i As Integer = 1 To ArrListAllData.Count - 1

                                Dim ArrList() As String = ArrListAllData(i).ToString.Split(lsplitlist, StringSplitOptions.None)

                                ' A record without a database ID ("0" or blank) may still be one
                                ' the server already knows. Its client sync id (field 1) is looked
                                ' up in both sync-id columns of user_sync_contact, and a hit
                                ' supplies the contact_id, so the record is updated instead of
                                ' duplicated.
                                If ArrList(0).ToString = "0" OrElse ArrList(0).Trim = "" Then
                                    ArrList(0) = gf_ExecuteQueryScalar("SELECT Contact_ID  FROM user_sync_contact  WHERE sync_id_apple='" & ArrList(1).Replace("'", "''") & "' OR sync_id_entourage='" & ArrList(1).Replace("'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                                End If
                                ' If there is still no ID, the record is a new contact. Otherwise
                                ' the ElseIf updates the existing contact only when its sync row's
                                ' flag_for_search is not "0". A contact whose flag is "0" is left
                                ' untouched and gets no sync-id update either.
                                If ArrList(0).ToString = "0" OrElse ArrList(0).ToString.Trim() = "" Then
                                    Dim objContact As New Contact
                                    Dim objAddress As New ContactAddressdetails
                                    ' The new GUID is shared by the contact, its address, its
                                    ' communications, the sync row and the user link, so it is
                                    ' created before any of them.
                                    Dim lcontact_id As Guid = Guid.NewGuid()
                                    objContact.contact_id = lcontact_id
                                    objContact.clc_flag_billing = "white"
                                    ' Guid.Parse throws when gs_user_id is not a GUID string, and
                                    ' that ends the whole run in the outer Catch.
                                    objContact.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                    objContact.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                    objContact.create_date = Date.Now
                                    objContact.modify_date = Date.Now
                                    objContact.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                    ' Each Left cuts the value to its column width. A
                                    ' 120-character File_As keeps its first 100 characters, and a
                                    ' value shorter than the limit is kept whole.
                                    objContact.contact_name = Left(ArrList(10), 100)
                                    objContact.salutation = Left(ArrList(11), 50)
                                    objContact.first_name = Left(ArrList(12), 50)
                                    objContact.last_name = Left(ArrList(13), 50)
                                    objContact.middle_initial = Left(ArrList(14), 6)
                                    objContact.company_name = Left(ArrList(9), 50)
                                    ' The display name is rebuilt from the same truncated first,
                                    ' last and middle name parts, not taken from File_As, so the
                                    ' two can differ.
                                    objContact.clc_contact_name_display = ff_FormatContactName(Left(ArrList(12), 50), Left(ArrList(13), 50), "", "", Left(ArrList(14), 6))
                                    objContact.job_title = Left(ArrList(15), 50)
                                    objContact.contact_type = Left(ArrList(22), 50)
                                    objContact.misc_comments = Left(ArrList(21), 3000)
                                    ' Create must run before the address insert below, because the
                                    ' address row refers to this contact_id.
                                    objContact.Create()

                                    ' The address gets its own GUID. It is passed, along with the
                                    ' contact id, to every communication saved below.
                                    Dim lAddressID As Guid = Guid.NewGuid()
                                    objAddress.address_id = lAddressID
                                    objAddress.contact_id = lcontact_id
                                    objAddress.salutation = ArrList(11)
                                    objAddress.first_name = Left(ArrList(12), 50)
                                    objAddress.last_name = Left(ArrList(13), 50)
                                    objAddress.middle_initial = Left(ArrList(14), 6)
                                    objAddress.company_name = Left(ArrList(9), 50)
                                    objAddress.address1 = Left(ArrList(16), 55)
                                    objAddress.city = Left(ArrList(17), 30)
                                    objAddress.state = Left(ArrList(18), 50)
                                    objAddress.zip = Left(ArrList(19), 15)
                                    objAddress.country = Left(ArrList(20), 50)
                                    ' tab_name takes the value-list description loaded before the
                                    ' loop, so every contact created in this run gets the same
                                    ' address tab.
                                    objAddress.tab_name = lComType
                                    objAddress.tab_number = 1
                                    ' sync_flag=1 lets fp_FindContactsToSync find this address on
                                    ' the next sync, and it is also the flag the update path uses
                                    ' to find the address again. directory_flag=1 is what the
                                    ' attendee and e-mail sender queries look for.
                                    objAddress.sync_flag = 1
                                    objAddress.directory_flag = 1
                                    objAddress.mailing_flag = 1
                                    objAddress.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                    objAddress.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                    objAddress.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                    objAddress.create_date = Date.Now
                                    objAddress.modify_date = Date.Now
                                    ' The address must exist before the communications below,
                                    ' which refer to lAddressID.
                                    objAddress.InsertAddressDetails()
                                    ' A running counter threaded through every
                                    ' ff_Save_Commuication call for this address. Each call
                                    ' receives the current value, and its return value is passed
                                    ' to the next call, so the order of the calls below decides
                                    ' which value each entry receives.
                                    Dim lcommoId As Integer = 1

                                    ' Phones use the client's type for system_type_id 1. When the
                                    ' client has no such type, or the stored value is DBNull, New
                                    ' Guid() is passed instead of throwing.
                                    Dim lCommRows As DataRow() = lCommuicationType.Select("system_type_id=1")
                                    Dim lCommGuid As Guid = If(lCommRows.Length = 0 OrElse IsDBNull(lCommRows(0)("communication_type_id")), New Guid(), CType(lCommRows(0)("communication_type_id"), Guid))
                                    ' Up to three phones are saved in field order 25, 26 and 27,
                                    ' each with its label from field 32, 33 or 34. Blank phones
                                    ' are skipped entirely, so a record with only Business_Phone2
                                    ' set saves a single phone carrying Phone2's label.
                                    If ArrList(25).Trim <> "" Then
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(25), 1, lAddressID, lcontact_id, lcommoId, ArrList(32))
                                    End If
                                    If ArrList(26).Trim <> "" Then
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(26), 1, lAddressID, lcontact_id, lcommoId, ArrList(33))
                                    End If
                                    If ArrList(27).Trim <> "" Then
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(27), 1, lAddressID, lcontact_id, lcommoId, ArrList(34))
                                    End If
                                    ' All three e-mails (fields 28 to 30) share the client's type
                                    ' for system_type_id 4 and are saved without a label. Blank
                                    ' ones are skipped.
                                    lCommGuid = If(lCommuicationType.Select("system_type_id=4")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=4")(0)("communication_type_id"), Guid))
                                    If ArrList(28).Trim <> "" Then
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(28), 4, lAddressID, lcontact_id, lcommoId, "")
                                    End If
                                    If ArrList(29).Trim <> "" Then
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(29), 4, lAddressID, lcontact_id, lcommoId, "")
                                    End If
                                    If ArrList(30).Trim <> "" Then
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(30), 4, lAddressID, lcontact_id, lcommoId, "")
                                    End If
                                    ' Mobile, fax and web page each look up their own type
                                    ' (system_type_id 6, 2 and 3) only when the field has a value,
                                    ' and each saves at most one entry.
                                    If ArrList(31).Trim <> "" Then
                                        lCommGuid = If(lCommuicationType.Select("system_type_id=6")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=6")(0)("communication_type_id"), Guid))
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(31), 6, lAddressID, lcontact_id, lcommoId, "")
                                    End If
                                    If ArrList(23).Trim <> "" Then
                                        lCommGuid = If(lCommuicationType.Select("system_type_id=2")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=2")(0)("communication_type_id"), Guid))
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(23), 2, lAddressID, lcontact_id, lcommoId, "")
                                    End If
                                    If ArrList(24).Trim <> "" Then
                                        lCommGuid = If(lCommuicationType.Select("system_type_id=3")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=3")(0)("communication_type_id"), Guid))
                                        lcommoId = ff_Save_Commuication(lCommGuid, ArrList(24), 3, lAddressID, lcontact_id, lcommoId, "")
                                    End If
                                    ' The sync row ties the client's id (field 1) to the new
                                    ' contact with flag_for_search=1. The next sync then matches
                                    ' the record by sync id instead of creating it again, and
                                    ' fp_FindContactsToSync includes the contact in the user's
                                    ' list.
                                    Dim lSQLQuery As String
                                    If blnIsEntourage = True Then
                                        lSQLQuery = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_entourage],[flag_for_search]  ) "
                                    Else
                                        lSQLQuery = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_apple],[flag_for_search]  ) "
                                    End If

                                    ' Only the client sync id comes from the record. Its single
                                    ' quotes are doubled so it stays inside its SQL string
                                    ' literal.
                                    lSQLQuery &= "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "','" & lcontact_id.ToString & "'," & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ","
                                    lSQLQuery &= "'" & ArrList(1).Replace("'", "''") & "',1 );"
                                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQLQuery)

                                    ' A second link row, in user_Contact, ties the new contact to
                                    ' the current user separately from the sync-list row.
                                    lSQLQuery = "Insert INTO user_Contact ([user_contact_id],[user_id] ,[contact_id] ,[ol_client_id]) "
                                    lSQLQuery &= "Values('" & Guid.NewGuid.ToString & "' ,'" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "','" & lcontact_id.ToString & "', " & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ");"
                                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQLQuery)

                                    ' Each checkbox row reuses objContact with a fresh
                                    ' contact_check_box_id, so every InsertCheckBoxDtails call
                                    ' writes a new row for the same contact. A null or empty
                                    ' value-list table adds none.
                                    If lCheckbox Is Nothing = False Then
                                        If lCheckbox.Rows.Count <> 0 Then
                                            For chk As Integer = 0 To lCheckbox.Rows.Count - 1
                                                objContact.contact_check_box_id = Guid.NewGuid
                                                objContact.vl_values_id = If(lCheckbox.Rows(chk)("vl_values_id"), New Guid())
                                                objContact.is_visible = 1
                                                objContact.sort_order = CInt(lCheckbox.Rows(chk)("sort_order"))
                                                objContact.InsertCheckBoxDtails()
                                            Next
                                        End If
                                    End If
                                ElseIf gf_ExecuteQueryScalar("SELECT flag_for_search  FROM user_sync_contact" + _
                                                             "  WHERE sync_id_apple='" & ArrList(1).Replace("'", "''") & "' OR sync_id_entourage='" & ArrList(1).Replace("'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) <> "0" Then
                                    ' In the update path only the modifier and the modify date are
                                    ' set before Update. The contact's own name fields are not
                                    ' taken from the record; the incoming name parts go to the
                                    ' address below instead.
                                    Dim objContact As New Contact(Guid.Parse(ArrList(0)))
                                    objContact.contact_id = Guid.Parse(ArrList(0))
                                    objContact.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                    objContact.modify_date = Date.Now

                                    objContact.Update()

                                    ' The address to update is the contact's address with
                                    ' sync_flag=1 in this client, the same flag the find query
                                    ' filters on. Guid.Parse throws when no such address exists,
                                    ' which ends the run.
                                    Dim lAddressid As Guid = Guid.Parse(gf_ExecuteQueryScalar("SELECT address_id From Address WHERE ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND Contact_ID='" & Guid.Parse(ArrList(0)).ToString & "'  AND sync_flag=1;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)))

                                    Dim objAddress As New ContactAddressdetails(lAddressid)
                                    objAddress.address_id = lAddressid

                                    ' A blank incoming field keeps the stored value, and a
                                    ' non-blank one overwrites it, cut to the column width. The
                                    ' client therefore cannot clear any of these address fields
                                    ' through a sync.
                                    If ArrList(11).Trim <> "" Then objAddress.salutation = Left(ArrList(11), 50)
                                    If ArrList(12).Trim <> "" Then objAddress.first_name = Left(ArrList(12), 50)
                                    If ArrList(13).Trim <> "" Then objAddress.last_name = Left(ArrList(13), 50)
                                    If ArrList(14).Trim <> "" Then objAddress.middle_initial = Left(ArrList(14), 6)
                                    If ArrList(9).Trim <> "" Then objAddress.company_name = Left(ArrList(9), 50)
                                    If ArrList(16).Trim <> "" Then objAddress.address1 = Left(ArrList(16), 55)
                                    If ArrList(17).Trim <> "" Then objAddress.city = Left(ArrList(17), 30)
                                    If ArrList(18).Trim <> "" Then objAddress.state = Left(ArrList(18), 50)
                                    If ArrList(19).Trim <> "" Then objAddress.zip = Left(ArrList(19), 15)
                                    If ArrList(20).Trim <> "" Then objAddress.country = Left(ArrList(20), 50)
                                    objAddress.modify_date = Date.Now
                                    objAddress.UpdateAddressDetails()
                                    ' The address's existing phones. They are used below to
                                    ' decide, position by position, whether to update a stored row
                                    ' or insert a new one.
                                    Dim lComDt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND address_id='" & lAddressid.ToString & "' AND system_type_id=1;")
                                    ' The counter passed to every save and update call starts one
                                    ' above the highest sort_order used by any entry of this
                                    ' address. Val turns an empty result into 0, so an address
                                    ' with no entries starts at 1, and one whose highest
                                    ' sort_order is 4 starts at 5. Each call returns the value for
                                    ' the next call.
                                    Dim LComMAx As Integer = CInt(Val(gf_ExecuteQueryScalar("SELECT MAX(Sort_Order)  FROM communications WHERE  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND address_id='" & lAddressid.ToString & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") + 1)

                                    Dim lCommGuid As Guid = If(lCommuicationType.Select("system_type_id=1")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=1")(0)("communication_type_id"), Guid))
                                    ' Position Com pairs incoming phone field 25+Com with the
                                    ' stored phone row at that position. With two stored phones,
                                    ' phones one and two update those rows and phone three is
                                    ' inserted. Unlike the create path, blank values are passed on
                                    ' here too, and only the updates carry the labels from fields
                                    ' 32 to 34.
                                    For Com As Integer = 0 To 2
                                        If Com = 0 Then
                                            If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 1 Then
                                                lComMAx = ff_Update_Commuication(lCommGuid, ArrList(25), 1, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(0).Item("communication_id"), ArrList(32))
                                            Else
                                                lComMAx = ff_Save_Commuication(lCommGuid, ArrList(25), 1, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                            End If
                                        ElseIf Com = 1 Then
                                            If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 2 Then
                                                lComMAx = ff_Update_Commuication(lCommGuid, ArrList(26), 1, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(1).Item("communication_id"), ArrList(33))

                                            Else
                                                lComMAx = ff_Save_Commuication(lCommGuid, ArrList(26), 1, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                            End If
                                        ElseIf Com = 2 Then
                                            If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 3 Then
                                                lComMAx = ff_Update_Commuication(lCommGuid, ArrList(27), 1, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(2).Item("communication_id"), ArrList(34))
                                            Else
                                                lComMAx = ff_Save_Commuication(lCommGuid, ArrList(27), 1, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                            End If
                                        End If
                                    Next
                                    If lComDt Is Nothing = False Then lComDt.Clear()
                                    ' The same update-or-insert step repeats for each remaining
                                    ' kind, each with a freshly queried table of that kind's rows
                                    ' and its own type id: e-mails from fields 28 to 30, then
                                    ' single entries for mobile (31), fax (23) and web page (24).
                                    lComDt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND address_id='" & lAddressid.ToString & "' AND system_type_id=4;")
                                    lCommGuid = If(lCommuicationType.Select("system_type_id=4")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=4")(0)("communication_type_id"), Guid))
                                    ' E-mails follow the phone pattern: stored row 0, 1 or 2 is
                                    ' updated when present, otherwise a new entry is saved. No
                                    ' label is passed.
                                    For Com As Integer = 0 To 2
                                        If Com = 0 Then
                                            If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 1 Then
                                                lComMAx = ff_Update_Commuication(lCommGuid, ArrList(28), 4, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(0).Item("communication_id"), "")
                                            Else
                                                lComMAx = ff_Save_Commuication(lCommGuid, ArrList(28), 4, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                            End If
                                        ElseIf Com = 1 Then
                                            If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 2 Then
                                                lComMAx = ff_Update_Commuication(lCommGuid, ArrList(29), 4, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(1).Item("communication_id"), "")

                                            Else
                                                lComMAx = ff_Save_Commuication(lCommGuid, ArrList(29), 4, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                            End If
                                        ElseIf Com = 2 Then
                                            If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 3 Then
                                                lComMAx = ff_Update_Commuication(lCommGuid, ArrList(30), 4, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(2).Item("communication_id"), "")
                                            Else
                                                lComMAx = ff_Save_Commuication(lCommGuid, ArrList(30), 4, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                            End If
                                        End If
                                    Next
                                    If lComDt Is Nothing = False Then lComDt.Clear()
                                    lComDt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND address_id='" & lAddressid.ToString & "' AND system_type_id=6;")
                                    lCommGuid = If(lCommuicationType.Select("system_type_id=6")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=6")(0)("communication_type_id"), Guid))
                                    ' Mobile, fax and web page hold one entry each. The first
                                    ' stored row of that kind is updated, or a new entry is saved
                                    ' when the address has none.
                                    If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 1 Then
                                        lComMAx = ff_Update_Commuication(lCommGuid, ArrList(31), 6, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(0).Item("communication_id"), "")
                                    Else
                                        lComMAx = ff_Save_Commuication(lCommGuid, ArrList(31), 6, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                    End If
                                    If lComDt Is Nothing = False Then lComDt.Clear()
                                    lComDt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND address_id='" & lAddressid.ToString & "' AND system_type_id=2;")
                                    lCommGuid = If(lCommuicationType.Select("system_type_id=2")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=2")(0)("communication_type_id"), Guid))
                                    If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 1 Then
                                        lComMAx = ff_Update_Commuication(lCommGuid, ArrList(23), 2, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(0).Item("communication_id"), "")
                                    Else
                                        lComMAx = ff_Save_Commuication(lCommGuid, ArrList(23), 2, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                    End If
                                    If lComDt Is Nothing = False Then lComDt.Clear()
                                    lComDt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND address_id='" & lAddressid.ToString & "' AND system_type_id=3;")
                                    lCommGuid = If(lCommuicationType.Select("system_type_id=3")(0)("communication_type_id") Is Nothing, New Guid(), CType(lCommuicationType.Select("system_type_id=3")(0)("communication_type_id"), Guid))
                                    If lComDt Is Nothing = False AndAlso lComDt.Rows.Count >= 1 Then
                                        lComMAx = ff_Update_Commuication(lCommGuid, ArrList(24), 3, lAddressid, Guid.Parse(ArrList(0)), lComMAx, lComDt.Rows(0).Item("communication_id"), "")
                                    Else
                                        lComMAx = ff_Save_Commuication(lCommGuid, ArrList(24), 3, lAddressid, Guid.Parse(ArrList(0)), lComMAx, "")
                                    End If
                                    ' The sync-list row is looked up by contact alone, for any
                                    ' user. When none exists, one is inserted for the current user
                                    ' with flag_for_search=1. Otherwise the client's sync id is
                                    ' written into the Apple or Entourage column of the row found,
                                    ' so the next sync matches it.
                                    Dim lSyncCheck As String = "SELECT TOP 1 user_sync_contact_id  FROM user_sync_Contact WHERE Contact_ID='" & Guid.Parse(ArrList(0)).ToString & "'"
                                    Dim lSync_user_sync_contact_id As String = gf_ExecuteQueryScalar(lSyncCheck, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                    If lSync_user_sync_contact_id.Trim() = "" Then
                                        If blnIsEntourage = True Then
                                            lSyncCheck = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_entourage],[flag_for_search]  ) "
                                        Else
                                            lSyncCheck = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_apple],[flag_for_search]  ) "
                                        End If
                                        lSyncCheck &= "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "','" & Guid.Parse(ArrList(0)).ToString & "'," & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ","
                                        lSyncCheck &= "'" & ArrList(1).Replace("'", "''") & "',1);"

                                    Else
                                        If blnIsEntourage = True Then
                                            lSyncCheck = "Update user_sync_Contact SET [sync_id_entourage]='" & ArrList(1).Replace("'", "''") & "' "
                                        Else
                                            lSyncCheck = "Update user_sync_Contact SET [sync_id_apple]='" & ArrList(1).Replace("'", "''") & "' "
                                        End If
                                        lSyncCheck &= " WHERE [user_sync_contact_id] ='" & lSync_user_sync_contact_id & "'"

                                    End If
                                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSyncCheck)
                                End If
                            Next

                        Case "EVENTS"
                            ' lLocationID will hold the project_id resolved from the subject, and
                            ' ldefaultContact_id the contact of the last matched attendee. Both
                            ' are reset for each record and decide which project and contact the
                            ' attachments are linked to.
                            Dim lLocationID As String = ""
                            Dim ldefaultContact_id As String = ""
                            Dim lProjectNumber As String
                            ' Field indexes follow the events query in fp_FindEventsToSync: 0 ID,
                            ' 1 SyncID, 5 Attachments_Path, 6 Attachments_Original, 7
                            ' Attachments_Encoded, 9 Subject, 10 StartDate, 11 EndDate, 13 Body,
                            ' 14 FullDay and 15 Attendees. A record with fewer than 16 fields
                            ' throws at the first missing index.
                            For R As Integer = 1 To ArrListAllData.Count - 1
                                lLocationID = ""
                                ldefaultContact_id = ""
                                ' New business objects are created for each record, and they are
                                ' reused for every attendee and attachment of that record.
                                Dim objEvent As New clsEvents
                                Dim objAttendee As New clsEvent_Attendees
                                Dim objDocument As New Document
                                Dim objDocumentProject As New document_project
                                Dim objDocumentContact As New document_contact
                                Dim objEventDocument As New event_document
                                Dim ArrList() As String = ArrListAllData(R).ToString.Split(lsplitlist, StringSplitOptions.None)
                                ' As for contacts, a record without a database ID is looked up by
                                ' its client sync id in both sync-id columns of user_sync_event.
                                If ArrList(0).ToString = "0" OrElse ArrList(0).Trim = "" Then
                                    ArrList(0) = gf_ExecuteQueryScalar("SELECT Event_ID  FROM user_sync_event" + _
                                                                       "  WHERE sync_id_apple='" & ArrList(1).Replace("'", "''") & "' OR sync_id_entourage='" & ArrList(1).Replace("'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                                End If
                                ' A new event is created when the ID is still "0" or blank. An
                                ' event that was found is updated only when its sync row's
                                ' flag_for_search is not "0"; otherwise the record is skipped.
                                If ArrList(0).ToString = "0" OrElse ArrList(0).ToString.Trim() = "" Then
                                    objEvent.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                    objEvent.create_date = Date.Now
                                    objEvent.modify_date = Date.Now
                                    objEvent.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)

                                    ' A subject containing a colon is parsed in the project form
                                    ' that fp_FindEventsToSync writes. Example: "[P-101][Tower]:
                                    ' Site visit" splits on "]" into "[P-101", giving project
                                    ' number "P-101", and on ":" into " Site visit", which becomes
                                    ' the title with its leading space. An unknown project number
                                    ' leaves ProjectID unset, but the title is still cut at the
                                    ' colon.
                                    Dim lstr As String = ArrList(9)
                                    If lstr.Contains(":") = True Then
                                        lProjectNumber = lstr.Split(CChar("]"))(0).Replace("[", "")
                                        lLocationID = gf_ExecuteQueryScalar("SELECT Project_ID From Project WHERE Project_Number='" & lProjectNumber.Trim().Replace("'", "''") & "'  AND  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                        If lLocationID.Trim() <> "" Then
                                            objEvent.ProjectID = Guid.Parse(lLocationID)
                                        End If
                                        lstr = lstr.Split(CChar(":"))(1)
                                    End If

                                    objEvent.Event_Title = Left(lstr, 100)

                                    ' The start is parsed with the format GetDateFormatter picks
                                    ' for this text, under en-US rules. The event date and the
                                    ' start date are the same value, and the start time is its
                                    ' time of day. Text that is not a date clears all three.
                                    If IsDate(ConvertToUSDateFormat(ArrList(10))) Then
                                        objEvent.EventDate = DateTime.ParseExact(ArrList(10), GetDateFormatter(ArrList(10)), New System.Globalization.CultureInfo("en-US"))

                                        objEvent.StartDate = objEvent.EventDate
                                        objEvent.EventStartTime = DateTime.Parse(objEvent.StartDate).TimeOfDay.ToString
                                    Else
                                        objEvent.EventDate = Nothing
                                        objEvent.StartDate = Nothing
                                        objEvent.EventStartTime = Nothing
                                    End If
                                    ' The end date and end time follow the same rule as the start,
                                    ' and text that is not a date clears both.
                                    If IsDate(ConvertToUSDateFormat(ArrList(11))) Then
                                        objEvent.EndDate = DateTime.ParseExact(ArrList(11), GetDateFormatter(ArrList(11)), New System.Globalization.CultureInfo("en-US"))
                                        objEvent.EventEndTime = DateTime.Parse(objEvent.EndDate).TimeOfDay.ToString
                                    Else
                                        objEvent.EndDate = Nothing
                                        objEvent.EventEndTime = Nothing
                                    End If
                                    ' The duration is the whole number of hours between start and
                                    ' end, truncated, so 09:00 to 11:30 gives 2. If either date is
                                    ' missing it is 0. The same value is stored as both duration
                                    ' and EventHrs.
                                    Dim NoOfDays As Double
                                    If IsDate(ConvertToUSDateFormat(ArrList(10))) AndAlso IsDate(ConvertToUSDateFormat(ArrList(11))) Then
                                        NoOfDays = DateDiff(DateInterval.Hour, DateTime.Parse(objEvent.StartDate), DateTime.Parse(objEvent.EndDate))
                                    Else
                                        NoOfDays = 0
                                    End If

                                    objEvent.duration = NoOfDays
                                    objEvent.EventHrs = NoOfDays
                                    objEvent.EventDescription = Left(ArrList(13), 1000)
                                    ' Only the exact text "1" makes the event all-day, matching
                                    ' the '1'/'0' that the find query sends.
                                    If ArrList(14) = "1" Then
                                        objEvent.EventAllDay = True
                                    Else
                                        objEvent.EventAllDay = False
                                    End If
                                    ' Every new event gets this fixed type id and the type name
                                    ' "Appointment". The update path instead keeps the type
                                    ' already stored.
                                    objEvent.Event_Type_ID = Guid.Parse("{00000003-0000-0000-0000-000000000000}")
                                    objEvent.EventType = "Appointment"
                                    ' A fresh GUIDevent_id is set before saving, so the integer
                                    ' event_id the database assigns can be read back through it on
                                    ' the next line. Attendees, documents and the sync row all
                                    ' need that integer.
                                    objEvent.GUIDevent_id = Guid.NewGuid
                                    objEvent.SaveRecord("", "")
                                    ' Val turns a missing result into 0, so a failed read-back
                                    ' gives event 0 rather than an exception.
                                    Dim LasteventID As Integer = CInt(Val(gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & objEvent.GUIDevent_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""))
                                    If ArrList(15).Trim <> "" Then
                                        ArrList(15) = ArrList(15).Replace(" ", "").Replace(">", "").Replace("<", "")
                                        Dim LcontactArray() As String
                                        If (ArrList(15).Contains(",") = True) Then
                                            LcontactArray = ArrList(15).Split(CChar(","))
                                        Else
                                            LcontactArray = ArrList(15).Split(CChar(";"))
                                        End If

                                        For iAttendee As Integer = 0 To LcontactArray.Length - 1
                                            ' Each address is matched against any communication
                                            ' description in this client, not only e-mails. TOP 1
                                            ' takes a single contact when several share the text.
                                            ' Addresses with no match are dropped without error.
                                            Dim lSQLQuery As String = "SELECT Top 1 C.Contact_ID,C.User_ID,C.Contact_Name  FROM Contact C INNER JOIN Address A ON C.Contact_ID=A.Contact_ID INNER JOIN Communications CO ON A.address_id=CO.address_ID "
                                            lSQLQuery &= "WHERE co.ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND co.description='" & LcontactArray(iAttendee).Replace("'", "''") & "';"
                                            Dim dtContact As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQLQuery)
                                            If dtContact Is Nothing = False Then
                                                If dtContact.Rows.Count <> 0 Then
                                                    ' This is overwritten by each match, so after the
                                                    ' loop it holds the last matched attendee's contact.
                                                    ' That contact then gets the document links and the
                                                    ' is_default_contact flag below.
                                                    ldefaultContact_id = dtContact.Rows(0).Item("Contact_id").ToString

                                                    ' A contact tied to a user becomes a user attendee,
                                                    ' inserted with "Team". Any other contact becomes a
                                                    ' contact attendee, inserted with an empty argument.
                                                    ' The COUNT check first skips an attendee already on
                                                    ' the event, so a repeated address adds nothing.
                                                    If dtContact.Rows(0).Item("user_id") Is DBNull.Value = False Then
                                                        lSQLQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE user_id='" & dtContact.Rows(0).Item("user_id").ToString & "'  AND Event_id=" & LasteventID & ";"
                                                        If Val(gf_ExecuteQueryScalar(lSQLQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                            objAttendee.Event_id_Attendee = LasteventID
                                                            objAttendee.user_id_Attendee = dtContact.Rows(0).Item("user_id").ToString
                                                            objAttendee.clc_user_name_Attendee = CStr(dtContact.Rows(0).Item("Contact_Name"))
                                                            objAttendee.ol_client_id_Attendee = CStr(CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                                                            objAttendee.Insert_AssignProjectContactstoAsAttendee("Team")
                                                        End If
                                                    Else
                                                        lSQLQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE Contact_ID='" & dtContact.Rows(0).Item("Contact_id") & "'  AND Event_id=" & LasteventID & ";"
                                                        If Val(gf_ExecuteQueryScalar(lSQLQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then

                                                            objAttendee.Event_id_Attendee = LasteventID
                                                            objAttendee.contact_id_Attendee = CStr(dtContact.Rows(0).Item("Contact_id"))
                                                            objAttendee.clc_user_name_Attendee = CStr(dtContact.Rows(0).Item("Contact_Name"))
                                                            objAttendee.ol_client_id_Attendee = CStr(CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                                                            objAttendee.Insert_AssignProjectContactstoAsAttendee("")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' Field 7 holds the attachment names and field 6 their
                                    ' descriptions. Both are comma-separated, paired by position,
                                    ' and each list is cut to 500 characters before splitting.
                                    Dim lAttachname As String = Left(ArrList(7), 500)
                                    Dim lAttachDesc As String = Left(ArrList(6), 500)
                                    Dim lEmailAttachPAth As String = Left(ArrList(5), 500)
                                    If Left(ArrList(5), 500).Trim() = "" Then

                                        lEmailAttachPAth = gf_ExecuteQueryScalar("SELECT sync_folder  FROM user_sync_options" + _
                                                                "  WHERE user_ID='" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                                        lEmailAttachPAth &= "/Applescript/Attachments_Event/"
                                    End If

                                    If lAttachname.Trim() <> "" Then

                                        ' Names and descriptions are split separately and read at
                                        ' the same index, so the n-th name gets the n-th
                                        ' description.
                                        Dim AttachmentArr() As String = lAttachname.Split(CChar(","))
                                        Dim Attachma() As String = lAttachDesc.Split(CChar(","))
                                        ' The relative folder used as each new document's
                                        ' doc_path. Event 42 gives "Event
                                        ' Attachments/EventID_42/".
                                        Dim LCloudStorageFodler As String = "Event Attachments/EventID_" & LasteventID.ToString & "/"
                                        Dim lstoragefolderpath As String = ""
                                        Dim pref_doc_link_path_win As String = ""
                                        pref_doc_link_path_win = gf_ExecuteQueryScalar("SELECT doc_link_path_win  FROM preferences" + _
                                                                "  WHERE  ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                        If lLocationID.Trim() <> "" Then

                                            Dim lProjectSQL As String = ""
                                            Dim pref_project_folder_prefix As String
                                            Dim prefNamePattern As String = ""
                                            If lstoragefolderpath.Trim() <> "" Then
                                                lstoragefolderpath = lstoragefolderpath & "/" & LCloudStorageFodler
                                            Else
                                                gf_ExecuteQueryScalar("SELECT Project_folder_path  FROM Project " + _
                                                                " WHERE project_id='" & lLocationID & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                                                lstoragefolderpath = gf_ExecuteQueryScalar("SELECT folder  FROM Project " + _
                                                                       " WHERE project_id='" & lLocationID & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "/" & prefNamePattern & LCloudStorageFodler

                                                pref_project_folder_prefix = gf_ExecuteQueryScalar("SELECT project_folder_prefix  FROM preferences" + _
                                                                "  WHERE  ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""

                                                Dim lstoragefolderpath_New = "Project Docs/" & pref_project_folder_prefix & lProjectNumber & "/" & LCloudStorageFodler
                                            End If
                                        ElseIf ldefaultContact_id <> "" Then
                                            lstoragefolderpath = pref_doc_link_path_win & "/Storage/Contact Docs/C" & ldefaultContact_id & "/" & LCloudStorageFodler
                                            Dim lstoragefolderpath_NEW = "Contact Docs/C" & ldefaultContact_id & LCloudStorageFodler
                                        Else
                                            lstoragefolderpath = pref_doc_link_path_win & "/" & LCloudStorageFodler
                                        End If

                                        Dim file_storage_structure As String = ""
                                        ' A document with this file name that is already linked to
                                        ' this event is reused instead of inserted again, so
                                        ' resending the same attachment creates no second
                                        ' document.
                                        For AttNo As Integer = 0 To AttachmentArr.Length - 1
                                            lAttachDesc = Attachma(AttNo)
                                            lAttachname = AttachmentArr(AttNo)
                                            Dim lQuery = "SELECT TOP 1 D.document_id FROM document D 	LEFT JOIN event_document ED ON D.document_id = ED.document_id "
                                            lQuery = lQuery & "LEFT JOIN email_attachment EA ON D.document_id = EA.document_id 	WHERE D.file_name ='" & lAttachname.Replace("'", "''") & "' AND ED.Event_ID=" & LasteventID & ";"
                                            Dim LDocExists As String
                                            LDocExists = gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                                            Dim Ldocid As Guid
                                            ' A new document is active, dated now, titled with its
                                            ' file name, described with the paired description,
                                            ' and placed in the event's relative folder.
                                            If LDocExists.Trim() = "" Then
                                                Ldocid = Guid.NewGuid()
                                                objDocument.document_id = Ldocid
                                                objDocument.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                objDocument.create_date = DateTime.Now
                                                objDocument.modify_date = DateTime.Now
                                                objDocument.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                objDocument.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                objDocument.description = lAttachDesc
                                                objDocument.doc_path = LCloudStorageFodler
                                                objDocument.document_status = "active"
                                                objDocument.file_name = lAttachname
                                                objDocument.file_storage_structure = file_storage_structure
                                                objDocument.record_type = "Document"
                                                objDocument.document_date = DateTime.Now
                                                objDocument.use_v9filepath = 1
                                                objDocument.title = lAttachname
                                                ' The extension is the text after the first dot, so
                                                ' "plan.pdf" gives "pdf", and
                                                ' pref_document_type.gf_GetDocType maps it to a file
                                                ' type. A name without a dot gets the "Folder" type.
                                                If lAttachname.Split(CChar(".")).Length > 1 Then
                                                    objDocument.clc_file_ext = lAttachname.Split(CChar("."))(1)
                                                    objDocument.clc_file_type_id = Guid.Parse(pref_document_type.gf_GetDocType(lAttachname.Split(CChar("."))(1), False))
                                                Else
                                                    objDocument.clc_file_type_id = Guid.Parse(pref_document_type.gf_GetDocType("Folder", True))
                                                End If
                                                objDocument.Insert_document()
                                            Else
                                                Ldocid = Guid.Parse(LDocExists)
                                            End If

                                            ' The project, contact and event links are each
                                            ' inserted only when their own COUNT query returns 0,
                                            ' so each link is added independently of the others.
                                            If lLocationID.Trim() <> "" Then
                                                lQuery = "SELECT COUNT(DP.document_project_id) FROM document_project DP WHERE 	DP.document_id = '" & LDocExists & "' "
                                                lQuery = lQuery & " AND 	DP.project_id = '" & lLocationID & "' AND DP.ol_client_id = " & CType(HttpContext.Current.Session("gs_ol_client"), Integer)

                                                If Val(gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                    objDocumentProject.document_project_id = Guid.NewGuid()
                                                    objDocumentProject.document_id = Ldocid
                                                    objDocumentProject.project_id = Guid.Parse(lLocationID)
                                                    objDocumentProject.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                    objDocumentProject.Insert_document_project()
                                                End If
                                            End If
                                            ' The contact link uses the last matched attendee and
                                            ' marks it as the default contact of the document.
                                            If ldefaultContact_id <> "" Then
                                                lQuery = "SELECT COUNT (DC.document_contact_id) FROM document_contact DC "
                                                lQuery = lQuery & " WHERE 	DC.document_id = '" & LDocExists & "' AND 	DC.contact_id ='" & ldefaultContact_id & "' AND 	DC.ol_client_id =" & CType(HttpContext.Current.Session("gs_ol_client"), Integer)

                                                If Val(gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                    objDocumentContact.document_contact_id = Guid.NewGuid()
                                                    objDocumentContact.contact_id = Guid.Parse(ldefaultContact_id)
                                                    objDocumentContact.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                    objDocumentContact.document_id = Ldocid
                                                    objDocumentContact.is_default_contact = 1
                                                    objDocumentContact.Insert_document_contact()
                                                End If
                                            End If
                                            lQuery = "SELECT COUNT(ED.event_document_id) FROM event_document ED "
                                            lQuery = lQuery & "WHERE ED.event_id = '" & LasteventID & "' AND ED.document_id = '" & LDocExists & "'"
                                            If Val(gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                objEventDocument.event_document_id = Guid.NewGuid()
                                                objEventDocument.document_id = Ldocid
                                                objEventDocument.event_id = CLng(LasteventID)
                                                objEventDocument.ol_client_id = CShort(CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                                                objEventDocument.Insert_event_document()
                                            End If
                                        Next
                                    End If

                                    ' The create path always inserts a sync row, because a new
                                    ' event has none yet. The Entourage flag picks the column that
                                    ' receives the client's sync id, and flag_for_search is set to
                                    ' 1.
                                    Dim lSQLQuery2 As String
                                    If blnIsEntourage = True Then
                                        lSQLQuery2 = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_entourage],[flag_for_search] ) "
                                    Else
                                        lSQLQuery2 = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_apple],[flag_for_search] ) "
                                    End If
                                    lSQLQuery2 &= "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "'," & LasteventID & "," & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ""
                                    lSQLQuery2 &= ",'" & ArrList(1).Replace("'", "''") & "',1);"
                                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQLQuery2)
                                ElseIf gf_ExecuteQueryScalar("SELECT flag_for_search  FROM user_sync_event" + _
                                                             "  WHERE sync_id_apple='" & ArrList(1).Replace("'", "''") & "' OR sync_id_entourage='" & ArrList(1).Replace("'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) <> "0" Then

                                    ' In the update path the event is identified by the integer ID
                                    ' from field 0. CType throws if that text is not a whole
                                    ' number.
                                    objEvent.Event_id = CType(ArrList(0), Integer)

                                    objEvent.modify_date = DateTime.Now
                                    objEvent.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)

                                    Dim lstr As String = ArrList(9)
                                    Dim ProjectNum As String = ""
                                    ' With a project prefix, the project number is resolved as in
                                    ' the create path. If the number is unknown, ProjectName and
                                    ' ProjectNumber are cleared, and the title is still cut at the
                                    ' colon.
                                    If lstr.Contains(":") = True Then
                                        ProjectNum = lstr.Split(CChar("]"))(0).Replace("[", "")
                                        lLocationID = gf_ExecuteQueryScalar("SELECT Project_ID From Project WHERE Project_Number='" & ProjectNum.Trim().Replace("'", "''") & "'  AND  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                        If lLocationID.Trim() <> "" Then
                                            objEvent.ProjectID = Guid.Parse(lLocationID)
                                        Else
                                            objEvent.ProjectName = ""
                                            objEvent.ProjectNumber = ""
                                        End If
                                        lstr = lstr.Split(CChar(":"))(1)
                                    Else
                                        ' Without a prefix, the project_id already stored on the
                                        ' event is read and kept, so a subject without the prefix
                                        ' does not unlink the project. lLocationID then also
                                        ' decides the project link for attachments.
                                        lLocationID = gf_ExecuteQueryScalar("SELECT Project_ID From Event WHERE Event_ID='" & objEvent.Event_id & "'  AND  ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                        If lLocationID.Trim() <> "" Then
                                            objEvent.ProjectID = Guid.Parse(lLocationID)
                                        End If
                                    End If


                                    objEvent.Event_Title = Left(lstr, 100)

                                    ' Unlike the create path, ParseExact here gets the array of
                                    ' candidate formats from GetDateFormatterArray and accepts
                                    ' text that matches any one of them.
                                    If IsDate(ConvertToUSDateFormat(ArrList(10))) Then
                                        objEvent.EventDate = DateTime.ParseExact(ArrList(10), GetDateFormatterArray(ArrList(10)), New System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None)
                                        objEvent.StartDate = objEvent.EventDate
                                        objEvent.EventStartTime = DateTime.Parse(objEvent.StartDate).TimeOfDay.ToString
                                    Else
                                        objEvent.EventDate = Nothing
                                        objEvent.StartDate = Nothing
                                        objEvent.EventStartTime = Nothing
                                    End If
                                    If IsDate(ConvertToUSDateFormat(ArrList(11))) Then
                                        objEvent.EndDate = DateTime.ParseExact(ArrList(11), GetDateFormatterArray(ArrList(11)), New System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None)
                                        objEvent.EventEndTime = DateTime.Parse(objEvent.EndDate).TimeOfDay.ToString
                                    Else
                                        objEvent.EndDate = Nothing
                                        objEvent.EventEndTime = Nothing
                                    End If
                                    Dim NoOfDays As Double
                                    If IsDate(ConvertToUSDateFormat(ArrList(10))) AndAlso IsDate(ConvertToUSDateFormat(ArrList(11))) Then
                                        NoOfDays = DateDiff(DateInterval.Hour, DateTime.Parse(objEvent.StartDate), DateTime.Parse(objEvent.EndDate))
                                    Else
                                        NoOfDays = 0
                                    End If

                                    objEvent.duration = NoOfDays
                                    objEvent.EventHrs = NoOfDays
                                    objEvent.EventDescription = Left(ArrList(13), 1000)
                                    If ArrList(14) = "1" Then
                                        objEvent.EventAllDay = True
                                    Else
                                        objEvent.EventAllDay = False
                                    End If
                                    ' The event keeps its stored type: Event_Type_ID is read back
                                    ' from the existing row instead of being set to the create
                                    ' path's fixed value.
                                    objEvent.Event_Type_ID = Guid.Parse(gf_ExecuteQueryScalar("SELECT Event_Type_ID FROM Event WHERE Event_ID=" & objEvent.Event_id & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)))
                                    ' SaveRecord receives the existing integer ID here, where the
                                    ' create path passes an empty string.
                                    objEvent.SaveRecord(CType(ArrList(0), Integer), "")
                                    ' revent_id is the same ID as an Integer. It is reused for
                                    ' attendee checks, document links and the sync row.
                                    Dim revent_id As Integer = CType(ArrList(0), Integer)
                                    ' Attendees are added just as in the create path. Ones already
                                    ' on the event are skipped, and no attendee is ever removed
                                    ' here.
                                    If ArrList(15).Trim <> "" Then

                                        ArrList(15) = ArrList(15).Replace(" ", "").Replace(">", "").Replace("<", "")
                                        Dim LcontactArray() As String
                                        If (ArrList(15).Contains(",") = True) Then
                                            LcontactArray = ArrList(15).Split(CChar(","))
                                        Else
                                            LcontactArray = ArrList(15).Split(CChar(";"))
                                        End If

                                        For iAttendee As Integer = 0 To LcontactArray.Length - 1
                                            Dim lSQLQuery As String = "SELECT Top 1 C.Contact_ID,C.User_ID,C.Contact_Name  FROM Contact C INNER JOIN Address A ON C.Contact_ID=A.Contact_ID INNER JOIN Communications CO ON A.address_id=CO.address_ID "
                                            lSQLQuery &= "WHERE co.ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND co.description='" & LcontactArray(iAttendee).Replace("'", "''") & "';"
                                            Dim dtContact As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQLQuery)
                                            If dtContact Is Nothing = False Then
                                                If dtContact.Rows.Count <> 0 Then
                                                    ldefaultContact_id = dtContact.Rows(0).Item("Contact_id").ToString

                                                    If dtContact.Rows(0).Item("user_id") Is DBNull.Value = False Then
                                                        lSQLQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE user_id='" & dtContact.Rows(0).Item("user_id").ToString & "'  AND Event_id=" & revent_id & ";"
                                                        If Val(gf_ExecuteQueryScalar(lSQLQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                            objAttendee.Event_id_Attendee = revent_id
                                                            objAttendee.user_id_Attendee = dtContact.Rows(0).Item("user_id").ToString
                                                            objAttendee.clc_user_name_Attendee = CStr(dtContact.Rows(0).Item("Contact_Name"))
                                                            objAttendee.ol_client_id_Attendee = CStr(CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                                                            objAttendee.Insert_AssignProjectContactstoAsAttendee("Team")
                                                        End If
                                                    Else
                                                        lSQLQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE Contact_ID='" & dtContact.Rows(0).Item("Contact_id") & "'  AND Event_id=" & revent_id & ";"
                                                        If Val(gf_ExecuteQueryScalar(lSQLQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then

                                                            objAttendee.Event_id_Attendee = revent_id
                                                            objAttendee.contact_id_Attendee = dtContact.Rows(0).Item("Contact_id").ToString
                                                            objAttendee.clc_user_name_Attendee = CStr(dtContact.Rows(0).Item("Contact_Name"))
                                                            objAttendee.ol_client_id_Attendee = CStr(CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                                                            objAttendee.Insert_AssignProjectContactstoAsAttendee("")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' Attachment handling repeats the create path against
                                    ' revent_id. The one difference is that new documents get no
                                    ' file type id.
                                    Dim lAttachname As String = Left(ArrList(7), 500)
                                    Dim lAttachDesc As String = Left(ArrList(6), 500)
                                    Dim lEmailAttachPAth As String = Left(ArrList(5), 500)
                                    If Left(ArrList(5), 500).Trim() = "" Then

                                        lEmailAttachPAth = gf_ExecuteQueryScalar("SELECT sync_folder  FROM user_sync_options" + _
                                                                "  WHERE user_ID='" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                                        lEmailAttachPAth &= "/Applescript/Attachments_Event/"
                                    End If

                                    If lAttachname.Trim() <> "" Then

                                        Dim AttachmentArr() As String = lAttachname.Split(CChar(","))
                                        Dim Attachma() As String = lAttachDesc.Split(CChar(","))
                                        ' The relative folder has the same form as in the create
                                        ' path, built from the existing event ID.
                                        Dim LCloudStorageFodler As String = "Event Attachments/EventID_" & revent_id.ToString & "/"
                                        Dim lstoragefolderpath As String = ""
                                        Dim pref_doc_link_path_win As String = ""
                                        pref_doc_link_path_win = gf_ExecuteQueryScalar("SELECT doc_link_path_win  FROM preferences" + _
                                                                "  WHERE  ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                        If lLocationID.Trim() <> "" Then

                                            Dim lProjectSQL As String = ""
                                            Dim pref_project_folder_prefix As String
                                            Dim prefNamePattern As String = ""
                                            If lstoragefolderpath.Trim() <> "" Then
                                                lstoragefolderpath = lstoragefolderpath & "/" & LCloudStorageFodler
                                            Else
                                                gf_ExecuteQueryScalar("SELECT Project_folder_path  FROM Project " + _
                                                                " WHERE project_id='" & lLocationID & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                                                lstoragefolderpath = gf_ExecuteQueryScalar("SELECT folder  FROM Project " + _
                                                                       " WHERE project_id='" & lLocationID & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "/" & prefNamePattern & LCloudStorageFodler

                                                pref_project_folder_prefix = gf_ExecuteQueryScalar("SELECT project_folder_prefix  FROM preferences" + _
                                                                "  WHERE  ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""

                                                Dim lstoragefolderpath_New = "Project Docs/" & pref_project_folder_prefix & ProjectNum & "/" & LCloudStorageFodler
                                            End If
                                        ElseIf ldefaultContact_id <> "" Then
                                            lstoragefolderpath = pref_doc_link_path_win & "/Storage/Contact Docs/C" & ldefaultContact_id & "/" & LCloudStorageFodler
                                            Dim lstoragefolderpath_NEW = "Contact Docs/C" & ldefaultContact_id & LCloudStorageFodler
                                        Else
                                            lstoragefolderpath = pref_doc_link_path_win & "/" & LCloudStorageFodler
                                        End If

                                        Dim file_storage_structure As String = ""
                                        For AttNo As Integer = 0 To AttachmentArr.Length - 1
                                            lAttachDesc = Attachma(AttNo)
                                            lAttachname = AttachmentArr(AttNo)
                                            Dim lQuery = "SELECT TOP 1 D.document_id FROM document D 	LEFT JOIN event_document ED ON D.document_id = ED.document_id "
                                            lQuery = lQuery & "LEFT JOIN email_attachment EA ON D.document_id = EA.document_id 	WHERE D.file_name ='" & lAttachname.Replace("'", "''") & "' AND ED.Event_ID=" & revent_id & ";"
                                            Dim LDocExists As String
                                            LDocExists = gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                                            Dim Ldocid As Guid
                                            If LDocExists.Trim() = "" Then
                                                Ldocid = Guid.NewGuid()
                                                objDocument.document_id = Ldocid
                                                objDocument.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                objDocument.create_date = DateTime.Now
                                                objDocument.modify_date = DateTime.Now
                                                objDocument.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                objDocument.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                objDocument.description = lAttachDesc
                                                objDocument.doc_path = LCloudStorageFodler
                                                objDocument.document_status = "active"
                                                objDocument.file_name = lAttachname
                                                objDocument.file_storage_structure = file_storage_structure
                                                objDocument.record_type = "Document"
                                                objDocument.document_date = DateTime.Now
                                                objDocument.use_v9filepath = 1
                                                objDocument.title = lAttachname
                                                If lAttachname.Split(CChar(".")).Length > 1 Then
                                                    objDocument.clc_file_ext = lAttachname.Split(CChar("."))(1)
                                                End If

                                                objDocument.Insert_document()
                                            Else
                                                Ldocid = Guid.Parse(LDocExists)
                                            End If

                                            If lLocationID.Trim() <> "" Then
                                                lQuery = "SELECT COUNT(DP.document_project_id) FROM document_project DP WHERE 	DP.document_id = '" & LDocExists & "' "
                                                lQuery = lQuery & " AND 	DP.project_id = '" & lLocationID & "' AND DP.ol_client_id = " & CType(HttpContext.Current.Session("gs_ol_client"), Integer)

                                                If Val(gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                    objDocumentProject.document_project_id = Guid.NewGuid()
                                                    objDocumentProject.document_id = Ldocid
                                                    objDocumentProject.project_id = Guid.Parse(lLocationID)
                                                    objDocumentProject.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                    objDocumentProject.Insert_document_project()
                                                End If
                                            End If
                                            If ldefaultContact_id <> "" Then
                                                lQuery = "SELECT COUNT (DC.document_contact_id) FROM document_contact DC "
                                                lQuery = lQuery & " WHERE 	DC.document_id = '" & LDocExists & "' AND 	DC.contact_id ='" & ldefaultContact_id & "' AND 	DC.ol_client_id =" & CType(HttpContext.Current.Session("gs_ol_client"), Integer)

                                                If Val(gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                    objDocumentContact.document_contact_id = Guid.NewGuid()
                                                    objDocumentContact.contact_id = Guid.Parse(ldefaultContact_id)
                                                    objDocumentContact.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                    objDocumentContact.document_id = Ldocid
                                                    objDocumentContact.is_default_contact = 1
                                                    objDocumentContact.Insert_document_contact()
                                                End If
                                            End If
                                            lQuery = "SELECT COUNT(ED.event_document_id) FROM event_document ED "
                                            lQuery = lQuery & "WHERE ED.event_id = '" & revent_id & "' AND ED.document_id = '" & LDocExists & "'"
                                            If Val(gf_ExecuteQueryScalar(lQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                                                objEventDocument.event_document_id = Guid.NewGuid()
                                                objEventDocument.document_id = Ldocid
                                                objEventDocument.event_id = CLng(revent_id)
                                                objEventDocument.ol_client_id = CShort(CType(HttpContext.Current.Session("gs_ol_client"), Integer))
                                                objEventDocument.Insert_event_document()
                                            End If
                                        Next
                                    End If
                                    Dim lSQLQuery2 As String


                                    ' The sync row is looked up by event alone. When none exists,
                                    ' one is inserted for the current user. Otherwise the client's
                                    ' sync id is written into the Apple or Entourage column of the
                                    ' row found.
                                    Dim lSyncCheck As String = "SELECT TOP 1 user_sync_event_id  FROM user_sync_event WHERE event_ID=" & revent_id
                                    Dim lSync_user_sync_id As String = gf_ExecuteQueryScalar(lSyncCheck, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                    If lSync_user_sync_id.Trim() = "" Then
                                        If blnIsEntourage = True Then
                                            lSQLQuery2 = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_entourage],[flag_for_search] ) "
                                        Else
                                            lSQLQuery2 = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_apple],[flag_for_search] ) "
                                        End If
                                        lSQLQuery2 &= "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "'," & revent_id & "," & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ""
                                        lSQLQuery2 &= ",'" & ArrList(1).Replace("'", "''") & "',1);"

                                    Else
                                        If blnIsEntourage = True Then
                                            lSQLQuery2 = "Update user_sync_event SET [sync_id_entourage]='" & ArrList(1).Replace("'", "''") & "' "
                                        Else
                                            lSQLQuery2 = "Update user_sync_event SET [sync_id_apple]='" & ArrList(1).Replace("'", "''") & "' "
                                        End If
                                        lSQLQuery2 &= " WHERE [user_sync_event_id] ='" & lSync_user_sync_id & "'"
                                    End If
                                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQLQuery2)

                                End If

                            Next

                        ' E-mail records use fields 0 email id, 1 sync id, 2 date, 4 folder path,
                        ' 5 to 7 attachment data, 10 bcc, 11 text body, 12 category, 13 HTML body,
                        ' 14 sender, 16 subject, 17 to and 18 cc.
                        Case "EMAILS"
                            For R As Integer = 1 To ArrListAllData.Count - 1
                                Dim objEmailBLL As New EmailBLL()
                                Dim ArrList() As String = ArrListAllData(R).ToString.Split(lsplitlist, StringSplitOptions.None)
                                Dim lemailid As String
                                Dim lDocument_ID As String
                                ' A record needs at least 19 fields, since field 18 (cc) is the
                                ' highest one read. Shorter records are skipped without error.
                                If ArrList.Length >= 19 Then
                                    ' A numeric sync id together with an email id leads to
                                    ' deletion: the email's document details, its sync row, the
                                    ' email row and its attachment rows are removed, in that
                                    ' order.
                                    If IsNumeric(ArrList(1)) AndAlso ArrList(0) <> "" Then
                                        lemailid = ArrList(0)
                                        ' The document id is read through the email id. Guid.Parse
                                        ' on the next line throws when the email is unknown, which
                                        ' ends the run.
                                        lDocument_ID = gf_ExecuteQueryScalar("SELECT Document_ID From Email " + _
                                                                " WHERE email_id='" & lemailid.Replace("'", "''") & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                        Dim objContact As New Contact()
                                        objContact.DeletedocumentDetail(Guid.Parse(lDocument_ID))
                                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "DELETE FROM user_sync_email WHERE email_id='" & ArrList(0).Replace("'", "''") & "'")
                                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "DELETE FROM email WHERE document_id='" & lDocument_ID & "'")
                                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "DELETE FROM email_attachment WHERE email_id='" & ArrList(0).Replace("'", "''") & "'")
                                    Else
                                        ' As with contacts and events, a missing email id is
                                        ' looked up by the client sync id in both sync-id columns.
                                        If ArrList(0) = "0" OrElse ArrList(0).Trim = "" Then
                                            ArrList(0) = gf_ExecuteQueryScalar("SELECT email_id  FROM user_sync_email" + _
                                                                               "  WHERE sync_id_apple='" & ArrList(1).Replace("'", "''") & "' OR sync_id_entourage='" & ArrList(1).Replace("'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                                        End If

                                        ' Entourage records always go on. Other records go on only
                                        ' when their Apple sync id has no row in
                                        ' sync_deleted_items, so a sync id listed there is neither
                                        ' saved nor given a sync row.
                                        If (blnIsEntourage OrElse CType(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM sync_deleted_items WHERE sync_id_apple='" & ArrList(1).Replace("'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)), Integer) <= 0) Then
                                            ' A new e-mail takes its creation, modification and
                                            ' sent dates from field 2, parsed under en-US rules
                                            ' with the format GetDateFormatter picks.
                                            If ArrList(0) = "0" OrElse ArrList(0).Trim = "" Then
                                                ' lemailid names the new email and is also used in
                                                ' the names of its attachment folders below.
                                                lemailid = Guid.NewGuid().ToString()
                                                objEmailBLL.email_id = Guid.Parse(lemailid)
                                                objEmailBLL.create_date = DateTime.ParseExact(ArrList(2), GetDateFormatter(ArrList(2)), New System.Globalization.CultureInfo("en-US"))
                                                objEmailBLL.modify_date = DateTime.ParseExact(ArrList(2), GetDateFormatter(ArrList(2)), New System.Globalization.CultureInfo("en-US"))
                                                objEmailBLL.email_sent_on = objEmailBLL.modify_date
                                                objEmailBLL.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                objEmailBLL.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                objEmailBLL.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                ' Fields longer than 1000 characters are cut to
                                                ' their first 999, so a 1500-character bcc keeps
                                                ' 999. A value of exactly 1000 passes unchanged.
                                                If ArrList(10).Length > 1000 Then
                                                    ArrList(10) = ArrList(10).Substring(0, 999)
                                                End If
                                                If ArrList(17).Length > 1000 Then
                                                    ArrList(17) = ArrList(17).Substring(0, 999)
                                                End If
                                                If ArrList(18).Length > 1000 Then
                                                    ArrList(18) = ArrList(18).Substring(0, 999)
                                                End If
                                                ' Field 17 holds the To list, field 18 the CC list
                                                ' and field 10 the BCC list.
                                                objEmailBLL.email_to = ArrList(17)
                                                objEmailBLL.email_cc = ArrList(18)
                                                objEmailBLL.email_bcc = ArrList(10)
                                                ' An empty sender (field 14) falls back to the
                                                ' current user's primary e-mail: the e-mail with the
                                                ' lowest sort_order on the user's directory address.
                                                ' Any failure of that lookup is swallowed and leaves
                                                ' email_from unset.
                                                If ArrList(14) = "" Then
                                                    Dim lQuery As String = "SELECT "
                                                    lQuery &= " DISTINCT(U.user_id), "
                                                    lQuery &= "(SELECT TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4)) as Email1 "
                                                    lQuery &= "FROM "
                                                    lQuery &= "[user_table] U "
                                                    lQuery &= "INNER JOIN [contact] C "
                                                    lQuery &= "ON U.contact_id = C.contact_id "
                                                    lQuery &= "INNER JOIN [address] A "
                                                    lQuery &= "ON C.contact_id = A.contact_id AND "
                                                    lQuery &= "A.directory_flag = 1 "
                                                    lQuery &= "INNER JOIN [communications] CO "
                                                    lQuery &= "ON A.address_id = CO.address_id "
                                                    lQuery &= "WHERE "
                                                    lQuery += "U.user_id ='" & HttpContext.Current.Session("gs_user_id") & "'"

                                                    Dim dtResults As New DataTable()
                                                    Try
                                                        dtResults = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lQuery)
                                                        If Not dtResults Is Nothing AndAlso dtResults.Rows.Count > 0 Then
                                                            objEmailBLL.email_from = CStr(dtResults.Rows(0).Item(1) & "")
                                                        Else
                                                            objEmailBLL.email_from = ""
                                                        End If
                                                    Catch ex As Exception
                                                    Finally
                                                        Try
                                                            dtResults.Dispose()
                                                        Catch ex As Exception
                                                        End Try
                                                    End Try
                                                Else
                                                    ' A sender given in field 14 is stored as sent.
                                                    objEmailBLL.email_from = ArrList(14)
                                                End If
                                                Dim lSubject As String = ArrList(16)
                                                Dim IsProjectMail As Boolean = False
                                                ' A folder path in field 4 that contains "PROJECT
                                                ' EMAILS", in any case, files the e-mail under a
                                                ' project. The project number is the last path
                                                ' segment up to its last colon, so "Mail\Project
                                                ' Emails\P-101:Tower" gives "P-101:Tower" and then
                                                ' "P-101". An unknown number skips the record
                                                ' entirely, so no e-mail and no sync row are saved.
                                                If ArrList(4).ToUpper.Contains("PROJECT EMAILS") Then
                                                    Dim fullDirectory As String = ArrList(4).Substring(ArrList(4).LastIndexOf("\") + 1)
                                                    Dim projectNumber As String = fullDirectory.Substring(0, fullDirectory.LastIndexOf(":"))
                                                    Dim projectId As String = gf_ExecuteQueryScalar("SELECT Project_id FROM Project WHERE Project_Number='" & projectNumber.Replace("'", "''") & "' AND ol_Client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                                                    If projectId <> "" Then
                                                        objEmailBLL.project_id = Guid.Parse(projectId)
                                                        IsProjectMail = True
                                                    Else
                                                        Continue For
                                                    End If
                                                End If

                                                ' The subject is cut to 200 characters and the
                                                ' category to 100. The bodies are stored whole, text
                                                ' from field 11 and HTML from field 13.
                                                objEmailBLL.email_subject = Left(lSubject, 200)
                                                objEmailBLL.email_text_body = ArrList(11)
                                                objEmailBLL.email_html_body = ArrList(13)
                                                objEmailBLL.category = Left(ArrList(12), 100)
                                                Dim contactList As String = ""
                                                If ArrList(17).Trim <> "" Then
                                                    contactList = "'" & ArrList(17).Replace("'", "''").Replace(",", "','") & "'"
                                                End If
                                                If ArrList(18).Trim <> "" Then
                                                    If contactList <> "" Then
                                                        contactList = contactList & ",'" & ArrList(18).Replace("'", "''").Replace(",", "','") & "'"
                                                    Else
                                                        contactList = "'" & ArrList(18).Replace("'", "''").Replace(",", "','") & "'"
                                                    End If
                                                End If
                                                If ArrList(10).Trim <> "" Then
                                                    If contactList <> "" Then
                                                        contactList = contactList & ",'" & ArrList(10).Replace("'", "''").Replace(",", "','") & "'"
                                                    Else
                                                        contactList = "'" & ArrList(10).Replace("'", "''").Replace(",", "','") & "'"
                                                    End If
                                                End If
                                                If ArrList(14).Trim <> "" Then
                                                    If contactList <> "" Then
                                                        contactList = contactList & ",'" & ArrList(14).Replace("'", "''").Replace(",", "','") & "'"
                                                    Else
                                                        contactList = "'" & ArrList(14).Replace("'", "''").Replace(",", "','") & "'"
                                                    End If
                                                End If
                                                ' pMoreEmailInfo holds entries separated by "<",
                                                ' each in the form "syncId^from^sentOn". The first
                                                ' entry whose sync id equals field 1 overrides the
                                                ' sender when it is non-empty and the sent date when
                                                ' it parses as a date. Entries with fewer than three
                                                ' parts are ignored, and errors here are swallowed
                                                ' so the defaults stay.
                                                Try
                                                    If pMoreEmailInfo <> "" Then
                                                        Dim moreEmailInfoList() As String = pMoreEmailInfo.Split("<")
                                                        For pl As Integer = 0 To moreEmailInfoList.Length - 1
                                                            If moreEmailInfoList(pl).Split("^").Length >= 3 Then
                                                                If moreEmailInfoList(pl).Split("^")(0).ToString() = ArrList(1) Then
                                                                    If moreEmailInfoList(pl).Split(CChar("^"))(1) <> "" Then
                                                                        objEmailBLL.email_from = moreEmailInfoList(pl).Split(CChar("^"))(1)
                                                                    End If
                                                                    If moreEmailInfoList(pl).Split(CChar("^"))(2) <> "" AndAlso IsDate(moreEmailInfoList(pl).Split(CChar("^"))(2)) Then
                                                                        objEmailBLL.email_sent_on = CDate(moreEmailInfoList(pl).Split(CChar("^"))(2))
                                                                    End If
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next
                                                        ' The sender, possibly overridden, is added to the
                                                        ' match list only when pMoreEmailInfo was given.
                                                        If objEmailBLL.email_from <> "" Then
                                                            contactList = If(contactList <> "", contactList & ",", "") & "'" & objEmailBLL.email_from.Replace("'", "''") & "'"
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try

                                                ' With no addresses the list is "NULL", so IN (NULL)
                                                ' matches no contact and EmailContacts comes back
                                                ' with no rows.
                                                If contactList = "" Then contactList = "NULL"
                                                Dim lQueryString As String = "SELECT Distinct C.Contact_ID " + _
                                                                              " FROM Contact C INNER JOIN Address A ON C.Contact_ID=A.Contact_ID" + _
                                                                              " INNER JOIN Communications CO ON A.address_id=CO.address_ID "
                                                lQueryString &= "WHERE co.ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & " AND co.description IN (" & contactList.Replace(" ", "") & ");"
                                                objEmailBLL.EmailContacts = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lQueryString)
                                                Dim lAttachname As String = Left(ArrList(7), 500)
                                                Dim lAttachDesc As String = Left(ArrList(6), 500)
                                                Dim lEmailAttachPAth As String = Left(ArrList(5), 500)
                                                ' Field 7 holds the encoded attachment names and
                                                ' field 6 the original names. Both are
                                                ' comma-separated and paired by position.
                                                If lAttachname.Trim() <> "" Then
                                                    Dim AttachmentArr() As String = lAttachname.Split(CChar(","))
                                                    Dim Attachma() As String = lAttachDesc.Split(CChar(","))

                                                    Dim lCloudStorageFodler As String
                                                    Dim lstoragefolderpath As String
                                                    ' Project mail stores its attachments under the
                                                    ' project's document path. Other mail needs at least
                                                    ' one matched contact and stores them under the
                                                    ' first contact's folder. Without such a contact the
                                                    ' record is skipped before saving, so neither the
                                                    ' email nor its sync row is written.
                                                    If IsProjectMail Then 'if project Email
                                                        lstoragefolderpath = Document.gf_GetProjectDocPath(objEmailBLL.project_id.ToString())
                                                        lstoragefolderpath &= "\EmailAttachments\EmailID_" & lemailid
                                                        lCloudStorageFodler = "\EmailAttachments\EmailID_" & lemailid
                                                    Else
                                                        If objEmailBLL.EmailContacts Is Nothing OrElse objEmailBLL.EmailContacts.Rows.Count = 0 Then
                                                            Continue For
                                                        End If
                                                        lstoragefolderpath = gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM Preferences WHERE ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                                                        lstoragefolderpath &= "\Storage\Contact Docs\C" & objEmailBLL.EmailContacts.Rows(0).Item(0).ToString() & "\EmailAttachments\EmailID_" & lemailid
                                                        lCloudStorageFodler = "\EmailAttachments\EmailID_" & lemailid
                                                    End If
                                                    ' The absolute folder is returned with forward
                                                    ' slashes, while the relative filepath stored on
                                                    ' each attachment keeps backslashes, for example
                                                    ' "\EmailAttachments\EmailID_" followed by the email
                                                    ' id.
                                                    lstoragefolderpath = lstoragefolderpath.Replace("\", "/")
                                                    lCloudStorageFodler = lCloudStorageFodler.Replace("/", "\")
                                                    ' Entries from earlier e-mails in this run are kept.
                                                    ' A "^" is added first unless the result is empty or
                                                    ' already ends with one, so the entries of every
                                                    ' e-mail join into one list.
                                                    If fp_FinalizeSync <> "" AndAlso Not fp_FinalizeSync.EndsWith("^") Then fp_FinalizeSync &= "^"
                                                    ' Each attachment becomes an EmailAttactmentBLL on
                                                    ' the email. The encoded name becomes
                                                    ' filename_encoded, and the original name becomes
                                                    ' both filename_original and filename_used. Each
                                                    ' attachment also adds "encoded;folder;original^" to
                                                    ' the result.
                                                    For AttNo As Integer = 0 To AttachmentArr.Length - 1
                                                        Dim objEmailAttachment = New EmailAttactmentBLL()
                                                        objEmailBLL.Attachments.Add(objEmailAttachment)
                                                        objEmailAttachment.email_attachment_id = Guid.NewGuid()
                                                        objEmailAttachment.filename_encoded = AttachmentArr(AttNo).Trim()
                                                        objEmailAttachment.filename_original = Attachma(AttNo).Trim()
                                                        objEmailAttachment.filename_used = Attachma(AttNo).Trim()
                                                        objEmailAttachment.create_date = DateTime.Now
                                                        objEmailAttachment.created_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                        objEmailAttachment.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                                                        objEmailAttachment.modify_date = DateTime.Now
                                                        objEmailAttachment.modified_by_id = Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id")))
                                                        objEmailAttachment.filepath = lCloudStorageFodler
                                                        fp_FinalizeSync += AttachmentArr(AttNo).Trim & ";" & lstoragefolderpath.Trim & ";" & Attachma(AttNo).Trim & "^"
                                                    Next
                                                    ' The trailing "^" is cut, so
                                                    ' "a1;/d;Report.pdf^a2;/d;Photo.jpg^" becomes
                                                    ' "a1;/d;Report.pdf^a2;/d;Photo.jpg".
                                                    If fp_FinalizeSync IsNot Nothing AndAlso fp_FinalizeSync.Contains("^") Then
                                                        fp_FinalizeSync = fp_FinalizeSync.Remove(fp_FinalizeSync.LastIndexOf("^"))
                                                    End If
                                                End If

                                                ' email_path keeps the folder text from field 4,
                                                ' trimmed. gf_save then stores the email built
                                                ' above.
                                                If ArrList(4) <> "" Then
                                                    objEmailBLL.email_path = ArrList(4).Trim()
                                                End If
                                                objEmailBLL.gf_save()
                                            Else
                                                ' An email already known to the server is not
                                                ' changed here. Only its document id is read.
                                                lemailid = ArrList(0)
                                                lDocument_ID = gf_ExecuteQueryScalar("SELECT Document_ID From Email " + _
                                                                " WHERE email_id='" & lemailid.Replace("'", "''") & "' AND ol_client_ID=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                            End If

                                            ' The sync row is looked up by the value now in field
                                            ' 0. For a new email that value is still the "0" or
                                            ' blank it arrived with, while the insert stores
                                            ' objEmailBLL.email_id. Unlike contacts and events, no
                                            ' flag_for_search is written.
                                            Dim lSyncCheck As String = "SELECT TOP 1 user_sync_email_id  FROM user_sync_email WHERE email_id='" & ArrList(0).Replace("'", "''") & "'"
                                            Dim lSync_user_sync_Email_id As String = gf_ExecuteQueryScalar(lSyncCheck, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                                            If lSync_user_sync_Email_id.Trim() = "" Then
                                                If blnIsEntourage = True Then
                                                    lSyncCheck = "Insert INTO user_sync_email ([user_sync_email_id] ,[user_id]  ,[email_id] ,[ol_client_id] ,[sync_id_entourage] ) "
                                                Else
                                                    lSyncCheck = "Insert INTO user_sync_email ([user_sync_email_id] ,[user_id]  ,[email_id] ,[ol_client_id] ,[sync_id_apple]  ) "
                                                End If
                                                lSyncCheck &= "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "','" & objEmailBLL.email_id.ToString & "'," & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ","
                                                lSyncCheck &= "'" & ArrList(1).Replace("'", "''") & "');"
                                            Else
                                                If blnIsEntourage = True Then
                                                    lSyncCheck = "Update user_sync_email SET [sync_id_entourage]='" & ArrList(1).Replace("'", "''") & "' "
                                                Else
                                                    lSyncCheck = "Update user_sync_email SET [sync_id_apple]='" & ArrList(1).Replace("'", "''") & "' "
                                                End If
                                                lSyncCheck &= " WHERE [user_sync_email_id] ='" & lSync_user_sync_Email_id & "'"
                                            End If
                                            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSyncCheck)
                                        End If
                                    End If
                                End If
                            Next

                            ' Cleanup after all records: this client's e-mail documents are
                            ' deleted when their email has no sync id in any of the three sync-id
                            ' columns and its sync row belongs to the current user or is missing.
                            ' Documents go first because they are found through the email table,
                            ' which must still exist for the join.
                            Dim strSqlDirective = "DELETE doc FROM document doc "
                            strSqlDirective &= "INNER JOIN email ON doc.document_Id=email.document_id LEFT JOIN user_sync_email ON email.email_id=user_sync_email.email_id  "
                            Dim strSqlDirectiveWhere As String = "WHERE (user_sync_email.user_id IS NULL OR user_sync_email.user_id='" & Guid.Parse(CStr(HttpContext.Current.Session("gs_user_id"))).ToString & "') AND (user_sync_email.sync_id_apple IS NULL AND user_sync_email.sync_id_entourage IS NULL AND sync_id_outlook IS NULL) "
                            ' The remaining deletes run only when at least one document was
                            ' removed, and they reuse the same WHERE text. Emails go next, then
                            ' their attachments, which are found through user_sync_email, which
                            ' still exists at that point.
                            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlDirective & strSqlDirectiveWhere & " AND doc.ol_client_id=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";") > 0 Then
                                strSqlDirective = "DELETE e FROM email e "
                                strSqlDirective &= "LEFT JOIN user_sync_email ON e.email_id=user_sync_email.email_id  "
                                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlDirective & strSqlDirectiveWhere & " AND e.ol_client_id=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";")
                                strSqlDirective = "DELETE ea FROM email_attachment ea "
                                strSqlDirective &= "LEFT JOIN user_sync_email ON ea.email_id=user_sync_email.email_id "
                                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlDirective & strSqlDirectiveWhere & " AND ea.ol_client_id=" & CType(HttpContext.Current.Session("gs_ol_client"), Integer) & ";")
                                strSqlDirective = "DELETE FROM user_sync_email "
                                ' The sync rows go last, because their null sync ids select every
                                ' earlier delete. No client filter is added for this table.
                                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlDirective & strSqlDirectiveWhere & ";")
                            End If
                    End Select


            End Select


        Catch ex As Exception

            ' Any exception ends the whole run here. Records already applied stay, the error is
            ' logged under "fp_FinalizeSync", and the caller gets whatever result was built so
            ' far, which is Nothing for contacts and events.
            fp_LogSyncError(ex, "fp_FinalizeSync", "", "", "")

        End Try

    End Function


End Class

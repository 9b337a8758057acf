' Builds the contact and event rows that one user has flagged for syncing, and returns them as a
' string made by fp_MakeMERFileString. Each function concatenates one SQL statement scoped to the
' session's gs_user_id and adds optional filters for a single record or for changes since the last
' sync. It then swaps the %SyncID%, %SyncIDName%, %APath% and %OPath% placeholders, runs the query
' through TypeHelper.gf_GetDataTable and formats the table. The event path also converts dates to
' the session time zone and runs two more queries per event, filling the Attendees and
' Attachments_Original columns before formatting. Failures go to fp_LogSyncError.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The four placeholders are written into the SELECT list first and replaced only after the
    ''' whole string is built, so their position in the text does not matter. The ByRef parameters
    ''' are only read here, never assigned.
    ''' </summary>
    Private Function fp_FindContactsToSync(ByRef pMacContacts_Client As String, _
                                       ByRef pAttachments_Path As String, _
                                       ByRef pLastSyncDate As String, _
                                       Optional ByRef pContactID As String = "", _
                                       Optional ByRef pTimeDiffInSeconds As Double = 0) As String

        ' Assigned only when the query and formatting succeed. If anything inside the Try throws
        ' first, it is returned unassigned, as Nothing.
        Dim lReturn As String
        Dim lsSQL As String
        Dim ldt_Contacts As System.Data.DataTable
        Dim lsErr As String


        Try
            '//
            '// Reset.
            '//
            lsSQL = ""


            '//
            '// Contacts in User's Sync List.
            '//
            lsSQL = "SELECT "
            lsSQL = lsSQL & "DISTINCT C.contact_id AS ID, "
            lsSQL = lsSQL & "%SyncID% 		  	  AS %SyncIDName%, "
            ' The modify date goes through fp_MakeClientSpecficDateTime, which splices in a SQL
            ' expression that takes pTimeDiffInSeconds. CONVERT style 101 renders that value as
            ' mm/dd/yyyy.
            lsSQL = lsSQL & "CONVERT(varchar," & fp_MakeClientSpecficDateTime("C.modify_date", pTimeDiffInSeconds) & ",101) AS Modify_Date,"
            ' Style 9 text looks like "Jan 05 2020  3:04:05:123PM". Characters 13 to 20 hold "
            ' 3:04:05" and characters 25 to 26 hold "PM", so LTRIM plus the join give "3:04:05
            ' PM". The same adjusted expression is used twice so the time matches Modify_Date.
            lsSQL = lsSQL & "LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("C.modify_date", pTimeDiffInSeconds) & ", 9), 13, 8) + ' ' + substring(convert(varchar(30)," & fp_MakeClientSpecficDateTime("C.modify_date", pTimeDiffInSeconds) & ", 9), 25, 2))  AS Modify_Time,"
            ' Quoted literals whose text is filled in after the build. %APath% gets its single
            ' quotes doubled, but %OPath% gets gs_ProductMode exactly as it is.
            lsSQL = lsSQL & "'%OPath%'             AS PATH, "
            lsSQL = lsSQL & "'%APath%'             AS Attachments_Path, "
            ' For contacts both attachment columns stay NULL; nothing in this function fills them.
            lsSQL = lsSQL & "NULL                  AS Attachments_Original, "
            lsSQL = lsSQL & "NULL                  AS Attachments_Encoded, "
            lsSQL = lsSQL & "'IPM.Contact'         AS Message_Class, "
            lsSQL = lsSQL & "A.company_name        AS Company,	"
            lsSQL = lsSQL & "C.contact_name        AS File_As, "
            lsSQL = lsSQL & "A.salutation	  	  AS Sal, "
            lsSQL = lsSQL & "A.first_name          AS First_Name, "
            lsSQL = lsSQL & "A.last_name           AS Last_Name, "
            lsSQL = lsSQL & "A.middle_initial      AS Middle_Name, "
            lsSQL = lsSQL & "C.job_title           AS Job_Title, "
            lsSQL = lsSQL & "A.address1            AS Business_Address, "
            lsSQL = lsSQL & "A.city                AS Business_City, "
            lsSQL = lsSQL & "A.state				  AS Business_State, "
            lsSQL = lsSQL & "A.zip                 AS Business_Zip, "
            lsSQL = lsSQL & "A.country			  AS Business_Country, "
            lsSQL = lsSQL & "C.misc_comments       AS Notes, "
            lsSQL = lsSQL & "C.contact_type		  AS Categories, "
            ' Each communication column picks, for the address, the row with the lowest sort_order
            ' among rows of one system_type_id. Type 2 feeds fax, 3 the home page, 1 phones, 4
            ' emails and 6 mobile, as the aliases show. TOP 1 picks arbitrarily between rows that
            ' share that sort_order.
            lsSQL = lsSQL & "(SELECT TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 2 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 2)) AS Business_Fax, "
            lsSQL = lsSQL & "(SELECT TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 3 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 3)) AS BusinessHomePage, "
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1)) as Business_Phone1, "
            ' The nested MIN with "greater than the minimum" selects the second-lowest sort_order.
            ' With phone rows at sort_order 1, 4 and 7, Business_Phone1 reads row 1 and
            ' Business_Phone2 reads row 4.
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1))) AS Business_Phone2, "
            ' One more level of nesting selects the third-lowest, so in the 1, 4, 7 example
            ' Business_Phone3 reads row 7. With only two phone rows, the inner MIN is NULL and the
            ' column comes back NULL.
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 1)))) AS Business_Phone3, "
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4)) as Email1, "
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4))) AS Email2, "
            ' Email1 to Email3 use the same lowest, second and third sort_order scheme as the
            ' phones, on type 4 rows.
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 4)))) AS Email3, "
            lsSQL = lsSQL & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 6 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 6)) AS Mobile_Phone, "
            ' The label columns repeat the matching value column's row selection, but return the
            ' pref_communication_types description. The LEFT JOIN keeps a NULL label when the
            ' communication has no type row.
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1)) as Phone1_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1))) AS Phone2_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 1)))) AS Phone3_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4)) as Email1_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4))) AS Email2_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 4)))) AS Email3_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 2 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 2)) AS Fax_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 3 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 3)) AS URL_Label, "
            lsSQL = lsSQL & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 6 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 6)) AS Mobile_Label, "
            ' Address_Label is the last select item, so it has no trailing comma before FROM.
            lsSQL = lsSQL & "A.tab_name AS Address_Label "

            lsSQL = lsSQL & "FROM "
            ' The driving table is the user's sync list, so only contacts listed there can appear.
            lsSQL = lsSQL & "[user_sync_contact] USC "

            lsSQL = lsSQL & "INNER JOIN [contact] C "
            lsSQL = lsSQL & "ON USC.contact_id = C.contact_id "

            ' Only addresses with sync_flag = 1 join. A contact with two such addresses yields two
            ' rows with the same ID, because DISTINCT compares the whole row.
            lsSQL = lsSQL & "INNER JOIN [address] A "
            lsSQL = lsSQL & "ON C.contact_id = A.contact_id AND "
            lsSQL = lsSQL & "   A.sync_flag = 1"

            ' A LEFT JOIN, so a user with no options row still gets contacts. last_sync_contacts
            ' is then NULL, which the change filter below treats as "include".
            lsSQL = lsSQL & "LEFT JOIN [user_sync_options] USO "
            lsSQL = lsSQL & "ON USC.user_id = USO.user_id "

            '-- 
            '-- MUST be a contact in the user's sync list.
            '--
            lsSQL = lsSQL & "WHERE " _
                & "USC.user_id = '" & HttpContext.Current.Session("gs_user_id").ToString().Trim() & "' "

            ' Together with the session user_id test above, this limits rows to that user's
            ' entries with flag_for_search = 1. If the session lacks gs_user_id, ToString throws
            ' and the Catch logs it.
            lsSQL = lsSQL & "AND A.sync_flag=1 AND USC.flag_for_search=1 "
            '// 
            '// Find a specific contact only.
            '//
            If pContactID <> "" Then
                ' For a non-numeric ID, the contact filter is a quoted literal with any single
                ' quote doubled. Either branch also turns off the last-sync filter below, because
                ' pContactID is no longer empty.
                If IsNumeric(pContactID) = False Then
                    lsSQL = lsSQL & "AND USC.Contact_Id='" & pContactID.Replace("'", "''") & "' "
                Else
                    lsSQL = lsSQL & "AND USC.Contact_Id IS NULL "
                End If
            End If
            '// 
            '// Only find contact with a modify date newer than the last sync.
            '//
            If pContactID = "" AndAlso pLastSyncDate <> "" AndAlso IsDate(ConvertToUSDateFormat(pLastSyncDate)) = True Then
                ' pLastSyncDate only decides whether this filter applies; its value is never put
                ' in the SQL. The comparison uses USO.last_sync_contacts, and a change to either
                ' the contact or the address counts. Rows with any NULL among the three dates are
                ' always kept.
                lsSQL = lsSQL & "AND ((C.modify_date > USO.last_sync_contacts OR A.modify_date > USO.last_sync_contacts) OR (C.modify_date IS NULL OR A.modify_date IS NULL OR USO.last_sync_contacts IS NULL)) "
            End If

            ' Only the exact text "Entourage" selects the Entourage sync id column. Any other
            ' value, including empty, selects the Apple column.
            If pMacContacts_Client = "Entourage" Then
                lsSQL = lsSQL.Replace("%SyncID%", "USC.sync_id_entourage")
            Else
                lsSQL = lsSQL.Replace("%SyncID%", "USC.sync_id_apple")
            End If
            lsSQL = lsSQL.Replace("%SyncIDName%", "SyncID")
            ' Doubling apostrophes keeps the path a single SQL string literal; for example O'Neil
            ' becomes O''Neil inside the quotes.
            lsSQL = lsSQL.Replace("%APath%", Replace(pAttachments_Path, "'", "''"))
            lsSQL = lsSQL.Replace("%OPath%", gs_ProductMode)

            ' The finished statement runs in one call, and the resulting table is passed unchanged
            ' to fp_MakeMERFileString.
            ldt_Contacts = TypeHelper.gf_GetDataTable(lsSQL)

            lReturn = fp_MakeMERFileString(ldt_Contacts)

        Catch ex As Exception
            ' Logs under this function's name with empty extra arguments; the exception does not
            ' propagate to the caller.
            lsErr = "fp_FindContactsToSync"
            fp_LogSyncError(ex, lsErr, "", "", "")
        End Try

        Return lReturn

    End Function

    ''' <summary>
    ''' Same flow as the contact query, plus time-zone conversion and two follow-up queries per
    ''' event that fill attendees and document names.
    ''' </summary>
    Private Function fp_FindEventsToSync(ByRef pMacEvents_Client As String, _
                                       ByRef pAttachments_Path As String, _
                                       ByRef pLastSyncDate As String, _
                                       Optional ByRef pEventID As String = "", _
                                       Optional ByRef pTimeDiffInSeconds As Double = 0) As String

        ' Starts as an empty string, so a failure anywhere in the Try returns "" rather than
        ' Nothing.
        Dim lReturn As String = ""
        Dim lsSQL As String
        Dim ldt_Contacts As System.Data.DataTable
        Dim lsErr As String


        Try
            '//
            '// Reset.
            '//

            lsSQL = ""

            '//
            '// Events in User's Sync List.
            '//

            lsSQL = lsSQL & "SELECT "
            lsSQL = lsSQL & "DISTINCT US.event_id    AS ID, "
            ' The alias placeholder is quoted here; SQL Server accepts a string literal as a
            ' column alias, so the column is still named SyncID.
            lsSQL = lsSQL & "%SyncID%                AS '%SyncIDName%', "

            lsSQL = lsSQL & "CONVERT(varchar," & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ",101) AS Modify_Date,"
            ' Here LTRIM trims only the time part before " AM"/" PM" is appended, which gives the
            ' same "3:04:05 PM" form as the contact query.
            lsSQL = lsSQL & "LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 13, 8)) + ' ' + substring(convert(varchar(30), " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 25, 2)  AS Modify_Time,"

            lsSQL = lsSQL & "'%OPath%'                AS PATH, "
            lsSQL = lsSQL & "'%APath%'               AS Attachments_Path, "
            ' An empty string instead of NULL gives this column a text value, and the document
            ' loop at the end writes file names into it.
            lsSQL = lsSQL & "''	                AS Attachments_Original, "
            lsSQL = lsSQL & "NULL                    AS Attachments_Encoded, "
            lsSQL = lsSQL & "'IPM.Appointment'       AS Message_Class, "

            '// Split switch for projects.
            lsSQL = lsSQL & "CASE  WHEN E.project_id <> '00000000-0000-0000-0000-000000000000' THEN '[' + P.project_number + '][' + P.project_name + ']: ' + E.name  ELSE E.name END AS Subject,"

            ' The Subject expression above puts the project number and name in brackets before the
            ' event name when its CASE condition holds. For example, number 12, name Tower and
            ' event Kickoff give "[12][Tower]: Kickoff".
            lsSQL = lsSQL & "E.start_datetime        AS StartDate, "
            lsSQL = lsSQL & "E.end_datetime          AS EndDate, "
            ' The duration is cast to a decimal with no fractional digits, so it reaches the
            ' output as a whole number.
            lsSQL = lsSQL & "CONVERT(DECIMAL(10,0),E.duration) AS Duration, "
            lsSQL = lsSQL & "E.description           AS Body, "

            ' Only a stored 1 maps to '1'; 0, NULL or any other value gives '0'.
            lsSQL = lsSQL & "CASE E.flag_all_day_event "
            lsSQL = lsSQL & "WHEN 1 THEN '1' "
            lsSQL = lsSQL & "ELSE '0' "
            lsSQL = lsSQL & "END AS FullDay, "

            ' A placeholder filled from the attendee queries further down; it stays empty for
            ' events with no attendee rows.
            lsSQL = lsSQL & "''          			AS Attendees "

            lsSQL = lsSQL & "FROM "
            ' The driving table is the user's event sync list, joined to the event itself with an
            ' inner join, so listed ids with no event row drop out.
            lsSQL = lsSQL & "[user_sync_event] US "

            lsSQL = lsSQL & "INNER JOIN [event] E "
            lsSQL = lsSQL & "ON US.event_id = E.event_id "


            ' These LEFT JOINs reach user_sync_options through user_table. If the user row is
            ' missing, last_sync_events is NULL and the change filter keeps every event.
            lsSQL = lsSQL & "LEFT JOIN [user_table] U "
            lsSQL = lsSQL & "ON US.user_id = U.user_id "

            lsSQL = lsSQL & "LEFT JOIN [contact] C "
            lsSQL = lsSQL & "	ON U.contact_id = C.contact_id "

            lsSQL = lsSQL & "LEFT JOIN [user_sync_options] USO "
            lsSQL = lsSQL & "ON U.user_id = USO.user_id "

            '//
            '// Project ID, to find Project Number.
            '//
            lsSQL = lsSQL & "LEFT JOIN project P "
            ' The project join only supplies number and name for Subject; a LEFT JOIN keeps events
            ' that have no matching project row.
            lsSQL = lsSQL & "ON E.project_id = P.project_id "

            lsSQL = lsSQL & "WHERE "

            ' The user and flag_for_search tests are always present, so every optional clause
            ' below starts with AND.
            lsSQL = lsSQL _
                & "US.user_id = '" & HttpContext.Current.Session("gs_user_id").ToString().Trim() & "' AND US.flag_for_search=1 "

            If pEventID <> "" Then
                ' The event id is quoted with single quotes doubled. Setting it also turns off the
                ' last-sync filter that follows.
                lsSQL = lsSQL & " AND US.event_id ='" & pEventID.Replace("'", "''") & "' "
            End If

            '//
            '// Only find Events with a modify date newer than the last sync.
            '//
            If pEventID = "" AndAlso _
                pLastSyncDate <> "" AndAlso _
                IsDate(ConvertToUSDateFormat(pLastSyncDate)) = True Then
                ' Compares against USO.last_sync_events and keeps events whose dates are NULL. The
                ' trailing semicolon is harmless because nothing else is appended to this
                ' statement.
                lsSQL = lsSQL & "AND ((E.modify_date > USO.last_sync_events) OR (E.modify_date IS NULL OR USO.last_sync_events IS NULL));"
            End If


            ' Same client switch as the contacts path, but using the US alias of user_sync_event.
            If pMacEvents_Client = "Entourage" Then
                lsSQL = lsSQL.Replace("%SyncID%", "US.sync_id_entourage")
            Else
                lsSQL = lsSQL.Replace("%SyncID%", "US.sync_id_apple")
            End If
            lsSQL = lsSQL.Replace("%SyncIDName%", "SyncID")
            lsSQL = lsSQL.Replace("%APath%", Replace(pAttachments_Path, "'", "''"))
            lsSQL = lsSQL.Replace("%OPath%", gs_ProductMode)

            ' The table is named ldt_Contacts but holds events; both later loops index it by the
            ' ID column.
            ldt_Contacts = TypeHelper.gf_GetDataTable(lsSQL)

            '// 
            '//  Convert date for the calendar.
            For lnRowCount As Integer = 0 To ldt_Contacts.Rows.Count - 1
                ' When the session has a TimeZoneID, StartDate and EndDate are read as UTC and
                ' converted to the TimeZoneInfo stored under "TimeZone". For example, 14:30 UTC in
                ' a zone five hours behind becomes 09:30.
                If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                    ldt_Contacts.Rows(lnRowCount)("StartDate") = TimeZoneInfo.ConvertTimeFromUtc(CDate(ldt_Contacts.Rows(lnRowCount)("StartDate")), CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
                    ldt_Contacts.Rows(lnRowCount)("EndDate") = TimeZoneInfo.ConvertTimeFromUtc(CDate(ldt_Contacts.Rows(lnRowCount)("EndDate")), CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
                End If
                ' Each date is written back through Convert.ToDateTime and the "MM/dd/yyyy
                ' hh:mm:ss tt" pattern, for example 03/01/2020 09:30:00 AM. A NULL date makes the
                ' conversion throw, which the Catch logs.
                ldt_Contacts.Rows(lnRowCount)("StartDate") = Convert.ToDateTime(ldt_Contacts.Rows(lnRowCount)("StartDate")).ToString("MM/dd/yyyy hh:mm:ss tt")
                ldt_Contacts.Rows(lnRowCount)("EndDate") = Convert.ToDateTime(ldt_Contacts.Rows(lnRowCount)("EndDate")).ToString("MM/dd/yyyy hh:mm:ss tt")
            Next

            ' An empty result skips both per-event query loops and formats the table as it is.
            If ldt_Contacts Is Nothing Then
                lReturn = fp_MakeMERFileString(ldt_Contacts)
                Exit Try
            End If
            If ldt_Contacts.Rows.Count = 0 Then
                lReturn = fp_MakeMERFileString(ldt_Contacts)
                Exit Try
            End If

            ' One attendee query per event row: N events cost N extra round trips, and the
            ' document loop adds N more.
            For i As Integer = 0 To ldt_Contacts.Rows.Count - 1
                Dim ldt_Temp As System.Data.DataTable
                Dim lsTemp As String = ""
                lsSQL = ""
                ' The first UNION branch returns the session user, if listed as an attendee, with
                ' the first email by sort_order on their directory address. The second branch
                ' returns attendee contacts with their first email in the same way.
                lsSQL = lsSQL & "SELECT DISTINCT(EA.user_id), CO.description "
                lsSQL = lsSQL & "FROM [event] E "
                lsSQL = lsSQL & "INNER JOIN [event_attendee] EA "
                lsSQL = lsSQL & "ON E.event_id = EA.event_id "
                lsSQL = lsSQL & "INNER JOIN [user_table] U "
                lsSQL = lsSQL & "ON EA.user_id = U.user_id "
                lsSQL = lsSQL & "INNER JOIN [contact] C "
                lsSQL = lsSQL & "ON U.contact_id = C.contact_id "
                lsSQL = lsSQL & "LEFT JOIN [address] A "
                lsSQL = lsSQL & "ON C.contact_id = A.contact_id AND A.directory_flag = 1 "
                lsSQL = lsSQL & "LEFT JOIN [communications] CO "
                lsSQL = lsSQL & "ON A.address_id = CO.address_id AND CO.communication_id = (SELECT TOP 1 CO2.communication_id FROM communications CO2 WHERE CO2.address_id = A.address_id AND CO2.system_type_id = 4 AND CO2.sort_order = (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4)) "
                lsSQL = lsSQL & "WHERE "
                ' The ID from the first query is concatenated without quotes, so it has to read as
                ' a valid SQL literal for the comparison to work.
                lsSQL = lsSQL & "E.event_id = " & ldt_Contacts(i)("ID") & " AND "
                lsSQL = lsSQL & "EA.user_id = '" & HttpContext.Current.Session("gs_user_id").ToString().Trim() & "' "
                ' UNION removes duplicate (id, email) pairs between and within the two branches.
                lsSQL = lsSQL & "UNION "
                lsSQL = lsSQL & "SELECT DISTINCT(EA.contact_id), CO.description "
                lsSQL = lsSQL & "FROM [event] E "
                lsSQL = lsSQL & "INNER JOIN [event_attendee] EA "
                lsSQL = lsSQL & "ON E.event_id = EA.event_id "
                lsSQL = lsSQL & "INNER JOIN [contact] C "
                lsSQL = lsSQL & "ON EA.contact_id = C.contact_id "
                lsSQL = lsSQL & "LEFT JOIN [address] A "
                lsSQL = lsSQL & "ON C.contact_id = A.contact_id AND A.directory_flag = 1 "
                lsSQL = lsSQL & "LEFT JOIN [communications] CO "
                lsSQL = lsSQL & "ON A.address_id = CO.address_id AND CO.communication_id = (SELECT TOP 1 CO2.communication_id FROM communications CO2 WHERE CO2.address_id = A.address_id AND CO2.system_type_id = 4 AND CO2.sort_order = (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4)) "
                lsSQL = lsSQL & "WHERE "
                lsSQL = lsSQL & "E.event_id = " & ldt_Contacts(i)("ID") & ""

                ldt_Temp = TypeHelper.gf_GetDataTable(lsSQL)

                If Not ldt_Temp Is Nothing Then
                    For z As Integer = 0 To ldt_Temp.Rows.Count - 1
                        ' Only column 1, the email, is kept. Appending "" makes a NULL email an
                        ' empty entry, so emails a@x, NULL and b@y build "a@x,,b@y,".
                        lsTemp += ldt_Temp(z)(1) & "" & ","
                    Next
                End If

                If lsTemp <> "" Then
                    ' Every piece ends with a comma, so a non-empty string always contains one.
                    ' Cutting at the last comma turns "a@x,,b@y," into "a@x,,b@y".
                    If lsTemp.IndexOf(",") > -1 Then
                        lsTemp = lsTemp.Remove(lsTemp.LastIndexOf(","))
                        ldt_Contacts(i)("Attendees") = lsTemp
                    End If
                End If
            Next


            '//
            '// Event Documents.
            '//
            For i As Integer = 0 To ldt_Contacts.Rows.Count - 1
                ' One document query per event row; only column 0, the file name, is read,
                ' although the query also returns project_id, doc_path and document_id.
                Dim ldt_Temp As System.Data.DataTable
                Dim lsTemp = ""
                lsSQL = ""
                lsSQL = lsSQL & "SELECT "
                lsSQL = lsSQL & "D.file_name, E.project_id, D.doc_path, D.document_id "
                lsSQL = lsSQL & "FROM "
                lsSQL = lsSQL & "[event_document] ED "
                lsSQL = lsSQL & "INNER JOIN [document] D "
                lsSQL = lsSQL & "ON ED.document_id = D.document_id "
                lsSQL = lsSQL & "INNER JOIN [EVENT] E "
                lsSQL = lsSQL & "ON ED.event_id = E.event_id "
                lsSQL = lsSQL & "WHERE "
                ' The event ID is again concatenated unquoted, as in the attendee query.
                lsSQL = lsSQL & "ED.event_id = " & ldt_Contacts(i)("ID") & ""

                ldt_Temp = TypeHelper.gf_GetDataTable(lsSQL)

                If Not ldt_Temp Is Nothing Then
                    lsTemp = ""
                    For z As Integer = 0 To ldt_Temp.Rows.Count - 1
                        ' Names are joined with ", ", so a.pdf and b.doc build "a.pdf, b.doc, "
                        ' before the final separator is trimmed.
                        lsTemp += ldt_Temp(z)(0) & "" & ", "
                    Next
                End If

                If lsTemp <> "" Then
                    If lsTemp.IndexOf(", ") > -1 Then
                        ' Cutting at the last ", " leaves "a.pdf, b.doc". Events with no documents
                        ' keep the empty string from the main query.
                        lsTemp = lsTemp.Remove(lsTemp.LastIndexOf(", "))
                        ldt_Contacts(i)("Attachments_Original") = lsTemp
                    End If
                End If

            Next

            ' Formatting happens only after both loops, so Attendees and Attachments_Original are
            ' complete when the table is turned into the result string.
            lReturn = fp_MakeMERFileString(ldt_Contacts)

        Catch ex As Exception
            ' The logged name is this literal text, which differs in spelling from the function's
            ' name.
            lsErr = "fp_fincEventsToSync"
            fp_LogSyncError(ex, lsErr, "", "", "")
        End Try

        Return lReturn

    End Function


End Class

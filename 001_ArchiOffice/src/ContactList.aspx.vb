Imports ArchiOffice
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.HttpContext
Imports System.Data
Imports System.Data.DataRow
Imports System.Data.DataTable
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports ArchiOffice.AOCulture

Partial Public Class ContactList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared select prefix that ends in " FROM ", so callers must append the row source;
    ''' cmdFind_Click appends a Contact join against the filtered id set. The primary_com subquery
    ''' takes the first communication (sort_order 1) of the contact's tab-1 address and adds " x "
    ''' plus the extension only when the trimmed extension is non-blank. For example, description
    ''' "Main" with extension "12" gives "Main x 12", and a blank extension gives "Main".
    ''' </summary>
    Public Shared gs_SQL As String = "SELECT DISTINCT contact.contact_id, contact.clc_flag_active, contact.clc_contact_name_display as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing," & _
                    " (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " & _
                    "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " & _
                    " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " & _
                    " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " & _
                    " FROM "


    ''' <summary>
    ''' Holds the count query and then the search query built in cmdFind_Click; being an instance
    ''' field, it starts empty on every request.
    ''' </summary>
    Dim ls_SQL As String = ""
    ''' <summary>
    ''' Holds the quick-find result table in cmdFind_Click, which also copies it into ViewState so
    ''' later sort and page events can rebind it without querying again.
    ''' </summary>
    Dim dt As DataTable = Nothing

    ''' <summary>
    ''' The session guard compares the stored session ID with the live one. On a mismatch it writes
    ''' the timeout markup and ends the response before any grid work runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' The page size is reset to 25 on every request; the pager arithmetic below and the
        ' total-records script in fp_BindContactGrid both assume this value.
        hdnPageSize.Value = 25
        gf_SetUserPageView(Me, Security.SecModules.Contacts)
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
        Try
            ' Column 9 holds the per-row Add/Assign action and is shown only when the page is
            ' opened from another screen to pick a contact. When both query values are present,
            ' AddContact wins for the header and for HiddenAssign.
            If Request.QueryString("AssignContact") <> Nothing Or Request.QueryString("AddContact") <> Nothing Then
                gridContacts.Columns(9).Visible = True
            Else
                gridContacts.Columns(9).Visible = False
            End If

            If Request.QueryString("AddContact") <> Nothing Then
                gridContacts.Columns(9).HeaderText = "Add"
                HiddenAssign.Value = "Add"
            ElseIf Request.QueryString("AssignContact") <> Nothing Then
                gridContacts.Columns(9).HeaderText = "Assign"
                HiddenAssign.Value = "Assign"
            End If

            ' Response.End here raises ThreadAbortException inside the Try; the Catch below
            ' filters that type out, so the user sees no load-failure alert.
            If Session("ID") <> Session.SessionID Then
                Me.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If
            ' First load only: the security flags stored here are indexed by
            ' gridContacts_ItemDataBound, and the saved sort order must be restored before the
            ' first bind so ViewState OrderBy is set when the SQL is built.
            If Not Me.Page.IsPostBack Then
                Session("SecContact") = gf_getSecurity(Security.SecModules.Contacts)
                fp_getGridSortOrder()
                ' List=MyList or List=FindAll picks the list directly; any other List value leaves
                ' the grid unbound.
                If Request.QueryString("List") IsNot Nothing Then
                    If Request.QueryString("List") = "MyList" Then
                        ViewState("ListType") = "MyList"
                        fp_BindContactGrid(False, "MyList")
                    ElseIf Request.QueryString("List") = "FindAll" Then
                        ViewState("ListType") = "All"
                        fp_BindContactGrid(False, "All")
                    End If
                Else
                    ' With no List parameter, the user's own list is tried first, and the page
                    ' falls back to all contacts when that list is empty. The late-bound ToTable
                    ' call expects the DataView that fp_BindContactGrid leaves as the data source
                    ' when a sort order is set.
                    fp_BindContactGrid(, "MyList")
                    ViewState("ListType") = "MyList"
                    If gridContacts.DataSource.ToTable().Rows().Count = 0 Then
                        fp_BindContactGrid(, "All")
                        ViewState("ListType") = "All"
                    End If
                End If
                gf_SaveUserPageView(Me, Security.SecModules.Contacts, "List", "")
            Else
                ' Client pager postbacks arrive through the standard event target and argument
                ' fields. For CreatePagination the argument is the last record offset of the
                ' requested page; with an argument of 50 and a page size of 25, the page number is
                ' 2 and startIndex is 25. "Create Page" makes OptimizedGridLoading fetch a new
                ' block from the database.
                If Not IsNothing(Request.Form(postEventSourceID)) AndAlso Request.Form(postEventSourceID).Trim() = "CreatePagination" Then
                    hdnPageNo.Value = Request.Form(postEventArgumentID) / hdnPageSize.Value
                    ViewState("startIndex") = (Request.Form(postEventArgumentID) - hdnPageSize.Value)
                    hdnSelectedPage.Value = ViewState("startIndex")
                    ViewState("CreateOrLoadPage") = "Create Page"
                    fp_BindContactGrid(, ViewState("ListType"))
                ElseIf Not IsNothing(Request.Form(postEventSourceID)) AndAlso Request.Form(postEventSourceID).Trim() = "LoadPages" Then
                    ViewState("startIndex") = Request.Form(postEventArgumentID)
                    hdnSelectedPage.Value = ViewState("startIndex")
                    ViewState("CreateOrLoadPage") = "Load Page"
                    fp_BindContactGrid(, ViewState("ListType"))
                End If
            End If
        Catch ex As Exception
            ' Response.End and Response.Redirect end the request by throwing ThreadAbortException,
            ' so that type is excluded from the user-facing alert.
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then Alert.Show("The contact list could not be loaded.")
        End Try
    End Sub

    ''' <summary>
    ''' Binds the grid in one of two ways. When pSearchDatatable is given, the grid is filled from
    ''' that table, sorted in memory, with no database call. Otherwise the SQL for the "All" or
    ''' "MyList" list is built, its unsorted form is saved for the total-records feature, and the
    ''' grid is loaded through OptimizedGridLoading or Search.gf_BindGrid. An unrecognised pListType
    ''' leaves the SQL empty.
    ''' </summary>
    Private Sub fp_BindContactGrid(Optional ByVal bForceBind As Boolean = False, Optional ByVal pListType As String = "", Optional ByVal pSearchDatatable As DataTable = Nothing)
        Dim ls_strSQL As String = ""

        If pSearchDatatable IsNot Nothing Then
            If pSearchDatatable IsNot Nothing Then
                Dim pdataview As DataView = New DataView(pSearchDatatable)
                If Not ViewState("OrderBy") Is Nothing Then
                    pdataview.Sort = CType(ViewState("OrderBy"), String)
                End If
                gridContacts.DataSource = pdataview
                gridContacts.DataBind()
            End If
        Else

            ' All contacts are returned. The left join to the current user's user_contact rows
            ' makes clc_flag_active 1 for contacts on that user's own list and 0 for the rest,
            ' replacing the stored flag in the grid.
            If pListType = "All" Then
                ls_strSQL = "SELECT DISTINCT contact.contact_id," +
                       "(CASE WHEN UC.user_id ='" + System.Web.HttpContext.Current.Session("gs_user_id") + "' THEN 1  ELSE 0 END) " +
                       "as clc_flag_active, contact.clc_contact_name_display as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing ," +
                       " (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " +
                       "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " +
                       " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " +
                       " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " +
                       " FROM " +
                       "contact  LEFT JOIN  user_contact UC  ON contact.contact_id = UC.contact_id " +
                       " AND uC.user_id='" + System.Web.HttpContext.Current.Session("gs_user_id") + "'"

            ElseIf pListType = "MyList" OrElse pListType = "" Then

                ' MyList, or a blank list type, inner-joins user_contact filtered to the current
                ' user, so every returned row passes the CASE test and clc_flag_active is always 1
                ' here.
                ls_strSQL = "SELECT DISTINCT contact.contact_id," +
                       "(CASE WHEN UC.user_id ='" + System.Web.HttpContext.Current.Session("gs_user_id") + "' THEN 1  ELSE 0 END) " +
                       "as clc_flag_active, contact.clc_contact_name_display as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing ," +
                       " (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " +
                       "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " +
                       " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " +
                       " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " +
                       " FROM " +
                       "user_contact UC INNER JOIN contact " +
                       "  ON contact.contact_id = UC.contact_id" +
                       " WHERE UC.user_id = '" + Session("gs_user_id") + "' AND UC.ol_client_id =1"

            End If

            ' The SQL is saved before the ORDER BY is appended, so the total-records query stays
            ' unsorted; the hidden field copy is URL-encoded before it reaches the page.
            hdnShowTotalRecordsSQL.Value = ls_strSQL
            Session("ShowTotalRecordsSQL") = ls_strSQL

            hdnShowTotalRecordsSQL.Value = HttpUtility.UrlEncode(hdnShowTotalRecordsSQL.Value)

            ' OptimizedGridLoading splits its query on the last "ORDER BY", so this clause must be
            ' present when that path runs. fp_getGridSortOrder sets OrderBy on first load for that
            ' reason.
            If Not ViewState("OrderBy") Is Nothing Then
                ls_strSQL = ls_strSQL + "  Order By " + ViewState("OrderBy")
            End If
            ' The full sorted SQL is kept for gridContacts_PageIndexChanged and for the
            ' zero-result branch of cmdFind_Click.
            ViewState("strSQL") = ls_strSQL
            'Code to implement Optimized Loading of current grid. 
            If Me.Page.Request.QueryString("requestFromSearch") Is Nothing Then
                ' The query is upper-cased because OptimizedGridLoading looks for "ORDER BY" in
                ' upper case. The startIndex argument is replaced inside that method by
                ' hdnSelectedPage.
                OptimizedGridLoading(gridContacts, hdnPageSize.Value, ls_strSQL.ToUpper, If(Not ViewState("startIndex") = Nothing, ViewState("startIndex"), 1), hdnSelectedPage, hdnTotalRecords, ViewState("CreateOrLoadPage"))

            Else
                ' When opened from the search screen, bForceBind passes the freshly built SQL with
                ' true. Otherwise false and an empty SQL are passed, and the hidden field then
                ' holds the bound row count instead of SQL.
                If bForceBind Then
                    Search.gf_BindGrid(Me, gridContacts, "contact", True, ls_strSQL, 26)
                Else
                    Search.gf_BindGrid(Me, gridContacts, "contact", False, String.Empty, 26)
                    hdnShowTotalRecordsSQL.Value = TryCast(gridContacts.DataSource, DataTable).Rows.Count
                    hdnShowTotalRecordsSQL.Value = HttpUtility.UrlEncode(hdnShowTotalRecordsSQL.Value)
                End If
            End If
            ViewState("sSQL") = ls_strSQL
            ' When a sort is set, the bound table is wrapped in a DataView sorted by ViewState
            ' sortBy plus OrderBy and rebound, so the grid shows the rows in that order.
            If Not ViewState("OrderBy") Is Nothing Then
                Dim dtSource As DataTable = TryCast(gridContacts.DataSource, DataTable)
                If dtSource IsNot Nothing Then
                    Dim pdataview As DataView = New DataView(dtSource)
                    pdataview.Sort = CType(ViewState("sortBy"), String) + " " + ViewState("OrderBy").ToString()
                    gridContacts.DataSource = pdataview
                    gridContacts.DataBind()
                End If
            End If
            ' A list bind ends any quick-find result, so later sort and page events rebind the
            ' list instead of the old search table.
            ViewState("SearchedDatatable") = Nothing
        End If
        ' The client script's 25 matches the page size fixed in Page_Load; it runs only when at
        ' least one row was bound.
        If gridContacts.Items.Count > 0 Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('gridContacts', 0, 25)", True)
        End If
    End Sub

    ''' <summary>
    ''' Each bind writes the contact_id values of the bound source into Session ContactListIDs as a
    ''' comma list. lnkPrintContactlist_Click uses that list to limit the printed report to the
    ''' contacts last shown.
    ''' </summary>
    Private Sub gridContacts_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridContacts.DataBinding
        TypeHelper.gf_SetSessionListID(gridContacts.DataSource, "contact_id", "ContactListIDs", ",")
    End Sub

    ''' <summary>
    ''' Cell 3 carries the contact id in every row handler. Contact.Delete returns an empty string
    ''' on success; only then are the contact's address and communications rows removed and the
    ''' current list rebound. Any other message is shown as a JavaScript-encoded alert.
    ''' </summary>
    Private Sub gridContacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContacts.DeleteCommand
        Dim contactId As String = e.Item.Cells(3).Text()
        Dim msg As String = Contact.Delete(Guid.Parse(contactId))
        If msg = "" Then
            Dim sqlQryAddress As String = "DELETE FROM address WHERE contact_id = '" & contactId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sqlQryAddress)

            Dim sqlQryComm As String = "DELETE FROM communications WHERE contact_id = '" & contactId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sqlQryComm)
            'Call function to reload data
            fp_BindContactGrid(True, ViewState("ListType"))
            gridContacts.CurrentPageIndex = gridContacts.CurrentPageIndex
        Else
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "alert", "<script language='javascript'>alert('" & HttpUtility.JavaScriptStringEncode(msg) & "');</script>")
        End If
    End Sub

    ''' <summary>
    ''' cmdAssign is routed by the query string of the calling screen, in this order: a calendar
    ''' event, a user's details, a log or document, and otherwise the project in session. Each route
    ''' ends in a redirect or a client-side window open.
    ''' </summary>
    Private Sub gridContacts_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContacts.ItemCommand
        If e.CommandName = "cmdAssign" Then

            'Checks if the Call Generator is Calendar/Project Tab
            If Me.Page.Request.QueryString("pEventID") IsNot Nothing Then

                Dim CurrentContact As New clsEvent_Attendees
                CurrentContact.Event_id_Attendee = Request.QueryString("pEventID")
                CurrentContact.description_Attendee = ""
                CurrentContact.contact_id_Attendee = e.Item.Cells(3).Text()

                Dim currentAttendee = CurrentContact
                ' When the contact is linked to an application user, the attendee is stored as
                ' that user instead, and the contact id is cleared.
                If currentAttendee.contact_id_Attendee <> Nothing Then     ''If a contact id is not nothing
                    Dim strQuery As String = GetUserIDForAContact(currentAttendee.contact_id_Attendee)
                    If Not String.IsNullOrEmpty(strQuery) Then ''Check if the contact have a user assigned to him
                        'Assigning UserID and Setting ContactID to Nothing
                        currentAttendee.contact_id_Attendee = Nothing
                        currentAttendee.user_id_Attendee = strQuery
                    End If
                End If
                currentAttendee.clc_user_name_Attendee = CType(e.Item.FindControl("lblName"), Label).ToolTip

                ' A false result means the attendee was not inserted, which the message reports as
                ' an existing attendee. On success the user is returned to the event's detail
                ' view.
                If Not CurrentContact.Insert_AssignProjectContactstoAsAttendee("") Then
                    Alert.Show("This contact has already been added to this event.")
                    Exit Sub
                Else
                    Response.Redirect("../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & Request.QueryString("pEventID") & "&Page=Calendar")
                End If

                Exit Sub
            End If
            ' AssignContactToUser redirects, and Response.Redirect ends the request, so the log
            ' and project branches below do not run for this caller.
            If Request.QueryString("_setTab") = "UserDetails" Then
                AssignContactToUser("../Preference/Preference.aspx?Page=Preference", Request.QueryString("UserId"), e.Item.Cells(3).Text)
            End If
            If Request.QueryString("LogID") <> Nothing Then
                AssignContactToLogs(e.Item.Cells(3).Text, Request.QueryString("LogID"), Request.QueryString("PName"))
            Else
                ' pidOnDemand is the fallback project id when no project is in session; Guid.Parse
                ' needs one of them to hold a GUID.
                If Session("pid") Is Nothing Then
                    Session("pid") = Session("pidOnDemand")
                End If
                Add_Project_Contacts(Guid.Parse(Session("pid")), Guid.Parse(e.Item.Cells(3).Text), CType(e.Item.FindControl("lblName"), Label).Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' PName is the file name of the calling page and selects which link table receives the
    ''' contact. Each link table is first checked for an existing (log, contact) pair with
    ''' ol_client_id 1, and a row is inserted only when the count is 0, so assigning twice adds
    ''' nothing. The page then opens the caller's detail view in a 1120 by 702 window. A LogID that
    ''' is not a GUID fails in Guid.Parse and ends in the alert.
    ''' </summary>
    Private Sub AssignContactToLogs(ByVal ContactId As String, ByVal LogID As String, ByVal PName As String)

        Try
            Dim strText As String = ""
            ' Single quotes are doubled for the SQL literal only; the original LogID is still used
            ' for Guid.Parse and for the return URL.
            Dim sqlLogID As String = Replace(LogID, "'", "''")
            If PName.Trim = "ProjectNotesDetailView.aspx" Then 'Assign Contact To Log
                If CInt(gf_ExecuteQueryScalar("SELECT 	COUNT(n.note_id) FROM  note_contact n WHERE n.ol_client_id = 1 AND n.note_id = '" & sqlLogID & "' AND n.contact_id = '" & ContactId & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                    Dim note_contact As New note_contact
                    note_contact.note_contact_id = Guid.NewGuid
                    note_contact.contact_id = Guid.Parse(ContactId)
                    note_contact.ol_client_id = 1
                    note_contact.note_id = Guid.Parse(LogID)
                    note_contact.Insert_note_contact()
                End If
                strText = " ../Project/ProjectNotesDetailView.aspx?noteID=" & LogID & ""

            ElseIf PName.Trim = "ProjectSubmittalDetailView.aspx" Then
                If CInt(gf_ExecuteQueryScalar("SELECT 	COUNT(S.submittal_id) FROM  submittal_contact S WHERE S.ol_client_id = 1 AND s.submittal_id = '" & sqlLogID & "' AND S.contact_id = '" & ContactId & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                    Dim submittal_contact As New submittal_contact
                    submittal_contact.submittal_contact_id = Guid.NewGuid
                    submittal_contact.contact_id = Guid.Parse(ContactId)
                    submittal_contact.ol_client_id = 1
                    submittal_contact.submittal_id = Guid.Parse(LogID)
                    submittal_contact.Insert_submittal_contact()
                End If
                strText = " ../Project/ProjectSubmittalDetailView.aspx?submittalID=" & LogID & ""

            ElseIf PName.Trim = "ProjectDrawingDetailView.aspx" Then
                If CInt(gf_ExecuteQueryScalar("SELECT 	COUNT(d.drawing_id) FROM  drawing_contact d WHERE d.ol_client_id = 1 AND d.drawing_id = '" & sqlLogID & "' AND d.contact_id = '" & ContactId & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                    Dim drawing_contact As New drawing_contact
                    drawing_contact.drawing_contact_id = Guid.NewGuid
                    drawing_contact.contact_id = Guid.Parse(ContactId)
                    drawing_contact.ol_client_id = 1
                    drawing_contact.drawing_id = Guid.Parse(LogID)
                    drawing_contact.Insert_drawing_contact()
                End If
                strText = " ../Project/ProjectDrawingDetailView.aspx?drawingID=" & LogID & ""


            ElseIf PName.Trim = "ProjectRFIDetailView.aspx" Then
                If CInt(gf_ExecuteQueryScalar("SELECT 	COUNT(r.rfi_id) FROM  rfi_contact r WHERE r.ol_client_id = 1 AND r.rfi_id = '" & sqlLogID & "' AND r.contact_id = '" & ContactId & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                    Dim rfi_contact As New rfi_contact
                    rfi_contact.rfi_contact_id = Guid.NewGuid
                    rfi_contact.contact_id = Guid.Parse(ContactId)
                    rfi_contact.ol_client_id = 1
                    rfi_contact.rfi_id = Guid.Parse(LogID)
                    rfi_contact.Insert_rfi_contact()
                End If
                strText = " ../Project/ProjectRFIDetailView.aspx?RFI_ID=" & LogID & ""

            ElseIf PName.Trim = "Document.aspx" Or PName.Trim = "ProjectDocumentInfoView.aspx" Then


                ' Documents.aspx receives the chosen contact through Session ContactId instead of
                ' a link row, and the return URL carries the LogPage and FromSearch values the
                ' caller passed in.
                If PName.Trim = "Document.aspx" Then
                    Session("ContactId") = ContactId
                    strText = " ../DocumentManagement/Documents.aspx?Page=" & Request.QueryString("LogPage") & "&docId=" & "" & "&FromSearch=" & Request.QueryString("FromSearch")
                Else
                    If CInt(gf_ExecuteQueryScalar("SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & sqlLogID & "' AND dc.contact_id = '" & ContactId & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                        Dim document_contact As New document_contact
                        document_contact.document_contact_id = Guid.NewGuid
                        document_contact.contact_id = Guid.Parse(ContactId)
                        document_contact.ol_client_id = 1
                        document_contact.document_id = Guid.Parse(LogID)
                        document_contact.Insert_document_contact()
                    End If
                    strText = " ../Project/ProjectDocumentInfoView.aspx?docId=" & LogID & ""

                End If
            ElseIf PName.Trim = "EmailInfo.aspx" Then
                ' Email items get both the session hand-off and a document_contact link, because
                ' the LogID here names the email's document row.
                Session("ContactId") = ContactId
                If CInt(gf_ExecuteQueryScalar("SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & sqlLogID & "' AND dc.contact_id = '" & ContactId & "'", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                    Dim document_contact As New document_contact
                    document_contact.document_contact_id = Guid.NewGuid
                    document_contact.contact_id = Guid.Parse(ContactId)
                    document_contact.ol_client_id = 1
                    document_contact.document_id = Guid.Parse(LogID)
                    document_contact.Insert_document_contact()
                End If
                strText = " ../DocumentManagement/EmailInfo.aspx?id=" & LogID & ""
            End If
            ' Backslashes are turned into forward slashes before JavaScript encoding. When PName
            ' matches no branch, strText stays empty and an empty URL is passed to
            ' _openAssignedWindows.
            ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "_go", _
              "_openAssignedWindows('" & HttpUtility.JavaScriptStringEncode(strText.Replace("\", "/")) & "',1120,702)", True)
        Catch ex As Exception
            Alert.Show("The contact could not be assigned.")
        End Try
    End Sub
    ''' <summary>
    ''' The order of the three updates matters. First every contact currently pointing at this user
    ''' is unlinked. Then the user is pointed at the new contact, and then the new contact is
    ''' pointed back at the user. Running the clearing step last would unlink the new contact again.
    ''' </summary>
    Private Sub AssignContactToUser(ByVal url As String, ByVal UserId As String, ByVal contactid As String)
        Dim strSQL As String
        Dim sqlUserId As String = Replace(UserId, "'", "''")
        strSQL = "Update contact set user_id = NULL where user_id='" & sqlUserId & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "Update user_table set contact_id='" & contactid & "' where user_id='" & sqlUserId & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
        strSQL = "UPDATE contact SET user_id='" & sqlUserId & "' WHERE contact_id ='" & contactid & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
        Response.Redirect(url)

    End Sub

    ''' <summary>
    ''' Header cells get "Sort by" tooltips. Data cells get their full text as a tooltip before the
    ''' long columns are cut, so the tooltip keeps the untrimmed value.
    ''' </summary>
    Private Sub gridContacts_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridContacts.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            For i As Integer = 0 To gridContacts.Columns.Count - 1 'Set the tooltip of every column which has header
                If Not gridContacts.Columns(i).HeaderText Is Nothing Then
                    If gridContacts.Columns(i).HeaderText.Trim <> "" Then
                        Dim sMsg As String
                        sMsg = "Sort by " + gridContacts.Columns(i).HeaderText
                        e.Item.Cells(i).ToolTip = sMsg
                    End If
                End If
            Next

        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Empty cells render as "&nbsp;", so those and blank cells get no tooltip.
            For i As Integer = 0 To gridContacts.Columns.Count - 1 'Set the tooltip to contents of every column if contents is not null.
                If e.Item.Cells(i).Text IsNot Nothing Then
                    If e.Item.Cells(i).Text.Trim <> "" AndAlso e.Item.Cells(i).Text <> "&nbsp;" Then
                        e.Item.Cells(i).ToolTip = e.Item.Cells(i).Text
                    End If
                End If
            Next
            ' Cut lengths differ by column. Column 4 over 25 characters keeps 23 plus "..", for 25
            ' in total; column 5 keeps 25 plus "..", for 27; columns 6 and 7 over 20 keep 19 plus
            ' "..", for 21. A 30-character value in column 4 therefore shows 23 characters and
            ' "..".
            If e.Item.Cells(4).Text.Length > 25 Then
                e.Item.Cells(4).Text = e.Item.Cells(4).Text.Substring(0, 23) + ".."
            End If
            If e.Item.Cells(5).Text.Length > 25 Then
                e.Item.Cells(5).Text = e.Item.Cells(5).Text.Substring(0, 25) + ".."
            End If
            If e.Item.Cells(6).Text.Length > 20 Then
                e.Item.Cells(6).Text = e.Item.Cells(6).Text.Substring(0, 19) + ".."
            End If
            If e.Item.Cells(7).Text.Length > 20 Then
                e.Item.Cells(7).Text = e.Item.Cells(7).Text.Substring(0, 19) + ".."
            End If

        End If

        ' The edit, delete and status controls exist only in data rows, so header and footer rows
        ' stop here.
        If e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header Then
            Exit Sub
        End If

        ' Edit navigates client-side with the contact id and the row's current active checkbox
        ' state, without a postback.
        CType(e.Item.FindControl("cmd_editContact"), ImageButton).Attributes.Add("onclick", "window.location='../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Item.Cells(3).Text() & "&ContactStatus=" & CType(e.Item.FindControl("chkStatus"), CheckBox).Checked() & "';")
        ' SecContact index 2 governs deleting contacts whose stored user id equals the current
        ' user, and index 3 governs all others. When allowed, the button shows a confirm dialog
        ' before posting back. Otherwise it shows the security message and returns false, which
        ' cancels the postback.
        If (Session("SecContact")(2).ToString() = "1" And (Session("gs_user_id")) = CType(e.Item.FindControl("hdnContactuserid"), HiddenField).Value) _
         Or (Session("SecContact")(3).ToString() = "1" And Not (Session("gs_user_id")) = CType(e.Item.FindControl("hdnContactuserid"), HiddenField).Value) Then
            CType(e.Item.FindControl("cmd_deleteContact"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current Contact record?');")
        Else
            CType(e.Item.FindControl("cmd_deleteContact"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Contact');return false;")
        End If
        ' hiddenContactId is overwritten for every row, so it ends holding the last row's id. Each
        ' row's onclick embeds its own id as a literal, so the click does not depend on the
        ' field's final value.
        If Not e.Item.FindControl("chkStatus") Is Nothing Then
            hiddenContactId.Value = e.Item.Cells(3).Text()
            CType(e.Item.FindControl("chkStatus"), CheckBox).Attributes.Add("onclick", "javascript: ContactActiveInactive('" + CType(e.Item.FindControl("chkStatus"), CheckBox).ClientID + "','" + hiddenContactId.Value + "');")
        End If

    End Sub
    ''' <summary>
    ''' Sets the new page index and rebinds the quick-find table when a search is active, or the
    ''' current list otherwise.
    ''' </summary>
    Private Sub gridContacts_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridContacts.PageIndexChanged
        gridContacts.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), CStr(ViewState("strSQL")), CShort(e.NewPageIndex), 4, Session("MaximumRecords"), True)
        gridContacts.CurrentPageIndex = e.NewPageIndex
        If ViewState("SearchedDatatable") IsNot Nothing Then
            fp_BindContactGrid(, , ViewState("SearchedDatatable"))
        Else
            fp_BindContactGrid(, ViewState("ListType"))
        End If
    End Sub

    Private Sub lnknew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnknew.Click
        Response.Redirect("ContactEdit.aspx?Page=Contact")
    End Sub

    Private Sub lnkfind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkfind.Click
        Response.Redirect("../Search/ContactSearch.aspx?Page=Contact")
    End Sub

    Private Sub lnkrefind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkrefind.Click
        ' Refined=true sends the user back to the contact search screen to refine the previous
        ' search.
        Response.Redirect("../Search/ContactSearch.aspx?Page=Contact&Refined=true")
    End Sub
    ''' <summary>
    ''' Quick find across contact, address and primary communication columns. The count query
    ''' decides between two branches: no hits rebinds the saved list SQL, and hits run the filtered
    ''' query and keep the result in ViewState for later paging and sorting.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' ContactOrderBY defaults to contact_name when no sortBy value is held in ViewState.
        If ViewState("sortBy") Is Nothing Then 'sorting assignment
            ViewState("ContactSortField") = "contact_name"
            ViewState("ContactOrderBY") = "ORDER BY contact_name"
        Else
            ViewState("ContactSortField") = ViewState("sortBy")
            ViewState("ContactOrderBY") = "ORDER BY " & ViewState("sortBy")
        End If
        '/end sorting assignment
        'text replace assignment
        txtFinder.Text = txtFinder.Text.Replace("'", "''")
        ' A lone "[" would start a LIKE character set, so it is cleared and treated as an empty
        ' search.
        If txtFinder.Text.Trim = "[" Or txtFinder.Text.Trim = "'" Then
            txtFinder.Text = ""
        End If
        If txtFinder.Text <> "" Then
            ' Each term is matched as a Unicode contains pattern (N'%term%') against every listed
            ' column, joined with OR. The aliases c, a and Co must exist in both queries that
            ' embed this clause.
            ViewState("fs_ContactWhere") = " WHERE contact_name Like N'%" & txtFinder.Text.Trim & "%' OR c.Company_name Like N'%" & txtFinder.Text.Trim & "%' OR job_title  Like N'%" & txtFinder.Text.Trim & "%' OR contact_type  Like N'%" & txtFinder.Text.Trim & "%' OR "
            ViewState("fs_ContactWhere") += " a.Company_name  Like N'%" & txtFinder.Text.Trim & "%' OR address1  Like N'%" & txtFinder.Text.Trim & "%' OR address2  Like N'%" & txtFinder.Text.Trim & "%' OR state  Like N'%" & txtFinder.Text.Trim & "%' OR city  Like N'%" & txtFinder.Text.Trim & "%' OR country  Like N'%" & txtFinder.Text.Trim & "%' OR zip   Like N'%" & txtFinder.Text.Trim & "%' OR Co.Description Like N'%" & txtFinder.Text.Trim & "%' "
        Else
            ViewState("fs_ContactWhere") = ""
        End If
        '/end text replace assignment
        'count total records
        If txtFinder.Text <> "" Then
            ' Grouping by contact_id counts each contact once even when several addresses or
            ' communications match. An empty term uses WHERE 1=2, which always counts 0 and so
            ' takes the zero-result branch.
            ls_SQL = "SELECT Count(*) FROM (SELECT c.contact_id FROM contact c LEFT JOIN  address a ON a.contact_id=c.contact_id LEFT JOIN Communications co ON a.address_id=co.address_id " & ViewState("fs_ContactWhere") & " Group By c.Contact_id) cCount"
        Else
            ls_SQL = "SELECT Count(contact_id) FROM contact  WHERE 1=2;"
        End If
        Dim Comm As New SqlClient.SqlCommand(ls_SQL, HttpContext.Current.Session("cnGlobal"))
        Dim iTotalRecords As Integer
        Try
            ' Val of the scalar concatenated with "" turns a null result into 0.
            iTotalRecords = Val(Comm.ExecuteScalar() & "")

            'If no records
            If iTotalRecords = 0 Then
                Comm.Dispose()
                Page.ClientScript.RegisterClientScriptBlock(GetType(ContactList), "Alert Message", "<script language=Javascript>" & _
                                 " alert('Your search did not return any data. Please enter correct search value. To display data " & _
                                     "without any search criterion, leave the search box blank and click on Find.'); " & _
                                     "</script>")

                ' strSQL already ends with an ORDER BY when OrderBy is set, so ContactOrderBY is
                ' added only when it is not. For example, with OrderBy unset the query becomes
                ' strSQL + " ORDER BY contact_name;".
                ViewState("fs_ContactsSQL") = ViewState("strSQL") & If(ViewState("OrderBy") Is Nothing, " " & ViewState("ContactOrderBY"), "") & ";" 'assign SQL
                gridContacts.CurrentPageIndex = 0
                dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), CStr(ViewState("fs_ContactsSQL")))
                gridContacts.DataSource = dt
                gridContacts.DataBind()
                gridContacts.SelectedIndex = -1
                txtFinder.Text = ""

            Else
                'set paginations
                gridContacts.VirtualItemCount = iTotalRecords 'find virtual item count
                'assign SQL
                ls_SQL = gs_SQL & " Contact INNER JOIN (SELECT DISTINCT c.contact_id FROM Contact c LEFT JOIN address a on c.Contact_id=a.Contact_id LEFT JOIN  "
                ' Unlike the count query, the search join limits communications to sort_order 1
                ' before the WHERE filter is applied; cfilter supplies the distinct matching
                ' contact ids.
                ls_SQL += " (Select *  FROM Communications WHERE Sort_order=1) co ON co.address_id=a.address_id " & ViewState("fs_ContactWhere") & ") cfilter ON  cfilter.Contact_id=Contact.Contact_id "
                ViewState("fs_ContactsSQL") = ls_SQL & ViewState("ContactOrderBY") & ";" 'assign SQL
                gridContacts.CurrentPageIndex = 0
                dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), CStr(ViewState("fs_ContactsSQL")))
                gridContacts.DataSource = dt
                ' Storing the table in ViewState is what later sort and page events test to rebind
                ' search results in memory through fp_BindContactGrid.
                ViewState("SearchedDatatable") = dt
                gridContacts.DataBind() 'bind to grid
                ViewState("sSQL") = ls_SQL
                If CShort(dt.Rows.Count) = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ContactList), "Alert Message", "<script language=Javascript>" & _
                                     " alert('Your search did not return any data. Please enter correct search value. To display data " & _
                                         "without any search criterion, leave the search box blank and click on Find.'); " & _
                                         "</script>")
                End If
                gridContacts.SelectedIndex = -1
                Comm.Dispose()
                Comm = Nothing
                ' Quotes are restored after the SQL is built, so the box shows the text the user
                ' typed.
                txtFinder.Text = txtFinder.Text.Replace("''", "'")
            End If
        Catch ex As Exception
            txtFinder.Text = txtFinder.Text.Replace("''", "'")
            Alert.Show("The search could not be completed.")
        End Try


    End Sub

    ''' <summary>
    ''' Resetting the paging state first makes the next bind fetch a fresh block starting at the
    ''' first row, not a slice of the previous list's cache.
    ''' </summary>
    Protected Sub lnkcmd_mylist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkcmd_mylist.Click
        ResetOptimizedGridLoading()
        ViewState("vs_flagactive") = 1
        ViewState("ListType") = "MyList"
        fp_BindContactGrid(True, ViewState("ListType"))

    End Sub


    ''' <summary>
    ''' Same as the My List link, but it switches to all contacts and records 0 in vs_flagactive.
    ''' </summary>
    Protected Sub lnkfindall_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkfindall.Click
        ViewState("vs_flagactive") = 0
        ViewState("ListType") = "All"
        ResetOptimizedGridLoading()
        fp_BindContactGrid(True, ViewState("ListType"))

    End Sub
    Private Function setgridrowscolors()
        Dim i As Integer
        For i = 0 To gridContacts.Items.Count - 1 Step 1
            If gf_ExecuteQueryScalar("SELECT COUNT(I.contact_id) FROM invoice I LEFT JOIN transaction_table T ON I.contact_id=T.contact_id WHERE I.contact_id='" & ViewState("ContactId") & "'", HttpContext.Current.Session("cnGlobal")) & "" <> "" Then
                gridContacts.ItemStyle.BackColor = System.Drawing.Color.Red
            End If

        Next
    End Function

    ''' <summary>
    ''' Adds a contact to a project or makes it the project's main contact, depending on whether the
    ''' page was opened with AddContact or AssignContact. Both paths end in a redirect to the
    ''' project detail view. The billing check applies whenever AddContact is not "y".
    ''' </summary>
    Private Sub Add_Project_Contacts(ByVal prjid As Guid, ByVal contactid As Guid, ByVal contactname As String)
        Try
            Dim strSQL As String

            If Request.QueryString("AddContact") <> "y" Then
                ' At least one address with billing_flag 1 is required; an empty scalar is read as
                ' 0, which blocks the assignment.
                strSQL = "select count(billing_flag)as billing_flag  from address where contact_id='" & contactid.ToString() & "' and billing_flag=1;"
                strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                If strSQL = "" Then
                    strSQL = "0"
                End If
                If CInt(strSQL) < 1 Then
                    Alert.Show("Non billing contact cannot be assigned to a project")
                    Exit Sub
                End If
            End If

            ' The project's number and name are read only for the redirect URL; Rows(0) needs the
            ' project row to exist.
            strSQL = "SELECT project_number,project_name FROM project WHERE project_id='" & prjid.ToString() & "';"
            Dim dsProjectData As New DataTable
            dsProjectData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
            Dim strPrjId As String = prjid.ToString()
            Dim PName As String = dsProjectData.Rows(0)("project_name")
            Dim PNumber As String = dsProjectData.Rows(0)("project_number")

            Dim _setTab As String = Request.QueryString("_setTab")

            Dim projectContact As New project_contact

            projectContact.project_contact_id = Guid.NewGuid
            projectContact.contact_id = contactid
            projectContact.is_active = 1


            ' In AddContact mode an existing link jumps straight to the redirect. Otherwise the
            ' first contact linked to a project becomes its default, and sort_order continues
            ' after the current maximum; with a maximum of 3 the new row gets 4, and a project
            ' with no rows gets 1.
            If Request.QueryString("AddContact") <> Nothing Then
                strSQL = ""
                strSQL = "SELECT COUNT(contact_id) FROM project_contact WHERE contact_id='" & contactid.ToString() & "' AND project_id='" & prjid.ToString & "'"
                strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                If CInt(strSQL) > 0 Then
                    GoTo lbl_skip
                End If

                projectContact.ol_client_id = 1
                projectContact.project_id = prjid
                strSQL = "SELECT COUNT(contact_id) FROM project_contact WHERE project_id='" & prjid.ToString() & "'"
                strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                If strSQL = "" Then
                    strSQL = "0"
                End If
                If CInt(strSQL) = 0 Then
                    projectContact.is_default = 1
                Else
                    projectContact.is_default = 0
                End If
                Dim strMaxsort As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_contact WHERE ol_client_id = 1 AND project_id='" & prjid.ToString() & "';", HttpContext.Current.Session("cnGlobal"))
                If strMaxsort = "" Then
                    projectContact.sort_order = 1
                Else
                    projectContact.sort_order = CInt(strMaxsort) + 1

                End If
                projectContact.Insert_project_contact()

            End If


            'update contact_id in all tables

            If Request.QueryString("AssignContact") <> Nothing Then

                Dim objproject As New Project
                objproject.contact_id = contactid
                objproject.clc_contact_name = contactname
                objproject.Update_project(prjid, False)

                strSQL = "UPDATE invoice SET contact_id='" & contactid.ToString() & "' WHERE project_id='" & prjid.ToString() & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

                strSQL = "UPDATE transaction_items SET contact_id='" & contactid.ToString() & "' WHERE project_id='" & prjid.ToString() & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

                strSQL = "UPDATE transaction_table SET contact_id='" & contactid.ToString() & "',clc_contact_name='" & Replace(contactname, "'", "''") & "' WHERE project_id='" & prjid.ToString() & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

                strSQL = ""
                strSQL = "SELECT COUNT(contact_id) FROM project_contact WHERE contact_id='" & contactid.ToString() & "' AND project_id='" & prjid.ToString() & "'"
                strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                If CInt(strSQL) <= 0 Then
                    projectContact.is_default = 0
                    projectContact.ol_client_id = 1
                    projectContact.project_id = prjid
                    projectContact.sort_order = 1
                    projectContact.Insert_project_contact()
                End If


            End If
' Both modes, and the duplicate skip, arrive here. Project number and name are URL-encoded, and
' _setTab returns the user to the tab they came from.
lbl_skip:
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & strPrjId & "&pnum= " & HttpUtility.UrlEncode(PNumber) & "&pname=" & HttpUtility.UrlEncode(PName) & "&_setTab=" & _setTab + "&Page=Project")


        Catch ex As Exception
            ' Response.Redirect throws ThreadAbortException, which must not be reported as an
            ' assignment failure.
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then Alert.Show("The contact could not be assigned to the project.")
        End Try
    End Sub
    ''' <summary>
    ''' Header clicks toggle the sort. The ViewState last-field toggle sets OrderBy first, but the
    ''' header CSS class loop then overrides it for the clicked column: NoSort or ASC goes to DESC,
    ''' and DESC goes to ASC. For example, clicking a contact_name header styled gridHeaderSortDESC
    ''' yields "contact_name ASC". Other sortable columns are reset to NoSort, and column 0 is never
    ''' examined.
    ''' </summary>
    Private Sub gridContacts_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridContacts.SortCommand

        ' Resetting the paging state makes the new order take effect from the first row, with a
        ' fresh database block.
        ResetOptimizedGridLoading()

        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString() + " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC" 'Contains Last column sorted order
        End If
        Dim strSortSetting As String
        Dim strSettingKey As String
        For i = 1 To gridContacts.Columns.Count - 1
            If gridContacts.Columns(i).SortExpression <> "" Then
                If e.SortExpression = gridContacts.Columns(i).SortExpression Then
                    If gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        strSortSetting = i & "|gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        strSortSetting = i & "|gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        strSortSetting = i & "|gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression.ToString() + " ASC"
                    Else
                        gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridContacts.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' The setting is saved per user as "columnIndex|cssClass|orderBy", for example
        ' "2|gridHeaderSortDESC|contact_name DESC", which fp_getGridSortOrder splits back into its
        ' parts.
        strSettingKey = "ContactListSortOrder|" & Session("gs_user_Id").ToString
        gf_WriteSettings(String.Empty, strSettingKey, strSortSetting & "|" & ViewState("OrderBy"))

        ' Search results are re-sorted in memory; otherwise the current list is rebuilt with the
        ' new ORDER BY.
        If ViewState("SearchedDatatable") IsNot Nothing Then
            fp_BindContactGrid(, , ViewState("SearchedDatatable"))
        Else
            fp_BindContactGrid(, ViewState("ListType"))
        End If

    End Sub
    ''' <summary>
    ''' Restores the user's saved sort from the setting written by gridContacts_SortCommand. A
    ''' missing setting gives contact_name. A saved value such as "2|gridHeaderSortASC|contact_name
    ''' ASC" sets OrderBy to "contact_name ASC" and styles column 2's header. Any parse error is
    ''' swallowed, leaving OrderBy as it was.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim result As String
        Try
            Dim MODULEdEFAULT As String = ""
            'Fetch the value of GridSortOrder from the UserSettings Table based on the Key
            Dim KEYNAME As String = "ContactListSortOrder|" + Session("gs_user_Id")
            result = gf_GetSettings(MODULEdEFAULT, KEYNAME, "", "String")
            If result = "" Then
                ViewState("OrderBy") = "contact_name"
            Else
                ViewState("OrderBy") = result.Split("|")(2)
                Dim i As Integer = CInt(result.Split("|")(0))
                gridContacts.Columns(i).HeaderStyle.CssClass = result.Split("|")(1)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Both print links produce the same report, filtered to the contact ids that
    ''' gridContacts_DataBinding stored for the last bound grid. The report window opens only when
    ''' PrintReport returns no error and the rendered report is in session under
    ''' "ReportDocument_Contact List".
    ''' </summary>
    Private Sub lnkPrintContactlist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintContactlist.Click, lnkPrint.Click
        Dim _strError As String
        Try
            Dim strActionWhereClause As String
            Dim strReportName As String = "Contact List"
            strActionWhereClause = "CONID IN (" & Session("ContactListIDs") & ")"
            Dim sSessionName As String = "ReportDocument_" & strReportName
            Dim strError As String = report.PrintReport(strReportName, 0, _strError, Nothing, Nothing, Nothing, False, strActionWhereClause, "CONLAST")
            If strError = String.Empty AndAlso Not Session(sSessionName) Is Nothing Then
                ' The report centre shows it, as it does the other lists' prints.
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>" & _
                    "window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(sSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');" & _
                    "</script>")
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns the contact's user_id as a string. gridContacts_ItemCommand treats a null or empty
    ''' result as a contact with no linked user.
    ''' </summary>
    Private Function GetUserIDForAContact(ByVal contact_id As String) As String
        Dim ls_strSQL As String = "select user_id from contact where contact_id = '" + contact_id + "'"
        Return gf_ExecuteQueryScalar(ls_strSQL, HttpContext.Current.Session("cnGlobal"))
    End Function
    ''' <summary>
    ''' Loads records in blocks of pageSize times noOfPages rows (250 at the defaults of 25 and 10)
    ''' and serves single pages from the block cached in ViewState. The query must contain an
    ''' upper-case "ORDER BY", which is split off and passed separately. The startIndex argument is
    ''' replaced by hdnSelectedPage, or 1 when that is empty. HdnTotalRecords receives the row count
    ''' of the fetched block.
    ''' </summary>
    Private Sub OptimizedGridLoading(ByRef dataGrid As DataGrid, ByVal pageSize As Integer, ByVal query As String, ByVal startIndex As Integer, ByRef HdnSelectedPage As HiddenField, _
                                     ByRef HdnTotalRecords As HiddenField, ByVal createOrLoadPage As String, Optional noOfPages As Integer = 10)
        '*******************************************************************
        'To get total records
        Dim ls_OrderBy As String = query.Substring(query.LastIndexOf("ORDER BY")).Replace("ORDER BY", "")
        query = query.Substring(0, query.LastIndexOf("ORDER BY"))
        startIndex = If(String.IsNullOrEmpty(HdnSelectedPage.Value), 1, HdnSelectedPage.Value)

        ' A new block is fetched on "Create Page" or when no mode has been set yet; "Load Page"
        ' reuses the cached block.
        If createOrLoadPage = "Create Page" OrElse String.IsNullOrEmpty(createOrLoadPage) Then
            'To get paginated records (records to display)
            ViewState("GridPaginatedRecords") = gf_GetAllPaginatedRecords(HttpContext.Current.Session("cnGlobal"), _
                                                                                                    IIf(startIndex = 1, startIndex, startIndex + 1), _
                                                                                                    pageSize * noOfPages, ls_OrderBy, query)
            HdnTotalRecords.Value = CType(ViewState("GridPaginatedRecords"), DataTable).Rows.Count()
        End If
        ' The page is selected from the cached block by its rowNumber column. startIndex 1 gives
        ' rows 1 to 25, and startIndex 25 gives rows 26 to 50. After a reset, hdnSelectedPage is
        ' "0", which also gives rows 1 to 25.
        If CType(ViewState("GridPaginatedRecords"), DataTable).Rows.Count() > 0 Then
            dataGrid.DataSource = CType(ViewState("GridPaginatedRecords"), DataTable).Select("rowNumber >= " _
                                                                                   & Convert.ToString(IIf(startIndex = 1, startIndex, startIndex + 1)) _
                                                                                   & " And rowNumber <= " _
                                                                                   & Convert.ToString(IIf(startIndex = 1, pageSize, startIndex + pageSize))).CopyToDataTable()
        Else
            ' An empty block past the start resets the paging state and reloads with the original
            ' ORDER BY restored. The reset sets hdnSelectedPage to "0", so the repeated call
            ' starts at the first rows and cannot take this branch again.
            If startIndex > 1 Then
                ResetOptimizedGridLoading()
                query = query + " ORDER BY " + ls_OrderBy
                OptimizedGridLoading(gridContacts, hdnPageSize.Value, query.ToUpper, If(Not ViewState("startIndex") = Nothing, ViewState("startIndex"), 1), hdnSelectedPage, hdnTotalRecords, ViewState("CreateOrLoadPage"))
                Exit Sub
            Else
                ' An empty block at the start binds the empty table, so the grid shows no rows.
                dataGrid.DataSource = CType(ViewState("GridPaginatedRecords"), DataTable)
            End If
        End If
        dataGrid.DataBind()
    End Sub
    ''' <summary>
    ''' Sets the state so the next OptimizedGridLoading call fetches a new block starting at the
    ''' first row: "Create Page" mode, no start index, selected page "0" and no page number.
    ''' </summary>
    Private Sub ResetOptimizedGridLoading()
        ViewState("CreateOrLoadPage") = "Create Page"
        ViewState("startIndex") = Nothing
        hdnSelectedPage.Value = CType(0, String)
        hdnPageNo.Value = Nothing
    End Sub

End Class

Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.mdlData

''' <summary>
''' Code-behind for a contact's activity log page with four GridViews: notes, drawings, submittals
''' and RFIs. fp_fillgrid fills each grid from SQL it builds for that grid. Each grid is filtered by
''' drop-downs and date boxes and sorted by a ViewState expression that is saved per user. Row
''' buttons are gated by positional flags in Session("SecContact"). The page also adds notes linked
''' to Session("ContactId") and deletes records after a server-side ownership check.
''' </summary>
Public Class Contact_Log
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared SQL buffer for the filter-filling and autocomplete methods. fp_fillActiveProjects and
    ''' fp_fillgrid declare their own local ls_sql, which hides this field inside those methods.
    ''' </summary>
    Dim ls_sql As String = ""
    ''' <summary>
    ''' Runs on every request, before any control event handler, so the session check and the
    ''' date-box handling here come before every grid refresh below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored "ID" differs from the current SessionID is treated as expired.
        ' The timeout message is written and Response.End stops the request, so nothing after this
        ' block runs for it.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These two hidden fields are registered on every request, postbacks included, so client
        ' script can always read the product values.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
        ' InnerLink chooses which grid section the client shows first. An InnerLink value other
        ' than the four recognized ones leaves hdnShowSelectedDiv as it was.
        If Not Request.QueryString("InnerLink") Is Nothing And Request.QueryString("InnerLink") IsNot String.Empty Then

            If Request.QueryString("InnerLink").Trim() = "pnlNotes" Then

                hdnShowSelectedDiv.Value = "div_grid_notes"
            ElseIf Request.QueryString("InnerLink").Trim() = "pnlSubmitals" Then
                hdnShowSelectedDiv.Value = "div_grid_submittals"

            ElseIf Request.QueryString("InnerLink").Trim() = "pnlDrawing" Then
                hdnShowSelectedDiv.Value = "div_grid_drawings"

            ElseIf Request.QueryString("InnerLink").Trim() = "pnlRFI" Then
                hdnShowSelectedDiv.Value = "div_grid_RFI"
            End If
        End If
        'Set Date Formats
        AOCulture.gf_AddDateFormatInfo(Me)

        ' The same nine date text boxes go to gf_ApplyFormat in Page_PreRender. So every handler
        ' in between, including fp_fillgrid with its CDate calls, reads their text as left by this
        ' call.
        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, date_notes, datefrom_filter_drawing, datefrom_filter_RFI, datefrom_notesflter, dateFrom_filter_sub, dateto_filter_drawing, dateto_filter_RFI, dateto_filter_sub, dateTo_Notesfilter)

        ' First load only: permissions, defaults, filter lists and all four grids are built here.
        ' On postbacks the controls keep their state and only the targeted list or grid is
        ' refreshed.
        If Not Page.IsPostBack Then

            Session("NotesSec") = Security.gf_getSecurity(Security.SecModules.Notes)

            ' Later code reads this value by numeric position, for example index 7 for the
            ' create-note button and index 10 for whether others' notes are listed. The order of
            ' its entries is therefore relied on throughout the page.
            HttpContext.Current.Session("SecContact") = Security.gf_getSecurity(Security.SecModules.Contacts)
            ' The note date box defaults to the stored client date when there is one, otherwise to
            ' the server's current date.
            If Not Session("ClientDate") Is Nothing Then
                date_notes.Text = Session("ClientDate").Date()
            Else
                date_notes.Text = Today()
            End If

            ' The RFI filters must be bound before grid_RFI is filled. fp_fillgrid reads
            ' ddlRfiStatus.SelectedItem, which does not exist while the list is still empty.
            fp_FillRFIFilters()
            ' Each fp_getGridSortOrder call sets the ViewState sort key that the next fp_fillgrid
            ' appends as ORDER BY, so each pair must stay in this order.
            fp_getGridSortOrder(grid_notes, "ContactNotesSortOrder")
            fp_fillgrid(grid_notes)
            fp_getGridSortOrder(grid_Drawings, "ContactDrawingsSortOrder")
            fp_fillgrid(grid_Drawings)
            fp_getGridSortOrder(grid_Submittals, "ContactSubmittalsSortOrder")
            fp_fillgrid(grid_Submittals)
            fp_getGridSortOrder(grid_RFI, "ContactRFISortOrder")
            fp_fillgrid(grid_RFI)

            ' The notes, drawing and submittal filter lists are bound after their grids. On first
            ' load those three grids are therefore filled with nothing selected in their filters.
            fp_GetDatForAjaxSearch()
            fp_FillNotesFilters()
            fp_FillDrawingFilters()
            fp_FillSubmittalFilters()
            fp_fillActiveProjects()
            ' Records this user's view of the contact log page for the current contact.
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Log", Session("Contactid"))
        Else

            ' On postback the posted event target is read so that postbacks raised from client
            ' script with a bare name can be served. Each recognized name reloads one filter set
            ' or one grid.
            Dim controlName As String
            controlName = Page.Request.Params.Get(postEventSourceID) 'this gets the control name.
            ' "loadsubmfilters" and "loaddrawfilters" rebuild filter lists only. "Notes",
            ' "Submittal", "Drawing" and "RFI" re-query the matching grid with its current filters
            ' and sort.
            If controlName = "loadsubmfilters" Then
                fp_FillSubmittalFilters()
            End If
            If controlName = "loaddrawfilters" Then
                fp_FillDrawingFilters()
            End If
            If controlName = "Notes" Then
                fp_fillgrid(grid_notes)
            End If

            If controlName = "Submittal" Then

                fp_fillgrid(grid_Submittals)
            End If

            If controlName = "Drawing" Then
                fp_fillgrid(grid_Drawings)
            End If

            If controlName = "RFI" Then
                fp_fillgrid(grid_RFI)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Binds ddlAssignProject with the active projects linked to the current contact. With exactly
    ''' one project, hdn_project_Id gets its id. With several, hdn_project_Id is cleared. With none,
    ''' the list is not rebound and hdn_project_Id keeps its earlier value.
    ''' </summary>
    Private Sub fp_fillActiveProjects()
        Dim ls_sql As String = "SELECT p.project_name,p.project_id,p.project_number FROM project p INNER JOIN Project_contact pc on p.project_id=pc.project_id where p.status='Active' AND pc.contact_id='" & Session("ContactId") & "'"
        Dim dtProject As New DataTable()

        dtProject = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)

        ' Example: two linked active projects give three list entries (blank, then the two
        ' projects) and an empty hdn_project_Id.
        If dtProject IsNot Nothing AndAlso dtProject.Rows.Count > 0 Then
            If dtProject.Rows.Count = 1 Then
                hdn_project_Id.Value = dtProject.Rows(0)("project_id").ToString()
            Else
                hdn_project_Id.Value = ""
            End If

            ' The blank row goes in at index 0 so the first choice is empty. Column 0
            ' (project_name) gets "" and column 1 (project_id) gets Guid.Empty, following the
            ' SELECT's column order.
            Dim drNewRaw As DataRow
            drNewRaw = dtProject.NewRow()
            drNewRaw(0) = ""
            drNewRaw(1) = Guid.Empty
            dtProject.Rows.InsertAt(drNewRaw, 0)
            ddlAssignProject.DataSource = dtProject
            ddlAssignProject.DataTextField = "project_name"
            ddlAssignProject.DataValueField = "project_id"
            ddlAssignProject.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Caches three autocomplete lists in Session under the names that fp_AddAttributes passes to
    ''' the client GetItems calls. Each row is one ID column made of parts joined by " |. ".
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()

        ' Only active projects where the current user is an active member are listed. This list
        ' leads with project_number, the one below leads with project_name, and the project GUID
        ' is the second part in both.
        ls_sql = "SELECT p.project_number + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' +   p.project_number + ': ' + p.project_name as ID From Project "

        ls_sql &= " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString() & "' "
        ls_sql &= " AND pm.flag_active=1 ;"
        Session("Project_ajax_notes") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, 4, CInt(Session("MaximumRecords")), True)

        ls_sql = "SELECT p.project_name + ' |. ' + CAST(p.project_id AS VARCHAR(100)) + ' |. ' + p.project_number + ': ' + p.project_name as ID From Project "
        ls_sql &= " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString() & "' "
        ls_sql &= " AND pm.flag_active=1 ;"
        Session("Projectname_ajax_notes") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, 4, CInt(Session("MaximumRecords")), True)

        ' Note types come from one value list; each row is the description, then " |. ", then the
        ' value id.
        ls_sql = "SELECT description + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) as ID FROM value_lists_values  where vl_id = 7 order by ID;"
        Session("Type_ajax_notes") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, 4, CInt(Session("MaximumRecords")), True)

    End Sub

    ''' <summary>
    ''' Fills the three notes filter lists (creator, project, type) with only the values that occur
    ''' on notes linked to the current contact for this client. The guard passes whenever
    ''' Session("ContactId") is set: when it is Nothing, Nothing &amp; "" gives "" and the second
    ''' test fails too.
    ''' </summary>
    Private Sub fp_FillNotesFilters()
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_sql = "SELECT DISTINCT U.clc_user_name,N.created_by_id FROM 	note N 	INNER JOIN [user_table] U 	ON N.created_by_id = U.user_id 	INNER JOIN note_contact NC 	ON N.note_id = NC.note_id 	WHERE 	NC.contact_id = '" & Session("ContactId").ToString() & "'  AND N.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY U.clc_user_name ASC"
            dd_byfilter_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_byfilter_notes.DataValueField = "created_by_id"
            dd_byfilter_notes.DataTextField = "clc_user_name"
            dd_byfilter_notes.DataBind()
            ' A blank item is inserted at index 0 after binding as the "no filter" choice.
            ' fp_fillgrid skips any filter whose selection is empty.
            dd_byfilter_notes.Items.Insert("0", "")

            ' The INNER JOIN to project after the LEFT JOIN on note_project drops notes that have
            ' no project, so only projects actually used on this contact's notes appear.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name AS project,P.project_id FROM note N INNER JOIN note_contact NC	ON N.note_id = NC.note_id LEFT JOIN note_project NP	ON N.note_id = NP.note_id INNER JOIN project P  ON NP.project_id = P.project_id WHERE NC.contact_id = '" & Session("ContactId").ToString() & "' AND N.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY P.project_number + ': ' + P.project_name ASC "
            dd_projectfilter_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_projectfilter_notes.DataValueField = "project_id"
            dd_projectfilter_notes.DataTextField = "project"
            dd_projectfilter_notes.DataBind()
            dd_projectfilter_notes.Items.Insert("0", "")

            ' Types are the value-list entries referenced by pref_note_type_id, so a note type
            ' never used for this contact is not offered.
            ls_sql = "SELECT DISTINCT VLV.description, VLV.vl_values_id FROM note N INNER JOIN value_lists_values VLV ON N.pref_note_type_id = VLV.vl_values_id INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE 	NC.contact_id = '" & Session("ContactId").ToString() & "' AND 	N.ol_client_id = " & CInt(Session("gs_ol_client")) & " 	ORDER BY VLV.description ASC "
            dd_typefilter_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_typefilter_notes.DataValueField = "vl_values_id"
            dd_typefilter_notes.DataTextField = "description"
            dd_typefilter_notes.DataBind()
            dd_typefilter_notes.Items.Insert("0", "")

        End If

    End Sub

    ''' <summary>
    ''' Fills the submittal status, type and project lists from submittals linked to the contact for
    ''' this client, each headed by a blank "no filter" item. It runs on first load, after a
    ''' submittal delete, and on "loadsubmfilters" postbacks.
    ''' </summary>
    Private Sub fp_FillSubmittalFilters()
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_sql = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM submittal S LEFT JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id INNER JOIN value_lists_values VLV ON S.status_id = VLV.vl_values_id WHERE 	SC.contact_id = '" & Session("ContactId").ToString() & "'  AND S.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY VLV.description ASC	"
            dd_Status_filter_sub.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Status_filter_sub.DataValueField = "vl_values_id"
            dd_Status_filter_sub.DataTextField = "description"
            dd_Status_filter_sub.DataBind()
            dd_Status_filter_sub.Items.Insert("0", "")

            ' The value field here is S.submittal_type_id, equal to vl_values_id through the join,
            ' and fp_fillgrid compares it with S.submittal_type_id.
            ls_sql = "SELECT DISTINCT VLV.description,S.submittal_type_id FROM submittal S LEFT JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id INNER JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id WHERE SC.contact_id = '" & Session("ContactId").ToString() & "'  AND S.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY VLV.description ASC"
            dd_type_filter_sub.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_type_filter_sub.DataValueField = "submittal_type_id"
            dd_type_filter_sub.DataTextField = "description"
            dd_type_filter_sub.DataBind()
            dd_type_filter_sub.Items.Insert("0", "")

            ' Only submittals with a project link contribute, because the INNER JOIN to project
            ' needs SP.project_id.
            ls_sql = "SELECT 	DISTINCT P.project_number + ': ' + P.project_name AS project,SP.project_id FROM submittal S LEFT JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id INNER JOIN project P ON SP.project_id = P.project_id WHERE SC.contact_id = '" & Session("ContactId").ToString() & "'  AND S.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY P.project_number + ': ' + P.project_name ASC"

            dd_project_filter_sub.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_project_filter_sub.DataValueField = "project_id"
            dd_project_filter_sub.DataTextField = "project"
            dd_project_filter_sub.DataBind()
            dd_project_filter_sub.Items.Insert("0", "")

        End If
    End Sub

    ''' <summary>
    ''' Fills the drawing creator, project and status lists the same way as the submittal lists. It
    ''' runs on first load and on "loaddrawfilters" postbacks.
    ''' </summary>
    Private Sub fp_FillDrawingFilters()
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ' The creator query inner-joins drawing_project, so a drawing without a project link
            ' adds no name to this list.
            ls_sql = "SELECT 	DISTINCT U.clc_user_name ,D.created_by_id FROM drawing D  INNER JOIN [user_table] U ON D.created_by_id = U.user_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id WHERE DC.contact_id =  '" & Session("ContactId").ToString() & "'  AND D.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY u.clc_user_name ASC	"
            dd_by_filter_drawing.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_by_filter_drawing.DataValueField = "created_by_id"
            dd_by_filter_drawing.DataTextField = "clc_user_name"
            dd_by_filter_drawing.DataBind()
            dd_by_filter_drawing.Items.Insert("0", "")

            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name AS project,P.project_id FROM drawing D LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN project P ON DP.project_id = P.project_id	WHERE DC.contact_id = '" & Session("ContactId").ToString() & "' AND D.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY P.project_number + ': ' + P.project_name ASC"
            dd_project_filter_drawing.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_project_filter_drawing.DataValueField = "project_id"
            dd_project_filter_drawing.DataTextField = "project"
            dd_project_filter_drawing.DataBind()
            dd_project_filter_drawing.Items.Insert("0", "")

            ' The status list is built in pieces but is the same kind of DISTINCT description/id
            ' query, limited to this contact and client.
            ls_sql = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM drawing D LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id "
            ls_sql &= "INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN value_lists_values VLV ON D.status_id = VLV.vl_values_id "
            ls_sql &= "WHERE DC.contact_id = '" & Session("ContactId").ToString() & "' AND D.ol_client_id = " & CInt(Session("gs_ol_client")) & "	ORDER BY VLV.description ASC"
            dd_Status_filter_drawing.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Status_filter_drawing.DataValueField = "vl_values_id"
            dd_Status_filter_drawing.DataTextField = "description"
            dd_Status_filter_drawing.DataBind()
            dd_Status_filter_drawing.Items.Insert("0", "")
        End If
    End Sub

    ''' <summary>
    ''' Fills the RFI project list and the ddlRfiStatus status list. It runs before grid_RFI is
    ''' first filled and again after an RFI delete.
    ''' </summary>
    Private Sub fp_FillRFIFilters()
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project, P.project_id FROM 	rfi R LEFT JOIN rfi_project RP ON R.rfi_id = RP.rfi_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id INNER JOIN project P ON RP.project_id = P.project_id WHERE RC.contact_id = '" & Session("ContactId").ToString() & "'  AND R.ol_client_id = " & CInt(Session("gs_ol_client")) & " ORDER BY P.project_number + ': ' + P.project_name ASC"
            dd_project_filter_RFI.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_project_filter_RFI.DataValueField = "project_id"
            dd_project_filter_RFI.DataTextField = "project"
            dd_project_filter_RFI.DataBind()
            dd_project_filter_RFI.Items.Insert("0", "")

            Dim csFilterValue As String = ""
            Dim dtFlag As New DataTable()
            Dim drNewRaw As DataRow

            ' Inside the guard Session("ContactId") can still be an empty string. Then
            ' csFilterValue is "" and the status query matches rows whose contact link is NULL
            ' rather than a given contact.
            csFilterValue = Session("ContactId").ToString()

            ls_sql = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM rfi R INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id INNER JOIN value_lists_values VLV ON R.status_id = VLV.vl_values_id WHERE R.ol_client_id = " & CInt(Session("gs_ol_client")) & " "
            If csFilterValue <> "" Then
                ls_sql &= "AND RC.contact_id = '" & csFilterValue & "' "
            Else
                ls_sql &= "AND RC.contact_id is NULL "
            End If
            ls_sql &= "ORDER BY VLV.description ASC;"

            dtFlag = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

            ' A blank first row (text "", value Guid.Empty) is added to the table before binding.
            ' fp_fillgrid tests ddlRfiStatus.SelectedItem.Text, so choosing this entry means no
            ' status filter.
            drNewRaw = dtFlag.NewRow()
            drNewRaw(0) = ""
            drNewRaw(1) = Guid.Empty
            dtFlag.Rows.InsertAt(drNewRaw, 0)

            ddlRfiStatus.Items.Add("")
            ddlRfiStatus.DataSource = dtFlag
            ddlRfiStatus.DataTextField = "description"
            ddlRfiStatus.DataValueField = "vl_values_id"
            ddlRfiStatus.DataBind()
            dtFlag.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Wires client behavior onto the note entry boxes and copies create permissions into hidden
    ''' fields. It is called from Page_PreRender, so it runs on first load and on every postback
    ''' after the handlers.
    ''' </summary>
    Private Sub fp_AddAttributes()

        txt_description_notes.Attributes.Add("autocomplete", "off")
        ' Each autocomplete box clears itself when its text contains '[' and then calls GetItems
        ' with the Session name of a list cached by fp_GetDatForAjaxSearch. That name and the
        ' Session key must stay identical.
        txt_type_notes.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Type_ajax_notes',false)")
        txt_type_notes.Attributes.Add("autocomplete", "off")
        txt_type_notes.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Type_ajax_notes',false);")

        txt_project_notes.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax_notes',false)")
        txt_project_notes.Attributes.Add("autocomplete", "off")
        txt_project_notes.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax_notes',false)")

        txt_Proj_Name_notes.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax_notes',false)")
        txt_Proj_Name_notes.Attributes.Add("autocomplete", "off")
        txt_Proj_Name_notes.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax_notes',false)")

        ' Each entry box also calls changeColor on click and gets a tooltip naming its field.
        txt_type_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_type_notes.ToolTip = "Type"
        txt_project_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_project_notes.ToolTip = "Project No"
        txt_Proj_Name_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_Proj_Name_notes.ToolTip = "Project Name"
        txt_description_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_description_notes.ToolTip = "(Enter Description Here)"

        ' Flag 7 controls note creation. When it is not "1", bt_add's click shows a message and
        ' returns false, so that button posts nothing back to bt_add_Click.
        If Session("SecContact")(7).ToString() <> "1" Then
            bt_add.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Create','Notes');return false;")
        End If


        ' Flags 7, 13, 19 and 25 are copied into hidden fields for client script. Only the exact
        ' string "1" yields True; anything else, "0" included, gives False.
        If Session("SecContact")(7).ToString() = "1" Then
            hdnCanCreateNotes.Value = True
        Else
            hdnCanCreateNotes.Value = False
        End If

        If Session("SecContact")(13).ToString() = "1" Then
            hdnCanCreateDra.Value = True
        Else
            hdnCanCreateDra.Value = False
        End If

        If Session("SecContact")(19).ToString() = "1" Then
            hdnCanCreateSub.Value = True
        Else
            hdnCanCreateSub.Value = False
        End If

        If Session("SecContact")(25).ToString() = "1" Then
            hdnCanCreateRFi.Value = True
        Else
            hdnCanCreateRFi.Value = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the canonical text of value when it parses as a GUID, otherwise the text of
    ''' Guid.Empty. Every filter value that fp_fillgrid concatenates into SQL therefore has GUID
    ''' form. Example: "abc" gives Guid.Empty's text.
    ''' </summary>
    Private Function fp_GuidText(ByVal value As String) As String
        Dim lg_value As Guid
        If Not Guid.TryParse(value, lg_value) Then
            lg_value = Guid.Empty
        End If
        Return lg_value.ToString()
    End Function

    ''' <summary>
    ''' Decides whether the current user may delete one record. It reads the record's created_by_id,
    ''' then checks Session("SecContact") at li_own when the user is the owner, or at li_own + 1
    ''' otherwise; any value other than "0" allows the delete.
    ''' </summary>
    Private Function fp_CanDelete(ByVal ls_table As String, ByVal ls_key As String, ByVal lg_id As Guid, ByVal li_own As Integer) As Boolean
        ' Appending "" turns a Nothing result into an empty string. A missing record thus has no
        ' owner and is judged by the others' flag at li_own + 1.
        Dim ls_owner As String = gf_ExecuteQueryScalar("SELECT created_by_id FROM " & ls_table & " WHERE " & ls_key & " = '" & lg_id.ToString() & "'", CType(Session("cnGlobal"), SqlConnection)) & ""
        ' Example for notes with li_own 8: on the user's own note flag 8 decides; on someone
        ' else's note flag 9 decides. Ignoring case lets upper- and lower-case GUID text compare
        ' equal.
        If String.Equals(ls_owner, Session("gs_user_id").ToString(), StringComparison.OrdinalIgnoreCase) Then
            Return Session("SecContact")(li_own).ToString() <> "0"
        End If
        Return Session("SecContact")(li_own + 1).ToString() <> "0"
    End Function

    ''' <summary>
    ''' Builds and runs the query for one grid chosen by its ID, then binds the result. The query
    ''' adds that grid's filters, a restriction to the user's own records when the view-others flag
    ''' is not "1", and the ViewState ORDER BY. Every case needs Session("ContactId"); any other
    ''' grid ID does nothing.
    ''' </summary>
    Private Sub fp_fillgrid(ByVal grid As GridView)

        Dim ls_sql As String = ""
        Select Case grid.ID
            Case "grid_notes"
                If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then

                    ' Notes are selected through note_contact for the contact. LEFT JOINs to
                    ' note_project and project keep notes that have no project, with null project
                    ' columns.
                    ls_sql = "SELECT 	N.note_id,NP.project_id, N.create_date, N.created_by_id as created_by, "
                    ls_sql &= "CONVERT(VARCHAR(8),N.create_date,108) as create_time,"
                    ls_sql &= "U.clc_user_name,N.pref_note_type_id as note_type,N.clc_note_type,P.project_number,P.project_name,cast(N.note_comment as nvarchar(max)) as note_description, "
                    ls_sql &= "NP.note_project_id, NC.note_contact_id "
                    ls_sql &= "FROM note N LEFT JOIN note_project NP "
                    ls_sql &= "ON N.note_id = NP.note_id "
                    ls_sql &= " LEFT JOIN project P"
                    ls_sql &= " ON NP.project_id = P.project_id "
                    ls_sql &= "INNER JOIN note_contact NC ON N.note_id = NC.note_id "
                    ls_sql &= "INNER JOIN user_table u on N.created_by_id=u.user_id "
                    ls_sql &= "WHERE NC.contact_id ='" & Session("ContactId").ToString() & "' "

                    'And notes Datefilters
                    Dim ldt_datefrom As String
                    ' An empty from-box falls back to a fixed early date. Typed text is used as it
                    ' stands, with quotes doubled, and SQL Server parses it.
                    If Not String.IsNullOrEmpty(datefrom_notesflter.Text) Then
                        ldt_datefrom = datefrom_notesflter.Text.Replace("'", "''")
                    Else
                        ldt_datefrom = "01/01/1990"
                    End If

                    Dim ldt_dateto As Date
                    ' The to-date is moved one day later because BETWEEN's upper bound is
                    ' midnight. Example: a to-date of the 10th becomes the 11th at 00:00, so a
                    ' note made at 15:30 on the 10th is kept. An empty box falls back to a
                    ' far-future date.
                    If Not String.IsNullOrEmpty(dateTo_Notesfilter.Text) Then
                        ldt_dateto = CDate(dateTo_Notesfilter.Text)
                        ldt_dateto = mdlGlobalFunctions.gf_GetMeDate(DateAdd(DateInterval.Day, 1, ldt_dateto).ToString)
                    Else
                        ldt_dateto = CDate("01/01/2200")
                    End If

                    ' ldt_dateto is a Date joined into text, so its format in the SQL comes from
                    ' VB's culture-dependent Date-to-String conversion.
                    ls_sql &= (" AND N.create_date BETWEEN '" & ldt_datefrom & "' AND '" & ldt_dateto & "'")
                    'And by filter
                    If Not dd_byfilter_notes.SelectedItem Is Nothing AndAlso dd_byfilter_notes.SelectedItem.Text <> "" Then
                        ls_sql &= (" AND U.clc_user_name = '" & dd_byfilter_notes.SelectedItem.Text.Replace("'", "''") & "' ")
                    End If
                    ' And ProjectFilter
                    If dd_projectfilter_notes.SelectedValue <> "" Then

                        ' Project and type values pass through fp_GuidText before going into the
                        ' SQL string.
                        ls_sql &= (" AND NP.project_id = '" & fp_GuidText(dd_projectfilter_notes.SelectedValue) & "' ")
                    End If
                    ' And typefilter
                    If dd_typefilter_notes.SelectedValue <> "" Then

                        ls_sql &= (" AND N.pref_note_type_id = '" & fp_GuidText(dd_typefilter_notes.SelectedValue) & "' ")
                    End If

                    ' Flag 10 decides whether other users' notes are listed: unless it is "1",
                    ' only notes created by the current user are returned.
                    If Session("SecContact")(10).ToString() <> "1" Then
                        ls_sql &= " AND N.created_by_id = '" & Session("gs_user_id").ToString() & "'"
                    End If

                    ' The ORDER BY comes from ViewState("sortNotesBy"), set by fp_getGridSortOrder
                    ' on first load and by grid_notes_Sorting later. When that key is unset the
                    ' query has no ORDER BY.
                    If Not ViewState("sortNotesBy") Is Nothing Then
                        ls_sql += (" ORDER BY  " & ViewState("sortNotesBy") & "")
                    End If

                    grid_notes.DataSource = Nothing
                    ' Notes use gf_GetDataTable2, without the paging arguments the other three
                    ' grids pass to gf_GetDataTable.
                    grid_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
                    grid_notes.DataBind()

                End If

            Case "grid_Submittals"
                If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then

                    ' Submittals inner-join event on submittal_id. A submittal without an event
                    ' row is not listed, and one with several events appears once per event.
                    ls_sql = "SELECT S.submittal_id, E.event_date, S.created_by_id, P.project_number as clc_project_number,VLV2.description as status,VLV.description as type, P.project_name as clc_project_name, S.submittal_nr,S.submittal_type_id, S.csi_nr, S.clc_event_description, S.status_id , SP.project_id,S.date_returned,S.received_date FROM submittal S "
                    ls_sql &= " LEFT JOIN submittal_project SP"
                    ls_sql &= " ON S.submittal_id = SP.submittal_id"
                    ls_sql &= " LEFT JOIN project P"
                    ls_sql &= " ON SP.project_id = P.project_id"
                    ls_sql &= " INNER JOIN submittal_contact SC "
                    ls_sql &= " ON S.submittal_id = SC.submittal_id"
                    ls_sql &= " LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id  "
                    ls_sql &= "LEFT JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id "
                    ls_sql &= " INNER JOIN event E ON S.submittal_id = E.submittal_id WHERE SC.contact_id ='" & Session("ContactId").ToString() & "'"

                    ' The submittal, drawing and RFI queries also limit rows to the current
                    ' ol_client.
                    ls_sql &= " AND S.ol_client_id = " & CInt(Session("gs_ol_client"))

                    'Submittals filter  
                    If dd_type_filter_sub.SelectedValue <> "" Then

                        ' Type, status and project selections each add one equality test on a
                        ' GUID-form value.
                        ls_sql &= ("	AND	S.submittal_type_id = '" & fp_GuidText(dd_type_filter_sub.SelectedValue) & "'")
                    End If

                    If dd_Status_filter_sub.SelectedValue <> "" Then

                        ls_sql &= ("	AND	S.status_id = '" & fp_GuidText(dd_Status_filter_sub.SelectedValue) & "'")
                    End If

                    If dd_project_filter_sub.SelectedValue <> "" Then

                        ls_sql &= ("	AND	SP.project_id = '" & fp_GuidText(dd_project_filter_sub.SelectedValue) & "'")
                    End If

                    ' date filters
                    Dim ldt_dateto As Date
                    Dim ldt_datefrom As String

                    If Not String.IsNullOrEmpty(dateFrom_filter_sub.Text) Then
                        ldt_datefrom = dateFrom_filter_sub.Text.Replace("'", "''")
                    Else
                        ldt_datefrom = "01/01/1990"
                    End If

                    If Not String.IsNullOrEmpty(dateto_filter_sub.Text) Then

                        ldt_dateto = CDate(dateto_filter_sub.Text)
                        ldt_dateto = mdlGlobalFunctions.gf_GetMeDate(DateAdd(DateInterval.Day, 1, ldt_dateto).ToString)
                    Else
                        ldt_dateto = CDate("01/01/2200")
                    End If

                    ' Both bounds are always assigned above, so the range on S.status_date is
                    ' always added. For submittals the date boxes filter by status date.
                    If ldt_dateto.ToString <> "" And ldt_datefrom <> "" Then
                        ls_sql &= ("	AND	S.status_date BETWEEN '" & ldt_datefrom & "' AND '" & ldt_dateto & "'")
                    End If

                    ' Flag 22 limits the submittal grid to the user's own records unless it is
                    ' "1". Drawings use flag 16 and RFIs use flag 28 the same way.
                    If Session("SecContact")(22).ToString() <> "1" Then
                        ls_sql &= " AND S.created_by_id = '" & Session("gs_user_id").ToString() & "'"
                    End If

                    If Not ViewState("sortSubmittalsBy") Is Nothing Then
                        ls_sql += (" ORDER BY  " & ViewState("sortSubmittalsBy") & "")
                    End If


                    grid_Submittals.DataSource = Nothing
                    ' The grid's current PageIndex is passed with the query, so each paging
                    ' handler sets PageIndex before calling this method.
                    grid_Submittals.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, grid_Submittals.PageIndex, 4, CInt(Session("MaximumRecords")), True)
                    grid_Submittals.DataBind()

                End If

            Case "grid_Drawings"
                If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then

                    ' Drawings are listed through drawing_contact, with project and status LEFT
                    ' JOINed so missing links leave those columns null. The status text keeps the
                    ' column name "description", which the default sort "description ASC" uses.
                    ls_sql = "SELECT D.drawing_id, D.drawing_nr, P.project_number as clc_project_number,P.project_name as clc_project_name, D.title, D.status_id, VLV.description, D.date_issued, DP.project_id, "
                    ls_sql &= "D.created_by_id FROM drawing D LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id"

                    ls_sql &= " LEFT JOIN project P"
                    ls_sql &= " ON DP.project_id = P.project_id"
                    ls_sql &= " LEFT JOIN value_lists_values VLV ON D.status_id=VLV.vl_values_id  WHERE"
                    ls_sql &= (" DC.contact_id = '" & Session("ContactId").ToString() & "'  AND D.ol_client_id = " & CInt(Session("gs_ol_client")))

                    'Drawing filters
                    If dd_Status_filter_drawing.SelectedValue <> "" Then

                        ls_sql &= (" AND	D.status_id = '" & fp_GuidText(dd_Status_filter_drawing.SelectedValue) & "'")
                    End If
                    ' The creator filter for drawings compares created_by_id by value, unlike the
                    ' notes creator filter, which compares names.
                    If dd_by_filter_drawing.SelectedValue <> "" Then

                        ls_sql &= (" AND D.created_by_id = '" & fp_GuidText(dd_by_filter_drawing.SelectedValue) & "'")
                    End If
                    If dd_project_filter_drawing.SelectedValue <> "" Then

                        ls_sql &= (" AND DP.project_id = '" & fp_GuidText(dd_project_filter_drawing.SelectedValue) & "'")
                    End If

                    ' date filters Drawing 
                    Dim ldt_dateto As Date
                    Dim ldt_datefrom As String

                    If Not String.IsNullOrEmpty(datefrom_filter_drawing.Text) Then
                        ldt_datefrom = datefrom_filter_drawing.Text.Replace("'", "''")
                    Else
                        ldt_datefrom = "01/01/1990"
                    End If

                    If Not String.IsNullOrEmpty(dateto_filter_drawing.Text) Then

                        ldt_dateto = CDate(dateto_filter_drawing.Text)
                        ldt_dateto = mdlGlobalFunctions.gf_GetMeDate(DateAdd(DateInterval.Day, 1, ldt_dateto).ToString)
                    Else
                        ldt_dateto = CDate("01/01/2200")
                    End If


                    ' For drawings the date range applies to D.date_issued.
                    ls_sql &= (" AND D.date_issued BETWEEN '" & ldt_datefrom & "' AND '" & ldt_dateto & "'")

                    If Session("SecContact")(16).ToString() <> "1" Then
                        ls_sql &= " AND D.created_by_id = '" & Session("gs_user_id").ToString() & "'"
                    End If

                    If Not ViewState("sortDrawingsBy") Is Nothing Then
                        ls_sql += (" ORDER BY  " & ViewState("sortDrawingsBy") & "")
                    End If

                    grid_Drawings.DataSource = Nothing
                    grid_Drawings.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, grid_Drawings.PageIndex, 4, CInt(Session("MaximumRecords")), True)
                    grid_Drawings.DataBind()

                End If

            Case "grid_RFI"
                If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then


                    ' Days_Overdue is null once date_returned is set; otherwise it counts days
                    ' from today to clc_due_date. Example: due three days ago gives -3, due in
                    ' five days gives 5. grid_RFI_RowDataBound paints negative values red.
                    ls_sql = " SELECT R.rfi_id,r.date_received,r.clc_due_date,r.rfi_number,r.date_returned,vlv.description as status, E.event_date,RP.project_id, P.project_number,P.project_name, cast(R.description as nvarchar(max)) AS description, R.created_by_id, "
                    ls_sql &= "CASE WHEN date_returned IS NULL THEN DATEDIFF(day, GETDATE(), clc_due_date) ELSE NULL END AS 'Days_Overdue' FROM rfi R LEFT JOIN rfi_project RP"
                    ' Status is INNER JOINed, so an RFI whose status_id has no value-list row is
                    ' left out. The event join repeats an RFI once per event row.
                    ls_sql &= " ON R.rfi_id = RP.rfi_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id LEFT JOIN project P on RP.project_id = P.project_id INNER JOIN event E ON R.rfi_id = E.rfi_id INNER join value_lists_values vlv on r.status_id = vlv.vl_values_id "
                    ls_sql &= (" WHERE RC.contact_id ='" & Session("ContactId").ToString() & "'  AND R.ol_client_id =  " & CInt(Session("gs_ol_client")))


                    'rfi filter
                    If dd_project_filter_RFI.SelectedValue <> "" Then

                        ls_sql &= (" AND RP.project_id = '" & fp_GuidText(dd_project_filter_RFI.SelectedValue) & "'")


                    End If

                    Dim ldt_dateto As Date
                    Dim ldt_datefrom As String
                    If Not String.IsNullOrEmpty(datefrom_filter_RFI.Text) Then

                        ldt_datefrom = datefrom_filter_RFI.Text.Replace("'", "''")
                    Else
                        ldt_datefrom = "01/01/1990"

                    End If

                    If Not String.IsNullOrEmpty(dateto_filter_RFI.Text) Then
                        ldt_dateto = CDate(dateto_filter_RFI.Text)
                        ldt_dateto = mdlGlobalFunctions.gf_GetMeDate(DateAdd(DateInterval.Day, 1, ldt_dateto).ToString)
                    Else
                        ldt_dateto = CDate("01/01/2200")

                    End If


                    ' SelectedItem must exist here, which is why ddlRfiStatus is bound before this
                    ' first runs. Its blank first entry adds no status test.
                    If ddlRfiStatus.SelectedItem.Text <> "" Then

                        ls_sql &= " AND r.status_id = '" & fp_GuidText(ddlRfiStatus.SelectedItem.Value) & "'"
                    End If


                    ' For RFIs the date range applies to E.event_date.
                    ls_sql &= (" AND E.event_date BETWEEN '" & ldt_datefrom & "' AND '" & ldt_dateto & "'")
                    If Session("SecContact")(28).ToString() <> "1" Then
                        ls_sql &= " AND R.created_by_id = '" & Session("gs_user_id").ToString() & "'"
                    End If

                    If Not ViewState("sortRFIBy") Is Nothing Then
                        ls_sql += (" ORDER BY  " & ViewState("sortRFIBy") & "")
                    End If

                    grid_RFI.DataSource = Nothing
                    grid_RFI.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, grid_RFI.PageIndex, 4, CInt(Session("MaximumRecords")), True)
                    grid_RFI.DataBind()


                End If

        End Select

    End Sub

    ''' <summary>
    ''' Runs after all event handlers. It applies the date format to the same nine boxes handled in
    ''' Page_Load and re-adds client attributes and permission fields on every request.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        'Apply Date Format(for other cultures)
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, date_notes, datefrom_notesflter, dateTo_Notesfilter, dateFrom_filter_sub, dateto_filter_sub, datefrom_filter_drawing, dateto_filter_drawing, datefrom_filter_RFI, dateto_filter_RFI)

        fp_AddAttributes()
    End Sub

    ''' <summary>
    ''' Creates a note for the current contact from the entry controls. It builds three records
    ''' sharing one new note_id (the note, its contact link and its project link) and inserts them
    ''' in that order.
    ''' </summary>
    Private Sub bt_add_Click(sender As Object, e As System.EventArgs) Handles bt_add.Click

        If Not Session("ContactId") Is Nothing Then

            Dim lo_note As New note
            lo_note.note_id = Guid.NewGuid
            ' VB treats Nothing as "" when comparing strings, so this branch runs for any
            ' non-blank date. The chosen day is combined with the current time of day, so notes
            ' added on one day carry distinct times.
            If date_notes.Text.Trim <> Nothing Then
                lo_note.create_date = CDate(CDate(date_notes.Text.Trim).Date & " " & Date.Now.TimeOfDay.ToString())
            Else
                lo_note.create_date = Date.Now
            End If

            ' A non-blank Hidden_type_notes must be GUID text. Guid.Parse throws otherwise, and
            ' since the inserts come later nothing is saved.
            If Hidden_type_notes.Value.Trim <> "" Then
                lo_note.pref_note_type_id = Guid.Parse(Hidden_type_notes.Value)
            End If
            lo_note.note_comment = txt_description_notes.Text.Trim
            lo_note.ol_client_id = CInt(Session("gs_ol_client"))
            lo_note.modify_date = SqlDateTime.Null
            lo_note.modified_by_id = Guid.Empty
            lo_note.clc_project_name = txt_Proj_Name_notes.Text.Trim
            lo_note.clc_contact_name = txt_project_notes.Text
            lo_note.clc_project_number = txt_project_notes.Text.Trim
            If Hidden_Proj_Name_notes.Value.Trim <> "" Then
                ' The project GUID is the text before the first "|." in Hidden_Proj_Name_notes.
                ' The same value goes into clc_project_id and into the note_project row below.
                lo_note.clc_project_id = Guid.Parse(Split(Hidden_Proj_Name_notes.Value, "|.")(0))
            End If
            lo_note.clc_project_name_full = txt_project_notes.Text.Trim & " " & txt_Proj_Name_notes.Text.Trim
            lo_note.clc_note_type = txt_type_notes.Text.Trim
            ' Guid.Parse on the Session user id, and below on the contact id, throws before any
            ' insert when either is not GUID text.
            lo_note.created_by_id = Guid.Parse(Session("gs_user_id"))
            Dim lo_notecontact As New note_contact
            lo_notecontact.note_contact_id = Guid.NewGuid
            lo_notecontact.note_id = lo_note.note_id
            lo_notecontact.contact_id = Guid.Parse(Session("ContactId"))
            lo_notecontact.ol_client_id = CInt(Session("gs_ol_client"))

            Dim lo_noteproject As New note_project
            lo_noteproject.note_project_id = Guid.NewGuid
            lo_noteproject.note_id = lo_note.note_id
            If Hidden_Proj_Name_notes.Value.Trim <> "" Then
                lo_noteproject.project_id = Guid.Parse(Split(Hidden_Proj_Name_notes.Value, "|.")(0))
            End If
            lo_noteproject.ol_client_id = CInt(Session("gs_ol_client"))


            ' The note is inserted before the two link rows that carry its note_id. The project
            ' link row is inserted even when no project was chosen.
            lo_note.Insert_note()
            lo_notecontact.Insert_note_contact()
            lo_noteproject.Insert_note_project()
            ' After saving, the grid and the notes filters are reloaded so that a new creator,
            ' project or type appears in the filter lists. The description and type boxes are
            ' cleared for the next entry.
            fp_fillgrid(grid_notes)
            fp_FillNotesFilters()
            txt_description_notes.Text = ""
            txt_type_notes.Text = ""
        End If


    End Sub

    ''' <summary>
    ''' Each paging handler stores the new index and re-queries, because fp_fillgrid builds a fresh
    ''' data source on every call.
    ''' </summary>
    Private Sub grid_notes_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_notes.PageIndexChanging
        grid_notes.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_notes)
    End Sub


    ''' <summary>
    ''' Handles the delete button. The id comes from CommandArgument, and fp_CanDelete re-checks
    ''' flags 8 and 9 on the server, the same flags grid_notes_RowDataBound uses for the button.
    ''' Then Delete_note, Delete_note_contact and Delete_note_project are called in that order, and
    ''' the grid and filters are reloaded.
    ''' </summary>
    Private Sub grid_notes_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_notes.RowCommand
        Dim note_id As System.Guid
        Try
            Select Case e.CommandName

                Case "deleterow"

                    If e.CommandArgument <> "" Then
                        note_id = Guid.Parse(e.CommandArgument.ToString())

                    End If
                    ' Exit Select leaves with no delete, no reload and no message when the server
                    ' check refuses.
                    If Not fp_CanDelete("note", "note_id", note_id, 8) Then
                        Exit Select
                    End If
                    Dim lo_Note As New ArchiOffice.note
                    Dim lo_note_contact As New note_contact
                    Dim lo_note_project As New note_project
                    lo_Note.Delete_note(note_id)
                    lo_note_contact.Delete_note_contact(note_id, Guid.Parse(Session("ContactId")))
                    lo_note_project.Delete_note_project(note_id, "")
                    fp_fillgrid(grid_notes)
                    fp_FillNotesFilters()
            End Select
        Catch ex As Exception
            ' Any failure in parsing or deleting ends here with a browser alert. Calls that
            ' already finished before the failure are not undone.
            ClientScript.RegisterStartupScript(Me.GetType(), "noteDeleteError", "alert('The note could not be deleted.');", True)
        End Try

    End Sub


    ''' <summary>
    ''' Gives header cells "Sort by" tooltips. On data rows, the edit and delete buttons get either
    ''' a permission message or the detail window and confirm prompt, depending on whether the row's
    ''' creator is the current user.
    ''' </summary>
    Private Sub grid_notes_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_notes.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_notes.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " + grid_notes.Columns(i).HeaderText
            Next
        End If


        ' Only data rows reach this block; header, footer and pager rows are excluded.
        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then

            Dim noteID As String
            Dim ProjID As String
            Dim ld_date As String
            noteID = e.Row.Cells(0).Text
            ProjID = e.Row.Cells(1).Text
            ' An empty cell renders as "&nbsp;", which is turned into a space before the project
            ' id goes into the detail URL.
            ProjID = ProjID.Replace("&nbsp;", " ")
            ' Despite the variable name, cell 5 holds the creator's user id. It is compared with
            ' Session("gs_user_id") to choose the own-record or others' flag.
            ld_date = e.Row.Cells(5).Text
            ' Flags 11 (own) and 12 (others) govern viewing. Example: the user's own note with
            ' flag 11 = "0" gets the 'View Note (Personal)' message. Someone else's note with flag
            ' 12 = "0" gets 'View Notes (Others)'. Otherwise the detail page opens.
            If (Session("SecContact")(11) = "0" And Session("gs_user_id") = ld_date) Or (Session("SecContact")(12) = "0" And Not Session("gs_user_id") = ld_date) Then

                If Session("SecContact")(11) = "0" Then

                    CType(e.Row.FindControl("cmd_EditNote"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Note (Personal)','Notes');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditNote"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Notes (Others)','Notes');return false;")

                End If
            Else
                ' The query string carries the note id, the project id and the creator id. Its
                ' cancel target points back to this page and names the notes section after "^^".
                CType(e.Row.FindControl("cmd_EditNote"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectNotesDetailview.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^Notes&noteID=" & noteID & "&Project_ID=" & ProjID & " &page=contact&createUserID=" & ld_date & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1145,left=80,top=10');")
            End If
            ' Flags 8 (own) and 9 (others) govern deleting, matching the li_own of 8 used in
            ' grid_notes_RowCommand. Either refusal shows the same 'Delete' message.
            If (Session("SecContact")(8) = "0" And Session("gs_user_id") = ld_date) Or (Session("SecContact")(9) = "0" And Not Session("gs_user_id") = ld_date) Then
                If Session("SecContact")(8) = "0" Then

                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Notes');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Notes');return false;")
                End If
            Else
                CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current note record?');")

            End If

        End If
    End Sub


    Private Sub grid_Drawings_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_Drawings.PageIndexChanging
        grid_Drawings.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_Drawings)
    End Sub


    ''' <summary>
    ''' The same delete flow for drawings, with li_own 14 so flags 14 and 15 decide. On success only
    ''' the grid is reloaded, not the drawing filters. A failure both alerts and rebinds the grid.
    ''' </summary>
    Private Sub grid_Drawings_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_Drawings.RowCommand
        Dim Drawing_id As System.Guid
        Try
            Select Case e.CommandName

                Case "deleterow"

                    If e.CommandArgument <> "" Then
                        Drawing_id = Guid.Parse(e.CommandArgument)
                    End If
                    If Not fp_CanDelete("drawing", "drawing_id", Drawing_id, 14) Then
                        Exit Select
                    End If
                    'drawing drawing_project drawing_contact
                    Dim lo_drawing As New ArchiOffice.drawing
                    Dim lo_Drawing_project As New drawing_project
                    Dim lo_Drawing_contact As New drawing_contact
                    lo_drawing.Delete_drawing(Drawing_id)
                    'Delete all Drawing project
                    lo_Drawing_project.Delete_drawing_project(Drawing_id, Drawing_id.ToString())
                    lo_Drawing_contact.Delete_drawing_contact(Drawing_id, Drawing_id.ToString())
                    fp_fillgrid(grid_Drawings)
            End Select
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Me.GetType(), "drawingDeleteError", "alert('The drawing could not be deleted.');", True)
            fp_fillgrid(grid_Drawings)
        End Try

    End Sub


    ''' <summary>
    ''' Drawing rows follow the notes pattern, but the creator comes from the hidden field
    ''' hdndrawinguserid. Flags 17/18 govern viewing and 14/15 govern deleting.
    ''' </summary>
    Private Sub grid_Drawings_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Drawings.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_Drawings.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " + grid_Drawings.Columns(i).HeaderText
            Next
        End If

        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then

            Dim drawingID As String
            Dim sessiondrawuserid As String
            drawingID = e.Row.Cells(0).Text
            sessiondrawuserid = (CType(e.Row.FindControl("hdndrawinguserid"), HiddenField)).Value

            If (Session("SecContact")(17) = "0" And Session("gs_user_id") = sessiondrawuserid) Or (Session("SecContact")(18) = "0" And Not Session("gs_user_id") = sessiondrawuserid) Then

                If Session("SecContact")(17) = "0" Then

                    CType(e.Row.FindControl("cmd_EditDrawing"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawing (Personal)','Drawing');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditDrawing"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawing (Others)','Drawing');return false;")
                End If

            Else
                ' Drawing, project and creator ids are URL-encoded into the detail URL. The
                ' project id is read from cell 9.
                CType(e.Row.FindControl("cmd_EditDrawing"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectDrawingDetailview.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^Drawing&drawingID=" & HttpUtility.UrlEncode(drawingID) & "&Project_ID=" & HttpUtility.UrlEncode(e.Row.Cells(9).Text) & "&createUserID=" & HttpUtility.UrlEncode(sessiondrawuserid) & "','Drawingdetails','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=750,width=1128,left=80,top=10');")
            End If

            If (Session("SecContact")(14) = "0" And Session("gs_user_id") = sessiondrawuserid) Or (Session("SecContact")(15) = "0" And Not Session("gs_user_id") = sessiondrawuserid) Then
                If Session("SecContact")(14) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Drawing (Personal)','Drawing');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Drawing (Others)','Drawing');return false;")
                End If
            Else
                CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current Drawing record?');")
            End If

        End If
    End Sub


    Private Sub grid_Submittals_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_Submittals.PageIndexChanging
        grid_Submittals.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_Submittals)
    End Sub


    ''' <summary>
    ''' Submittal deletes use li_own 20. The grid and filters are reloaded after the Select for any
    ''' command, not only "deleterow", and any exception is ignored without a message.
    ''' </summary>
    Private Sub grid_Submittals_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_Submittals.RowCommand
        Dim submittal_id As System.Guid
        Try
            Select Case e.CommandName

                Case "deleterow"

                    If e.CommandArgument <> "" Then
                        submittal_id = Guid.Parse(e.CommandArgument.ToString())

                    End If
                    If Not fp_CanDelete("submittal", "submittal_id", submittal_id, 20) Then
                        Exit Select
                    End If

                    Dim lo_submittal As New submittal
                    Dim lo_submittal_contact As New submittal_contact
                    Dim lo_submittal_project As New submittal_project
                    lo_submittal.Delete_submittal(submittal_id)
                    lo_submittal_contact.Delete_submittal_contact_By_SubmittalID(submittal_id)
                    lo_submittal_project.Delete_submittal_project_BySubmittalID(submittal_id)
            End Select
            fp_fillgrid(grid_Submittals)
            fp_FillSubmittalFilters()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' In data rows, cells 5 and 8 arrive holding value-list ids and are replaced with
    ''' descriptions, one scalar query per cell per row. Each tooltip keeps the full text, and the
    ''' cell text goes through TypeHelper.TruncateString with 13 or 12.
    ''' </summary>
    Private Sub grid_Submittals_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Submittals.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_Submittals.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " + grid_Submittals.Columns(i).HeaderText
            Next
        End If

        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then
            Dim strSQL As String
            strSQL = ""

            If e.Row.Cells(5).Text.Trim <> "" Then
                strSQL = "SELECT description FROM value_lists_values WHERE vl_values_id = '" & e.Row.Cells(5).Text.Trim & "'"
                e.Row.Cells(5).Text = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                e.Row.Cells(5).ToolTip = e.Row.Cells(5).Text
                e.Row.Cells(5).Text = TypeHelper.TruncateString(e.Row.Cells(5).Text, 13, True)
            End If

            If e.Row.Cells(8).Text.Trim <> "" Then
                strSQL = "SELECT description FROM value_lists_values WHERE vl_values_id = '" & e.Row.Cells(8).Text.Trim & "'"
                e.Row.Cells(8).Text = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                e.Row.Cells(8).ToolTip = e.Row.Cells(8).Text
                e.Row.Cells(8).Text = TypeHelper.TruncateString(e.Row.Cells(8).Text, 12, True)
            End If

            Dim submittalID As String
            Dim sessionsubmittaluserid As String
            submittalID = e.Row.Cells(0).Text
            ' The creator id comes from the hidden field hdnsubmittaluserid. Flags 23/24 govern
            ' viewing and 20/21 govern deleting.
            sessionsubmittaluserid = (CType(e.Row.FindControl("hdnsubmittaluserid"), HiddenField)).Value

            If (Session("SecContact")(23) = "0" And Session("gs_user_id") = sessionsubmittaluserid) Or (Session("SecContact")(24) = "0" And Not Session("gs_user_id") = sessionsubmittaluserid) Then

                If Session("SecContact")(23) = "0" Then

                    CType(e.Row.FindControl("cmd_EditSubmittal"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittals (Personal)','Submittals');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditSubmittal"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittals (Others)','Submittals');return false;")
                End If

            Else
                ' The project id for the detail URL is read from cell 10 and URL-encoded. The
                ' cancel target names the section "Submitals", matching the InnerLink value
                ' "pnlSubmitals" that Page_Load recognizes.
                CType(e.Row.FindControl("cmd_EditSubmittal"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectSubmittalDetailview.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^Submitals&submittalID=" & submittalID & "&Project_ID=" & HttpUtility.UrlEncode(e.Row.Cells(10).Text) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=762,width=1130,left=80,top=10');")
            End If

            If (Session("SecContact")(20) = "0" And Session("gs_user_id") = sessionsubmittaluserid) Or (Session("SecContact")(21) = "0" And Not Session("gs_user_id") = sessionsubmittaluserid) Then

                If Session("SecContact")(20) = "0" Then

                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittals (Personal)','Submittals');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittals (Others)','Submittals');return false;")
                End If
            Else
                CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current submittals record?');")
            End If

        End If
    End Sub

    Private Sub grid_RFI_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_RFI.PageIndexChanging
        grid_RFI.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_RFI)
    End Sub


    ''' <summary>
    ''' RFI deletes use li_own 26. As with submittals, the grid and RFI filters are reloaded after
    ''' any command and exceptions are ignored.
    ''' </summary>
    Private Sub grid_RFI_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_RFI.RowCommand
        Dim Rfiid As System.Guid
        Try
            Select Case e.CommandName

                Case "deleterow"

                    If e.CommandArgument <> "" Then
                        Rfiid = Guid.Parse(e.CommandArgument.ToString())

                    End If
                    If Not fp_CanDelete("rfi", "rfi_id", Rfiid, 26) Then
                        Exit Select
                    End If
                    Dim lo_rfi As New rfi
                    Dim lo_rfi_contact As New rfi_contact
                    Dim lo_rfi_project As New rfi_project
                    lo_rfi.Delete_rfi(Rfiid)
                    lo_rfi_contact.Delete_rfi_contact(Rfiid)
                    lo_rfi_project.Delete_rfi_project(Rfiid)
            End Select

            fp_fillgrid(grid_RFI)
            fp_FillRFIFilters()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' RFI rows follow the same pattern, with the creator id from hdnrfiuserid. Flags 29/30 govern
    ''' viewing and 26/27 govern deleting.
    ''' </summary>
    Private Sub grid_RFI_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_RFI.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_RFI.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " + grid_RFI.Columns(i).HeaderText
            Next
        End If

        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then


            Dim rfinoteID As String
            Dim sessionrfiuserid As String
            rfinoteID = e.Row.Cells(0).Text

            sessionrfiuserid = (CType(e.Row.FindControl("hdnrfiuserid"), HiddenField)).Value

            If (Session("SecContact")(29) = "0" And Session("gs_user_id") = sessionrfiuserid) Or (Session("SecContact")(30) = "0" And Not Session("gs_user_id") = sessionrfiuserid) Then

                If Session("SecContact")(29) = "0" Then

                    CType(e.Row.FindControl("cmd_EditRFI"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View RFIs (Personal)','RFIs');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditRFI"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View RFIs (Others)','RFIs');return false;")

                End If
            Else
                ' The project id for the RFI detail URL is read from cell 7.
                CType(e.Row.FindControl("cmd_EditRFI"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectRFIDetailview.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^RFI&RFI_ID=" & rfinoteID & "&createUserID=" & sessionrfiuserid & "&Project_ID=" & HttpUtility.UrlEncode(e.Row.Cells(7).Text) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=665,width=1125,left=80,top=10');")
            End If

            If (Session("SecContact")(26) = "0" And Session("gs_user_id") = sessionrfiuserid) Or (Session("SecContact")(27) = "0" And Not Session("gs_user_id") = sessionrfiuserid) Then

                If Session("SecContact")(26) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete RFIs (Personal)','RFIs');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete RFIs (Others)','RFIs');return false;")
                End If

            Else
                CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current RFI record?');")
            End If

            ' The empty check runs first; then VB converts the label text to a number for the
            ' comparison. Example: "-3" turns red and "5" keeps its color.
            If CType(e.Row.FindControl("lblOverdue"), Label).Text <> "" AndAlso CType(e.Row.FindControl("lblOverdue"), Label).Text < 0 Then
                CType(e.Row.FindControl("lblOverdue"), Label).ForeColor = System.Drawing.Color.Red
            End If
        End If
    End Sub


    ''' <summary>
    ''' A change to any notes date box or notes drop-down re-queries grid_notes with all current
    ''' notes filters.
    ''' </summary>
    Protected Sub datefrom_notesflter_TextChanged(sender As Object, e As EventArgs) Handles datefrom_notesflter.TextChanged, dateTo_Notesfilter.TextChanged, dd_byfilter_notes.SelectedIndexChanged, dd_byfilter_notes.SelectedIndexChanged, dd_projectfilter_notes.SelectedIndexChanged, dd_typefilter_notes.SelectedIndexChanged

        fp_fillgrid(grid_notes)
    End Sub

    ''' <summary>
    ''' Sorting for drawings decides the direction in two steps. First it toggles on
    ''' ViewState("fs_LastSortField") and ("fs_LastSortOrder"), which all four grids share. Then the
    ''' header loop sets the direction from the clicked column's CSS class, overriding the first
    ''' step whenever a column matches.
    ''' </summary>
    Private Sub grid_Drawings_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_Drawings.Sorting
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortByDrawing") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortByDrawing") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortByDrawing") = e.SortExpression.ToString() & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim columnChangeIndexList As String
        Dim classList As String
        Dim primaryKey As String
        Dim table As DataTable
        ' Column 0 is skipped. Every other sortable column that was not clicked is reset to
        ' gridHeaderNoSort.
        For iColumn As Integer = 1 To grid_Drawings.Columns.Count - 1
            If grid_Drawings.Columns(iColumn).SortExpression <> "" Then
                If e.SortExpression = grid_Drawings.Columns(iColumn).SortExpression Then
                    ' Example: a header at gridHeaderNoSort goes to DESC. Clicked again (now DESC)
                    ' it goes to ASC, and then back to DESC.
                    If grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortByDrawing") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortByDrawing") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortASC"
                        ViewState("sortByDrawing") = e.SortExpression.ToString() & " ASC"
                    Else
                        grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid_Drawings.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' The setting is saved per user as "index|cssClass|sort expression", for example
        ' "3|gridHeaderSortDESC|date_issued DESC". fp_getGridSortOrder reads it on the next first
        ' load. If no column matched, the index part is empty.
        primaryKey = "ContactDrawingsSortOrder" & "|" & Session("gs_user_Id").ToString

        classList = columnChangeIndexList & "|" & ViewState("sortByDrawing")

        gf_WriteSettings("", primaryKey, classList)

        ' Copies the result to the key fp_fillgrid reads for its ORDER BY.
        ViewState("sortDrawingsBy") = ViewState("sortByDrawing")
        ' DataSource does not survive a postback, so it is normally Nothing here and fp_fillgrid
        ' re-queries with the new ORDER BY. If the source is a DataTable, it is then wrapped in a
        ' DataView sorted by the same expression and bound again.
        If grid_Drawings.DataSource Is Nothing Then
            fp_fillgrid(grid_Drawings)
        End If
        table = TryCast(grid_Drawings.DataSource, DataTable)
        If table IsNot Nothing Then
            Dim dv As New DataView(table)
            dv.Sort = ViewState("sortByDrawing")
            grid_Drawings.DataSource = dv
            grid_Drawings.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Notes sorting uses the same toggle and header logic, saves under ContactNotesSortOrder and
    ''' then re-queries through fp_fillgrid.
    ''' </summary>
    Private Sub grid_notes_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_notes.Sorting
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortByNotes") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortByNotes") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortByNotes") = e.SortExpression.ToString() & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim columnChangeIndexList As String = Nothing
        Dim classList As String = Nothing
        Dim primaryKey As String = Nothing
        Dim table As DataTable

        For iColumn As Integer = 1 To grid_notes.Columns.Count - 1
            If grid_notes.Columns(iColumn).SortExpression <> "" Then
                If e.SortExpression = grid_notes.Columns(iColumn).SortExpression Then
                    If grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortByNotes") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortByNotes") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortASC"
                        ViewState("sortByNotes") = e.SortExpression.ToString() & " ASC"
                    Else
                        grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid_notes.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        primaryKey = "ContactNotesSortOrder" & "|" & Session("gs_user_Id").ToString

        classList = columnChangeIndexList & "|" & ViewState("sortByNotes")

        ' The key and value are stored with gf_WriteSettings. fp_getGridSortOrder reads them back
        ' with gf_GetSettings under the same key.
        gf_WriteSettings("", primaryKey, classList)

        ViewState("sortNotesBy") = ViewState("sortByNotes")
        fp_fillgrid(grid_notes)
    End Sub


    ''' <summary>
    ''' RFI sorting, saved under ContactRFISortOrder; the new order takes effect through the
    ''' re-query in fp_fillgrid.
    ''' </summary>
    Private Sub grid_RFI_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_RFI.Sorting
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortByRfi") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortByRfi") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortByRfi") = e.SortExpression.ToString() & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim columnChangeIndexList As String
        Dim classList As String
        Dim primaryKey As String
        Dim table As DataTable
        For iColumn As Integer = 1 To grid_RFI.Columns.Count - 1
            If grid_RFI.Columns(iColumn).SortExpression <> "" Then
                If e.SortExpression = grid_RFI.Columns(iColumn).SortExpression Then
                    If grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortByRfi") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortByRfi") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortASC"
                        ViewState("sortByRfi") = e.SortExpression.ToString() & " ASC"
                    Else
                        grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid_RFI.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        primaryKey = "ContactRFISortOrder" & "|" & Session("gs_user_Id").ToString

        classList = columnChangeIndexList & "|" & ViewState("sortByRfi")

        gf_WriteSettings("", primaryKey, classList)

        ViewState("sortRFIBy") = ViewState("sortByRfi")
        fp_fillgrid(grid_RFI)

    End Sub
    ''' <summary>
    ''' Submittal sorting, saved under ContactSubmittalsSortOrder and applied by re-querying.
    ''' </summary>
    Private Sub grid_Submittals_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_Submittals.Sorting
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBySubmittal") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBySubmittal") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortBySubmittal") = e.SortExpression.ToString() & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim columnChangeIndexList As String
        Dim classList As String
        Dim primaryKey As String
        Dim table As DataTable
        For iColumn As Integer = 1 To grid_Submittals.Columns.Count - 1
            If grid_Submittals.Columns(iColumn).SortExpression <> "" Then
                If e.SortExpression = grid_Submittals.Columns(iColumn).SortExpression Then
                    If grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortBySubmittal") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortDESC"
                        ViewState("sortBySubmittal") = e.SortExpression.ToString() & " DESC"
                    ElseIf grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC"
                        columnChangeIndexList = iColumn & "|" & "gridHeaderSortASC"
                        ViewState("sortBySubmittal") = e.SortExpression.ToString() & " ASC"
                    Else
                        grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid_Submittals.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        primaryKey = "ContactSubmittalsSortOrder" & "|" & Session("gs_user_Id").ToString

        classList = columnChangeIndexList & "|" & ViewState("sortBySubmittal")

        gf_WriteSettings("", primaryKey, classList)

        ViewState("sortSubmittalsBy") = ViewState("sortBySubmittal")
        fp_fillgrid(grid_Submittals)
    End Sub

    ''' <summary>
    ''' A change to any submittal date box or drop-down re-queries the grid. The filter lists
    ''' themselves are not rebuilt.
    ''' </summary>
    Private Sub dd_project_filter_sub_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _
        dateFrom_filter_sub.TextChanged, _
        dateto_filter_sub.TextChanged, _
        dd_project_filter_sub.SelectedIndexChanged, _
        dd_Status_filter_sub.SelectedIndexChanged, _
        dd_type_filter_sub.SelectedIndexChanged
        fp_fillgrid(grid_Submittals)

    End Sub
    Private Sub dd_by_filter_drawing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_by_filter_drawing.SelectedIndexChanged

        fp_fillgrid(grid_Drawings)

    End Sub

    ''' <summary>
    ''' Drawing date boxes and the project and status lists re-query grid_Drawings. The creator list
    ''' has its own handler above that does the same.
    ''' </summary>
    Private Sub datefrom_filter_drawing_TextChanged(sender As Object, e As EventArgs) Handles _
        datefrom_filter_drawing.TextChanged, _
        dateto_filter_drawing.TextChanged, _
        dd_project_filter_drawing.SelectedIndexChanged, _
        dd_Status_filter_drawing.SelectedIndexChanged
        fp_fillgrid(grid_Drawings)

    End Sub
    ''' <summary>
    ''' Only the date boxes are cleared. Drop-down selections stay and still apply in the re-query.
    ''' </summary>
    Protected Sub clr_filter_Click(sender As Object, e As ImageClickEventArgs) Handles clr_filter.Click
        datefrom_notesflter.Text = ""
        dateTo_Notesfilter.Text = ""
        fp_fillgrid(grid_notes)
    End Sub
    Protected Sub clr_filter_submittals_Click(sender As Object, e As ImageClickEventArgs) Handles clr_filter_submittals.Click

        dateFrom_filter_sub.Text = ""
        dateto_filter_sub.Text = ""
        fp_fillgrid(grid_Submittals)
    End Sub
    Protected Sub clr_filter_drawing_Click(sender As Object, e As ImageClickEventArgs) Handles clr_filter_drawing.Click, clr_filter_drawing.Click
        datefrom_filter_drawing.Text = ""
        dateto_filter_drawing.Text = ""
        fp_fillgrid(grid_Drawings)
    End Sub
    Protected Sub clr_filter_RFI_Click(sender As Object, e As ImageClickEventArgs) Handles clr_filter_RFI.Click
        datefrom_filter_RFI.Text = ""
        dateto_filter_RFI.Text = ""
        fp_fillgrid(grid_RFI)
    End Sub

    ''' <summary>
    ''' A change to any RFI date box or list, ddlRfiStatus included, re-queries grid_RFI.
    ''' </summary>
    Private Sub datefrom_filter_RFI_TextChanged(sender As Object, e As EventArgs) Handles _
        datefrom_filter_RFI.TextChanged, _
        dateto_filter_RFI.TextChanged, _
        dd_project_filter_RFI.SelectedIndexChanged, _
        ddlRfiStatus.SelectedIndexChanged
        fp_fillgrid(grid_RFI)
    End Sub


    ''' <summary>
    ''' Loads one grid's saved sort for the current user and puts it in the ViewState key that
    ''' fp_fillgrid reads. It also restores the saved header CSS class on the saved column. With no
    ''' saved value, a fixed default expression is used instead.
    ''' </summary>
    Private Sub fp_getGridSortOrder(grid_name As GridView, pParam As String)

        'Use this to get the grid sort order
        '----------------------------------------
        Try
            Dim ls_Grid_SortOrder As String
            Dim li_ColumnIndex As Integer
            Dim secondValue As String
            Dim firstValue As String
            Dim ls_user As String = ""
            Dim ls_param As String = ""

            ' The key matches the one the Sorting handlers write: setting name, "|", user id.
            ls_user = pParam & "|" + Session("gs_user_Id")
            ls_Grid_SortOrder = gf_GetSettings(ls_param, ls_user, "", "String")

            Select Case pParam
                Case "ContactNotesSortOrder"
                    If ls_Grid_SortOrder = "" Then
                        ViewState("sortNotesBy") = "note_description ASC"
                        ' GoTo exit_sub jumps to the label at the end of the Try and skips the
                        ' split.
                        GoTo exit_sub
                    End If
                    ' The sort expression is stored before the column index is parsed. If the
                    ' index part cannot be converted, the Catch still leaves the saved sort in
                    ' ViewState; only the header class is not restored. Example:
                    ' "2|gridHeaderSortASC|note_description ASC" gives column 2 the ASC class and
                    ' sorts by note_description ASC.
                    ViewState("sortNotesBy") = ls_Grid_SortOrder.Split(New Char() {"|"c})(2)

                    firstValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(0)
                    li_ColumnIndex = CInt(firstValue)
                    secondValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(1)
                    grid_name.Columns(li_ColumnIndex).HeaderStyle.CssClass = secondValue

                Case "ContactSubmittalsSortOrder"
                    If ls_Grid_SortOrder = "" Then
                        ViewState("sortSubmittalsBy") = "vlv.description ASC"
                        GoTo exit_sub
                    End If
                    ViewState("sortSubmittalsBy") = ls_Grid_SortOrder.Split(New Char() {"|"c})(2)

                    firstValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(0)
                    li_ColumnIndex = CInt(firstValue)
                    secondValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(1)
                    grid_name.Columns(li_ColumnIndex).HeaderStyle.CssClass = secondValue

                Case "ContactDrawingsSortOrder"
                    If ls_Grid_SortOrder = "" Then
                        ViewState("sortDrawingsBy") = "description ASC"
                        GoTo exit_sub
                    End If
                    ViewState("sortDrawingsBy") = ls_Grid_SortOrder.Split(New Char() {"|"c})(2)

                    firstValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(0)
                    li_ColumnIndex = CInt(firstValue)
                    secondValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(1)
                    grid_name.Columns(li_ColumnIndex).HeaderStyle.CssClass = secondValue

                Case "ContactRFISortOrder"
                    If ls_Grid_SortOrder = "" Then
                        ' The RFI branch uses If/Else instead of GoTo, with the same outcome.
                        ViewState("sortRFIBy") = "description ASC"
                    Else
                        ViewState("sortRFIBy") = ls_Grid_SortOrder.Split(New Char() {"|"c})(2)

                        firstValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(0)
                        li_ColumnIndex = CInt(firstValue)
                        secondValue = ls_Grid_SortOrder.Split(New Char() {"|"c})(1)
                        grid_name.Columns(li_ColumnIndex).HeaderStyle.CssClass = secondValue

                    End If

            End Select
' Any exception, such as a saved index beyond the grid's columns, is swallowed. Whatever ViewState
' was set before it stays in place.
exit_sub:
        Catch ex As Exception
        End Try
    End Sub

End Class

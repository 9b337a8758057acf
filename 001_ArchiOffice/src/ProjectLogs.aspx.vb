Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports ArchiOffice.mdlGlobalProcs
Imports ArchiOffice.mdlData
Imports ArchiOffice.mdlGlobalDeclarations
Imports ArchiOffice.AOViewState
Imports ArchiOffice.AOCulture

''' <summary>
''' Page that lists one project's notes, submittals, drawings and RFIs in four DataGrids. Each grid
''' has its own fp_FillGrid method that builds SQL from the project id in Session("pid"). The
''' filters, the saved sort order and the current user's rights all shape those queries. Rights come
''' from the character string in Session("ProjectSec"), where a "0" at a given position turns a
''' permission off. The add, delete, page and sort handlers each end by calling the matching fill
''' method, so the grid shows the change on the same response.
''' </summary>
Public Class ProjectLogs
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs the session check first. On first load it reads rights, fills the filter lists,
    ''' restores the saved sort orders, fills all four grids and pre-fills the note entry fields. On
    ''' a postback it refreshes a grid here only when the posted event source names one; otherwise
    ''' the control event handlers do the refreshing. Any exception inside the Try becomes a single
    ''' alert rather than an error page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A Session("ID") that does not equal the current SessionID is treated as an expired
        ' session. The timeout message is written and Response.End stops the request, so none of
        ' the code below runs.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields expose the product flavour and mode to client script on every
        ' request, including postbacks.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Registers the page's date format information so the date boxes use the same format that
        ' gf_ConvertToSystemDate later parses.
        AOCulture.gf_AddDateFormatInfo(CType(Me, Page))

        Try

            Session("ContactId") = Nothing
            ' Session("pid") must be set before this page loads. Calling ToString on a missing
            ' value throws, and the Catch below turns that into the load-error alert.
            Dim Project_Id As String = Session("pid").ToString

            ' The InnerLink query value chooses the panel. For example, ?InnerLink=pnlRFI puts
            ' "pnlRFI" into hdnPanelToShow, and _showHidePanels then sets the caption to "RFIs".
            If ((Request.QueryString("InnerLink") IsNot Nothing) And (Not Request.QueryString("InnerLink") Is String.Empty)) Then
                hdnPanelToShow.Value = Request.QueryString("InnerLink").Trim()
            End If

            ' Runs on every request, postbacks included, so the caption follows whatever panel id
            ' the client posts back in hdnPanelToShow.
            _showHidePanels()

            If Page.IsPostBack = False Then
                ' Rights are read only on first load. They are kept in session because later
                ' postback handlers, ItemDataBound events and fp_CanDelete index into the same
                ' string.
                Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
                ' hdnNew is built from positions 35, 41, 47 and 53, in that order, each
                ' contributing "0" or "1" joined by "&". For example, characters "1", "0", "1",
                ' "1" at those positions produce "1&0&1&1".
                If Session("ProjectSec")(35) = "0" Then
                    hdnNew.Value = "0"
                Else
                    hdnNew.Value = "1"
                End If
                If Session("ProjectSec")(41) = "0" Then
                    hdnNew.Value += "&0"
                Else
                    hdnNew.Value += "&1"
                End If
                If Session("ProjectSec")(47) = "0" Then
                    hdnNew.Value += "&0"
                Else
                    hdnNew.Value += "&1"
                End If
                If Session("ProjectSec")(53) = "0" Then
                    hdnNew.Value += "&0"
                Else
                    hdnNew.Value += "&1"
                End If

                ' "All" fills every filter list. Each list gets a blank first entry whose empty
                ' text the fill methods read as "no filter", so the lists must exist before the
                ' grids are filled.
                fp_fillCombo("All")

                'sort orders
                fp_getGridSortOrder(grid, "ProjectNotesSortOrder")
                ' The sort order just restored into ViewState("sortNotesBy") is what this fill
                ' appends as ORDER BY. The same pairing of restore-then-fill repeats for the other
                ' three grids.
                fp_FillGridNotes()
                fp_getGridSortOrder(gridDrawing, "ProjectDrawingsSortOrder")
                fp_FillGridDrawings()
                fp_getGridSortOrder(gridsubmitals, "ProjectSubmittalsSortOrder")
                fp_FillGridSubmitals()
                fp_getGridSortOrder(gridRFI, "ProjectRFISortOrder")
                fp_FillGridRFI()

                ' Shows the current user's display name in a read-only box. The value is read by
                ' user id from the session.
                Dim strQry As String = "SELECT clc_user_name FROM user_table where user_id='" & Session("gs_user_id").ToString() & "';"
                txtUserName.Text = gf_ExecuteQueryScalar(strQry, System.Web.HttpContext.Current.Session("cnGlobal"))
                txtUserName.ReadOnly = True
                ' Picks one default contact for the project. TOP(1) limits the result to a single
                ' row even if several contacts carry is_default = 1.
                strQry = "SELECT TOP(1) contact_name, C.contact_id FROM contact C " +
                    "INNER JOIN project_contact PC ON C.contact_id = PC.contact_id " +
                    "WHERE PC.project_id = '" & Session("pid") & "' AND PC.is_default = 1;"
                Dim dtContact As DataTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strQry)
                ' When the project has no default contact, the name box and Hidden_Contact_Name
                ' stay empty. bt_add_Click then saves the note without a contact.
                If (Not dtContact Is Nothing AndAlso dtContact.Rows.Count > 0) Then
                    txt_Contact_Name.Text = CStr(dtContact.Rows(0)("contact_name"))
                    Hidden_Contact_Name.Value = dtContact.Rows(0)("contact_id").ToString
                End If

                ' Loads the autocomplete lists into session before the page renders, since
                ' fp_AddAttributes wires the text boxes to those session keys.
                fillAjaxSessions()

                ' This check is already inside the first-load branch, so the page view is recorded
                ' once per first load.
                If Not IsPostBack Then
                    gf_SaveUserPageView(CType(Me, Page), Security.SecModules.Projects, "ProjectLogs", CStr(Session("pid")))
                End If
            End If

            If Page.IsPostBack Then
                ' The form field named by postEventSourceID lets client script ask for one grid to
                ' be refreshed. The values "Notes", "Submittal", "Drawing" and "RFI" each refill
                ' their own grid, and any other value refills none. These names are not the panel
                ' ids used in hdnPanelToShow.
                If Not IsNothing(Request.Form(postEventSourceID)) Then
                    If Request.Form(postEventSourceID).Trim() = "Notes" Then
                        fp_FillGridNotes()

                    ElseIf Request.Form(postEventSourceID).Trim() = "Submittal" Then
                        fp_FillGridSubmitals()

                    ElseIf Request.Form(postEventSourceID).Trim() = "Drawing" Then
                        fp_FillGridDrawings()

                    ElseIf Request.Form(postEventSourceID).Trim() = "RFI" Then
                        fp_FillGridRFI()
                    End If
                End If
            End If

        Catch ex As Exception
            ' The page still renders after this alert. Grids that were filled before the failure
            ' keep their data.
            fp_ShowError("The logs could not be loaded.")
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the chosen panel across requests in Session("_currwindowLog"). A non-empty hidden
    ''' value is saved to the session; an empty one is replaced by the saved value. When neither
    ''' exists, the Case Else below shows Notes.
    ''' </summary>
    Private Sub _showHidePanels()

        If hdnPanelToShow.Value <> String.Empty Then
            Session("_currwindowLog") = hdnPanelToShow.Value
        End If
        If hdnPanelToShow.Value.Trim() = String.Empty Then
            hdnPanelToShow.Value = Session("_currwindowLog")
        End If

        ' Only the caption is set here. The four known panel ids map to their captions, and any
        ' other value, including an empty one, gives "Notes".
        Select Case hdnPanelToShow.Value


            Case "pnlNotes"
                lblcurrentform.InnerHtml = "Notes"

            Case "pnlSubmitals"
                lblcurrentform.InnerHtml = "Submittals"

            Case "pnlDrawing"
                lblcurrentform.InnerHtml = "Drawings"

            Case "pnlRFI"
                lblcurrentform.InnerHtml = "RFIs"

            Case Else
                lblcurrentform.InnerHtml = "Notes"
        End Select

    End Sub
    ''' <summary>
    ''' Each query returns a single column, ID, that joins a display text and its id with " |. ".
    ''' For example, a description X with id G becomes "X |. G". Results are stored under the
    ''' session keys that fp_AddAttributes passes to GetItems. If one query fails, the keys after it
    ''' are not refreshed, and the error is swallowed.
    ''' </summary>
    Private Sub fillAjaxSessions()

        Try
            Dim _ProjId As String = Session("pid").ToString
            Dim sqlText As String = ""

            ' Note types come from the value list filtered by vl_id 7. The results are stored as
            ' Note_Description_ajax for the txtType box.
            sqlText = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values where vl_id='7';"
            Session("Note_Description_ajax") = gf_GetDataTable(Session("cnGlobal"), sqlText, 0, 4, Session("MaximumRecords"), True)

            sqlText = ""
            ' Drawing statuses come from the value list filtered by vl_id 14. They feed the
            ' txtstatus box through DrawingStatus_ajax.
            sqlText = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values where vl_id='14';"
            Session("DrawingStatus_ajax") = gf_GetDataTable(Session("cnGlobal"), sqlText, 0, 4, Session("MaximumRecords"), True)

            sqlText = ""
            ' Only active contacts linked to this project for client 1 are offered to the contact
            ' box.
            sqlText = "SELECT C.contact_name + ' |. ' +  CAST(PC.contact_id AS VARCHAR(100))  as ID From project_contact PC " _
                      & " inner join contact C on PC.contact_id=C.contact_id where PC.project_id='" & _ProjId & "' "
            sqlText &= "AND PC.ol_client_id = 1 AND PC.is_active = 1;"
            Session("Project_Contact_ajax") = gf_GetDataTable(Session("cnGlobal"), sqlText, 0, 4, Session("MaximumRecords"), True)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the filter drop-downs for the log named in _Log: "All", "Notes", "Submittals" or
    ''' "Drawings". The RFI status list is rebuilt on every call whatever _Log holds, so the default
    ''' "" rebuilds only that one. Every list gets a blank row at index 0 with Guid.Empty as its
    ''' value. An exception leaves the lists after the failing query unbound, and the error is
    ''' swallowed.
    ''' </summary>
    Private Sub fp_fillCombo(Optional ByVal _Log As String = "")
        Try
            Dim _ProjId As String = Session("pid").ToString
            Dim sqlText As String = ""
            Dim objRow As DataRow
            Dim objTable As New DataTable

            ' Offers only users who created at least one note on this project, ordered by name.
            If _Log = "All" Or _Log = "Notes" Then
                sqlText = "SELECT DISTINCT UT.clc_user_name,N.created_by_id FROM note N"
                sqlText &= " INNER JOIN user_table UT ON N.created_by_id = UT.user_id"
                sqlText &= " INNER JOIN note_project NP ON N.note_id = NP.note_id"
                sqlText &= " WHERE NP.project_id='" & _ProjId & "'"
                sqlText &= " AND N.ol_client_id = 1"
                sqlText &= " ORDER BY UT.clc_user_name ASC"
                objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
                'ddlCreatedBy
                objRow = objTable.NewRow
                ' Column 1 is the id column and column 0 the text column, in the order the SELECT
                ' lists them. Inserting the blank row at index 0 makes it the default selection
                ' after DataBind.
                objRow(1) = System.Guid.Empty
                objRow(0) = ""
                objTable.Rows.InsertAt(objRow, 0)
                ddlCreatedBy.DataSource = objTable
                ddlCreatedBy.DataTextField = "clc_user_name"
                ddlCreatedBy.DataValueField = "created_by_id"
                ddlCreatedBy.DataBind()
                objTable.Dispose()
                ''------------------
                sqlText = ""
                ' Offers only note types that are used by notes on this project. fp_FillGridNotes
                ' filters on the chosen item's text, not on this id.
                sqlText = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM note N"
                sqlText &= " INNER JOIN value_lists_values VLV ON N.pref_note_type_id = VLV.vl_values_id"
                sqlText &= " INNER JOIN note_project NP ON N.note_id = NP.note_id"
                sqlText &= " WHERE NP.project_id='" & _ProjId & "'"
                sqlText &= " AND N.ol_client_id = 1"
                sqlText &= " ORDER BY VLV.description ASC"
                objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
                objRow = objTable.NewRow
                objRow(1) = System.Guid.Empty
                objRow(0) = ""
                objTable.Rows.InsertAt(objRow, 0)
                ddlLogType.DataSource = objTable
                ddlLogType.Items.Add("")
                ddlLogType.DataTextField = "description"
                ddlLogType.DataValueField = "vl_values_id"
                ddlLogType.DataBind()
                objTable.Dispose()
                ''-------------------------------------------------
            End If


            If _Log = "All" Or _Log = "Submittals" Then
                sqlText = ""
                ' Submittal types used in this project. The value field is the submittal's own
                ' submittal_type_id, which fp_FillGridSubmitals compares directly.
                sqlText = "SELECT DISTINCT VLV.description,S.submittal_type_id FROM submittal S INNER JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id WHERE SP.project_id = '" & _ProjId + "' AND S.ol_client_id = 1 ORDER BY VLV.description ASC;"
                objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
                objRow = objTable.NewRow
                objRow(1) = System.Guid.Empty
                objRow(0) = ""
                objTable.Rows.InsertAt(objRow, 0)
                ddlFilterSubmittalType.DataSource = objTable
                ddlFilterSubmittalType.DataTextField = "description"
                ddlFilterSubmittalType.DataValueField = "submittal_type_id"
                ddlFilterSubmittalType.DataBind()
                objTable.Dispose()
                ''-----------------------------------
                sqlText = ""
                ' Statuses that submittals in this project currently hold.
                sqlText = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM submittal S INNER JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN value_lists_values VLV ON S.status_id = VLV.vl_values_id WHERE SP.project_id = '" & _ProjId + "'  AND S.ol_client_id = 1 ORDER BY VLV.description ASC;"
                objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
                objRow = objTable.NewRow
                objRow(1) = System.Guid.Empty
                objRow(0) = ""
                objTable.Rows.InsertAt(objRow, 0)
                ddlFilterSubmittalStatus.DataSource = objTable
                ddlFilterSubmittalStatus.DataTextField = "description"
                ddlFilterSubmittalStatus.DataValueField = "vl_values_id"
                ddlFilterSubmittalStatus.DataBind()
                ddlFilterSubmittalStatus.Dispose()
            End If

            If _Log = "All" Or _Log = "Drawings" Then
                sqlText = ""
                ' Users who created drawings in this project. The selected value is matched
                ' against D.created_by_id in fp_FillGridDrawings.
                sqlText = "SELECT DISTINCT U.clc_user_name , D.created_by_id  FROM drawing D INNER JOIN [user_table] U ON D.created_by_id = U.user_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE DP.project_id = '" & _ProjId & "' AND D.ol_client_id = 1 ORDER BY u.clc_user_name ASC;"
                objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
                objRow = objTable.NewRow
                objRow(1) = System.Guid.Empty
                objRow(0) = ""
                objTable.Rows.InsertAt(objRow, 0)
                ddlDrwingBy.DataSource = objTable
                ddlDrwingBy.DataTextField = "clc_user_name"
                ddlDrwingBy.DataValueField = "created_by_id"
                ddlDrwingBy.DataBind()
                ddlDrwingBy.Dispose()
                ''-------------------------------------------------
                sqlText = ""
                ' Statuses that drawings in this project currently hold.
                sqlText = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id INNER JOIN value_lists_values VLV ON D.status_id = VLV.vl_values_id WHERE DP.project_id = '" & _ProjId & "' AND D.ol_client_id = 1 ORDER BY VLV.description ASC;"
                objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
                objRow = objTable.NewRow
                objRow(1) = System.Guid.Empty
                objRow(0) = ""
                objTable.Rows.InsertAt(objRow, 0)
                ddlDrawingStatus.DataSource = objTable
                ddlDrawingStatus.DataTextField = "description"
                ddlDrawingStatus.DataValueField = "vl_values_id"
                ddlDrawingStatus.DataBind()
                ddlDrawingStatus.Dispose()
            End If

            ' This RFI status query is built outside the _Log checks, so it runs on every call. An
            ' empty project id switches the condition to RP.project_id is NULL instead of
            ' comparing with an empty string.
            sqlText = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM rfi R INNER JOIN rfi_project RP ON R.rfi_id = RP.rfi_id INNER JOIN value_lists_values VLV ON R.status_id = VLV.vl_values_id WHERE R.ol_client_id = 1 "
            If _ProjId <> "" Then
                sqlText &= "AND RP.project_id = '" & _ProjId & "' "
            Else
                sqlText &= "AND RP.project_id is NULL "
            End If
            sqlText &= "ORDER BY VLV.description ASC;"

            objTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
            objRow = objTable.NewRow
            ' Here the text column is set before the id column, but the blank row is the same as
            ' in the other lists.
            objRow(0) = ""
            objRow(1) = System.Guid.Empty
            objTable.Rows.InsertAt(objRow, 0)
            ddlRfiStatus.Items.Add("")
            ddlRfiStatus.DataSource = objTable
            ddlRfiStatus.DataTextField = "description"
            ddlRfiStatus.DataValueField = "vl_values_id"
            ddlRfiStatus.DataBind()
            objTable.Dispose()

        Catch ex As Exception
        End Try
    End Sub

#Region "Notes"

    ''' <summary>
    ''' Builds the notes query from the project id, then appends conditions in this order: the
    ''' own-notes-only right, the date range, the creator, the type, and the sort. It binds the
    ''' result, hands the same table to Search, and resets the entry date and time boxes. A failed
    ''' bind steps back one page.
    ''' </summary>
    Private Sub fp_FillGridNotes()
        Try
            Dim _Project_Id As String = Session("pid").ToString
            Dim sqlText As String = "SELECT  n.note_id,n.create_date," _
                    & "right(convert(varchar,n.create_date,100),7) as create_Time,n.created_by_id,ut.clc_user_name, " _
                    & "n.clc_note_type,n.clc_contact_name,convert(nvarchar,n.note_comment)as note_comment,vlv.description from note n " _
                    & "LEFT OUTER JOIN [user_table] ut on n.created_by_id=ut.user_id " _
                    & "LEFT OUTER JOIN note_project np on n.note_id=np.note_id " _
                    & "INNER JOIN project p ON np.project_id=p.project_id " _
                    & "Left Outer Join value_lists_values vlv on vlv.vl_values_id=n.pref_note_type_id " _
                    & "WHERE np.project_id='" & _Project_Id & "'"
            ' A "0" at position 38 limits the grid to notes created by the current user.
            If Session("ProjectSec")(38) = "0" Then
                sqlText &= " AND n.created_by_id='" & Session("gs_user_id").ToString() & "'"
            End If
            ' The date range applies only when both boxes are filled; a single filled box is
            ' ignored. BETWEEN makes both end days inclusive.
            If txtLogFrom.Text <> String.Empty AndAlso txtLogTo.Text <> String.Empty Then
                Dim FrmDate As String
                Dim ToDate As String
                Dim FrmtDt As Date
                Dim ToDt As Date
                ' Both dates are turned into zero-padded yyyy/mm/dd text to match SQL Server's
                ' CONVERT style 111, because the comparison is on text. Padding matters: month 4
                ' becomes "04" and sorts before "10", whereas "4" would sort after "10".
                FrmtDt = gf_ConvertToSystemDate(txtLogFrom.Text)
                FrmDate = Year(FrmtDt) & "/" & Month(FrmtDt).ToString("00") & "/" & Day(FrmtDt).ToString("00")
                ToDt = gf_ConvertToSystemDate(txtLogTo.Text)
                ToDate = Year(ToDt) & "/" & Month(ToDt).ToString("00") & "/" & Day(ToDt).ToString("00")

                sqlText &= " AND convert(varchar(50),N.create_date,111) BETWEEN '" & FrmDate & "' AND '" & ToDate & "'"
            End If
            ' The blank first item added by fp_fillCombo has empty text, so choosing it skips this
            ' filter. Quotes in the value are doubled before it is embedded.
            If ddlCreatedBy.SelectedItem.Text <> "" Then
                sqlText &= " AND N.created_by_id = '" & ddlCreatedBy.SelectedItem.Value.Replace("'", "''") & "'"
            End If
            ' Matches the selected type's display text against the note's stored clc_note_type,
            ' which bt_add_Click fills from txtType.
            If ddlLogType.SelectedItem.Text <> "" Then

                sqlText &= " AND N.clc_note_type = '" & ddlLogType.SelectedItem.Text.Replace("'", "''") & "'"

            End If
            ' Holds an expression such as "description ASC", set either by fp_getGridSortOrder or
            ' by fp_Sort.
            If Me.ViewState("sortNotesBy") IsNot Nothing Then
                sqlText += "ORDER By " & ViewState("sortNotesBy") & ""
            End If
            Dim dt As New DataTable
            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
            grid.DataSource = dt
            grid.DataBind()
            ' The same DataTable that feeds the grid is passed to Search.SearchedDataTable.
            Search.SearchedDataTable = dt
            ' On every fill, the entry date and time boxes are reset to Session("ClientDate") when
            ' it exists, otherwise to the server clock. The "hh:mm tt" format gives 12-hour time,
            ' for example "02:05 PM".
            If Not Session("ClientDate") Is Nothing Then
                txt_date_Entry.Text = Session("ClientDate").Date
            Else
                txt_date_Entry.Text = Date.Now
            End If
            If Not Session("ClientDate") Is Nothing Then
                txt_Start.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
            Else
                txt_Start.Text = (TimeOfDay.ToString("hh:mm tt"))
            End If
        Catch ex As Exception
            ' DataGrid throws when CurrentPageIndex points past the last page, for example after
            ' the only row of the last page is removed. This moves back one page and rebinds the
            ' DataSource already assigned. On page 0 the error is simply swallowed.
            If (grid.CurrentPageIndex > 0) Then
                grid.CurrentPageIndex -= 1
                grid.DataBind()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the notes fill, but for submittals. It also copies the project id into
    ''' hdnProjectIDForSBMTL for client use.
    ''' </summary>
    Private Sub fp_FillGridSubmitals()
        Try
            Dim _Project_Id As String = Session("pid").ToString
            hdnProjectIDForSBMTL.Value = _Project_Id
            ' DISTINCT applies to the whole selected row, not only submittal_id. A submittal
            ' therefore appears once for each distinct combination of the joined event columns.
            Dim sqlText As String = "SELECT  DISTINCT(S.submittal_id), S.created_by_id, E.event_date,E.clc_eventstatus,VLV.description as Type,VLV2.description as status,S.submittal_nr,S.clc_event_description, S.submittal_type_id, S.csi_nr, E.description, S.status_id, "
            sqlText &= "S.status_date, S.received_date, "
            sqlText &= "S.date_returned "
            sqlText &= "FROM submittal S "
            sqlText &= "INNER JOIN submittal_project SP "
            sqlText &= "ON S.submittal_id = SP.submittal_id "
            sqlText &= "LEFT JOIN event E ON S.submittal_id = E.submittal_id "
            sqlText &= "LEFT JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id "
            sqlText &= "LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id "
            sqlText &= "WHERE SP.project_id='" & _Project_Id & "' "
            sqlText &= "AND S.ol_client_id =1 "
            ' A "0" at position 50 shows only submittals created by the current user.
            If Session("ProjectSec")(50) = "0" Then
                sqlText &= "AND S.created_by_id='" & Session("gs_user_id").ToString() & "' "
            End If
            ' Unlike the notes fill, the dates here are not padded, and they are compared against
            ' the status_date column itself rather than against formatted text. Each date string
            ' is converted three times, once each for year, month and day.
            If txtFilterSubmittalFrom.Text <> String.Empty AndAlso txtFilterSubmittalTo.Text <> String.Empty Then
                Dim FrmDate As String
                Dim ToDate As String
                FrmDate = Year(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalFrom.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalFrom.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalFrom.Text))
                ToDate = Year(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalTo.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalTo.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalTo.Text))
                sqlText &= "AND S.status_date BETWEEN '" & FrmDate & "' AND '" & ToDate & "'"
            End If
            ' A blank text means "any status". Otherwise the selected id is compared with
            ' S.status_id.
            If ddlFilterSubmittalStatus.SelectedItem.Text <> "" Then
                sqlText &= "AND S.status_id = '" & ddlFilterSubmittalStatus.SelectedItem.Value.Replace("'", "''") & "' "
            End If
            If ddlFilterSubmittalType.SelectedItem.Text <> "" Then
                sqlText &= "AND S.submittal_type_id = '" & ddlFilterSubmittalType.SelectedItem.Value.Replace("'", "''") & "' "
            End If
            ' The sort expression comes from fp_getGridSortOrder or from
            ' gridsubmitals_SortCommand.
            If Me.ViewState("sortSubmittalsBy") IsNot Nothing Then
                sqlText += "ORDER By " & ViewState("sortSubmittalsBy") & ""
            End If
            '----------------------------------------------------------------------------------------------------
            Dim dt As New DataTable
            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
            gridsubmitals.DataSource = dt
            gridsubmitals.DataBind()
        Catch ex As Exception
            ' Same page-step-back recovery as the notes grid.
            If (gridsubmitals.CurrentPageIndex > 0) Then
                gridsubmitals.CurrentPageIndex = gridsubmitals.CurrentPageIndex - 1
                gridsubmitals.DataBind()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the drawings grid for the project, applying the own-only right, the issue-date range,
    ''' status, creator and sort.
    ''' </summary>
    Private Sub fp_FillGridDrawings()

        Try
            Dim _Project_Id As String = Session("pid").ToString
            Dim sqlText As String
            sqlText = "SELECT D.drawing_id, D.drawing_nr, D.clc_project_number,D.clc_project_name,D.create_date,D.latest_revision," _
                        & " D.title,D.created_by_id, D.status_id,VLV.description, D.date_issued,D.comments,D.clc_project_name_full," _
                        & "D.status_id,ut.clc_user_name FROM drawing D" _
                        & " INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id" _
                        & " LEFT OUTER JOIN [user_table] ut on D.created_by_id=ut.user_id" _
                        & " LEFT JOIN value_lists_values VLV ON D.status_id=VLV.vl_values_id" _
                        & " WHERE D.ol_client_id =1" _
                        & " AND DP.project_id = '" & Session("pid") & "'"
            ' A "0" at position 44 restricts the grid to the current user's drawings.
            If Session("ProjectSec")(44) = "0" Then
                sqlText &= " AND D.created_by_id='" & Session("gs_user_id").ToString() & "'"
            End If
            ' Filters on date_issued. Both boxes must be filled, as with the other grids.
            If txtFilterDrawingFrom.Text <> String.Empty AndAlso txtFilterDrawingTo.Text <> String.Empty Then
                Dim FrmDate As String
                Dim ToDate As String
                FrmDate = Year(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingFrom.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingFrom.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingFrom.Text))
                ToDate = Year(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingTo.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingTo.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingTo.Text))
                sqlText &= " AND D.date_issued BETWEEN '" & FrmDate & "' AND '" & ToDate & "'"
            End If
            ' A blank selection skips the filter. The status id and creator id are compared as
            ' quoted values.
            If ddlDrawingStatus.SelectedItem.Text <> "" Then
                sqlText &= " AND D.status_id = '" & ddlDrawingStatus.SelectedItem.Value.Replace("'", "''") & "'"
            End If
            If ddlDrwingBy.SelectedItem.Text <> "" Then
                sqlText &= " AND D.created_by_id = '" & ddlDrwingBy.SelectedItem.Value.Replace("'", "''") & "'"
            End If

            ' The sort expression is set by fp_getGridSortOrder or by gridDrawing_SortCommand.
            If Me.ViewState("sortDrawingsBy") IsNot Nothing Then
                sqlText += "ORDER By " & ViewState("sortDrawingsBy") & ""
            End If
            '----------------------------------------------------------------------------------------------------
            Dim dt As New DataTable
            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
            gridDrawing.DataSource = dt
            gridDrawing.DataBind()
        Catch ex As Exception
            If (gridDrawing.CurrentPageIndex > 0) Then
                gridDrawing.CurrentPageIndex -= 1
                gridDrawing.DataBind()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the RFI grid. It also computes Days_Overdue in SQL, which gridRFI_ItemDataBound
    ''' colours.
    ''' </summary>
    Private Sub fp_FillGridRFI()
        Try
            Dim _Project_Id As String = Session("pid").ToString.Trim()
            ' DATEDIFF(day, GETDATE(), clc_due_date) is the due date minus today. An RFI due 3
            ' days ago gives -3, and one due in 5 days gives 5. Returned RFIs get NULL, so their
            ' label stays empty.
            Dim sqlText As String = "SELECT  r.rfi_id,r.date_received,r.clc_due_date," _
                        & "r.date_returned,ut.clc_user_name,r.created_by_id, " _
                        & "r.rfi_number,vlv.description as status," _
                        & "cast(r.description as nvarchar(max)) AS description, " _
                        & "CASE WHEN date_returned IS NULL THEN DATEDIFF(day, GETDATE(), clc_due_date) ELSE NULL END AS 'Days_Overdue' from rfi r " _
                        & "LEFT OUTER JOIN [user_table] ut on r.created_by_id = ut.user_id  " _
                        & "LEFT OUTER join rfi_project rp on r.rfi_id = rp.rfi_id " _
                        & "INNER join value_lists_values vlv on r.status_id = vlv.vl_values_id " _
                        & "WHERE rp.project_id='" & _Project_Id & "'"
            ' A "0" at position 56 shows only the current user's RFIs.
            If Session("ProjectSec")(56) = "0" Then
                sqlText &= " AND r.created_by_id='" & Session("gs_user_id").ToString() & "'"
            End If
            ' Padded yyyy/mm/dd text is compared with clc_due_date converted by style 111, the
            ' same way the notes fill compares dates.
            If txtFilterRFIFrom.Text <> String.Empty AndAlso txtFilterRFITo.Text <> String.Empty Then
                Dim FrmDate As String
                Dim ToDate As String
                Dim FrmtDt As Date
                Dim ToDt As Date
                FrmtDt = gf_ConvertToSystemDate(txtFilterRFIFrom.Text)
                FrmDate = Year(FrmtDt) & "/" & Month(FrmtDt).ToString("00") & "/" & Day(FrmtDt).ToString("00")
                ToDt = gf_ConvertToSystemDate(txtFilterRFITo.Text)
                ToDate = Year(ToDt) & "/" & Month(ToDt).ToString("00") & "/" & Day(ToDt).ToString("00")
                sqlText &= " AND CONVERT(varchar(50),r.clc_due_date,111) BETWEEN '" & FrmDate & "' AND '" & ToDate & "'"
            End If
            If ddlRfiStatus.SelectedItem.Text <> "" Then
                sqlText &= " AND r.status_id = '" & ddlRfiStatus.SelectedItem.Value.Replace("'", "''") & "'"
            End If

            ' The sort expression is set by fp_getGridSortOrder or by gridRFI_SortCommand.
            If Me.ViewState("sortRFIBy") IsNot Nothing Then

                sqlText += "ORDER By " & ViewState("sortRFIBy") & ""

            End If
            Dim dt As New DataTable
            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)
            gridRFI.DataSource = dt
            gridRFI.DataBind()
            ' The table is disposed only after DataBind has copied the rows into the grid.
            dt.Dispose()

        Catch ex As Exception
            If (gridRFI.CurrentPageIndex > 0) Then
                gridRFI.CurrentPageIndex -= 1
                gridRFI.DataBind()
            End If
        End Try
    End Sub

    ''--------------------------------------end-----------------------------------

    Private Sub grid_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grid.DeleteCommand


        ' Cells(0) holds the note id. fp_CanDelete rechecks the delete rights at positions 36 and
        ' 37 on the server, because the client onclick only shows a message. A bad id or a failed
        ' delete is swallowed.
        Try
            Dim pid As Guid = Guid.Parse(Session("pid"))
            Dim nid As Guid = Guid.Parse(e.Item.Cells(0).Text)
            If Not fp_CanDelete("SELECT created_by_id FROM note WHERE note_id='" & nid.ToString & "'", 36, 37) Then Exit Sub
            Dim objNote As New note
            Dim objNoteCnt As New note_contact
            Dim objNoteProj As New note_project

            ' The note row is deleted first, then its contact links, then its link to this
            ' project.
            objNote.Delete_note(nid)
            objNoteCnt.Delete_note_contact(nid, Guid.Parse(Session("gs_user_id")))
            objNoteProj.Delete_note_project(nid, pid.ToString)

            ' After refilling, a grid with a single page is forced back to page 0 and filled
            ' again, so it does not remain on a higher page index.
            fp_FillGridNotes()
            If grid.PageCount = 1 Then
                grid.CurrentPageIndex = 0
                fp_FillGridNotes()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub grid_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grid.PageIndexChanged
        Try
            ' Set the new page before refilling, because the fill binds whatever page
            ' CurrentPageIndex points to.
            grid.CurrentPageIndex = e.NewPageIndex
            fp_FillGridNotes()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Empty handler; selecting a row does nothing on the server.
    ''' </summary>
    Protected Sub grid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Creates a note with three rows that share one new note_id: the note, its contact link and
    ''' its project link. Any parse or insert failure shows the save-error alert.
    ''' </summary>
    Protected Sub bt_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_add.Click

        Try
            Dim _Project_Id As String = Session("pid").ToString

            Dim create_dt As Date
            Dim objNote As New note
            '------------------------------------------------------------
            objNote.clc_project_id = Guid.Parse(_Project_Id)
            objNote.note_id = Guid.NewGuid
            ' With no start time, the entry date is combined with the current server time of day.
            ' Otherwise the entry date and the typed time, such as "02:05 PM", are joined and
            ' parsed into one Date.
            If (txt_Start.Text = "") Then
                create_dt = gf_ConvertToSystemDate(txt_date_Entry.Text)
                objNote.create_date = (create_dt & " " & TimeOfDay)
            Else
                create_dt = (gf_ConvertToSystemDate(txt_date_Entry.Text) & " " & txt_Start.Text)
                objNote.create_date = create_dt
            End If
            objNote.created_by_id = Guid.Parse(Session("gs_user_id"))
            ' HiddenType holds the id of the note type picked in txtType. If it is empty,
            ' Guid.Parse throws before any insert runs, so nothing is saved.
            objNote.pref_note_type_id = Guid.Parse(HiddenType.Value)
            objNote.note_comment = txtDescription.Text.Trim()
            objNote.ol_client_id = 1
            objNote.modify_date = gf_ConvertToSystemDate(Date.Now)
            objNote.modified_by_id = Guid.Parse(Session("gs_user_id"))

            objNote.clc_project_name = Session("pname").ToString
            objNote.clc_project_number = Session("pnum").ToString
            objNote.clc_project_id = Guid.Parse(Session("pid").ToString)
            objNote.clc_project_name_full = Session("pnum").ToString + " " + Session("pname").ToString
            ' The typed type text is stored as clc_note_type, which the ddlLogType filter later
            ' matches by text.
            objNote.clc_note_type = txtType.Text

            '------------------------------------------------------------
            Dim objNoteCnt As New note_contact
            objNoteCnt.note_contact_id = Guid.NewGuid
            objNoteCnt.note_id = objNote.note_id
            ' A contact is linked only when a name is present. The id comes from
            ' Hidden_Contact_Name, which Page_Load presets to the project's default contact.
            If Not txt_Contact_Name.Text.Trim() = "" Then
                objNoteCnt.contact_id = Guid.Parse(Hidden_Contact_Name.Value)
                objNote.clc_contact_name = txt_Contact_Name.Text

            End If

            ' The contact and project link rows take ol_client_id from Session("gs_ol_client"),
            ' while the note itself uses 1.
            objNoteCnt.ol_client_id = Session("gs_ol_client")
            '------------------------------------------------------------
            Dim objNoteProj As New note_project
            objNoteProj.note_project_id = Guid.NewGuid
            objNoteProj.note_id = objNote.note_id
            objNoteProj.project_id = Guid.Parse(_Project_Id)
            objNoteProj.ol_client_id = Session("gs_ol_client")
            '------------------------------------------------------------
            objNote.Insert_note()
            '-----------------------------------------------------------
            objNoteCnt.Insert_note_contact()
            '------------------------------------------------------------
            objNoteProj.Insert_note_project()
            '------------------------------------------------------------
            fp_FillGridNotes()
            ' By this point the note, contact link and project link have been inserted in that
            ' order, and the grid has been refilled. Clearing runs after the fill because the fill
            ' sets txt_Start to the current time; clearing leaves it empty instead.
            clear_ctrls_notes()
            ' Rebuilds the notes filter lists so a new creator or type becomes selectable. The RFI
            ' status list is rebuilt as well.
            fp_fillCombo("Notes")
        Catch ex As Exception
            fp_ShowError("The note could not be saved.")
        End Try

    End Sub

    ''' <summary>
    ''' Wires the three autocomplete boxes. On key-up and on focus, a value containing "[" is
    ''' cleared, then GetItems is called with the session key that fillAjaxSessions filled.
    ''' autocomplete="off" suppresses the browser's own suggestions.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Try
            txtType.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Note_Description_ajax',false)")
            txtType.Attributes.Add("autocomplete", "off")
            txtType.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Note_Description_ajax',false);")

            txt_Contact_Name.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contact_ajax',false)")
            txt_Contact_Name.Attributes.Add("autocomplete", "off")
            txt_Contact_Name.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contact_ajax',false);")


            txtstatus.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'DrawingStatus_ajax',false)")
            txtstatus.Attributes.Add("autocomplete", "off")
            txtstatus.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'DrawingStatus_ajax',false);")

            ' Applies the date format to the note entry date box.
            AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, _
           txt_date_Entry)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs after the control events, so attributes are added to the response after any add or
    ''' delete has been handled.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            fp_AddAttributes()
            ' A "0" at position 41 makes the add-drawing button show a security message and return
            ' false, which cancels the postback. Otherwise, the result of IsValidTime('txt_Start')
            ' decides whether the button posts.
            If Session("ProjectSec")(41) = "0" Then
                btnAddDrawing.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Create Drawings', 'Drawings'); return false;")
            Else
                btnAddDrawing.Attributes.Add("OnClick", "javascript: return IsValidTime('txt_Start')")
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The date filter needs both boxes, so the refresh is tied to the To box.
    ''' </summary>
    Protected Sub txtLogTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogTo.TextChanged
        Try

            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub ddlLogType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlLogType.SelectedIndexChanged
        Try
            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid.SortCommand
        fp_Sort(e)
    End Sub

    ''' <summary>
    ''' Works out the notes sort expression, styles the column headers, saves the choice for this
    ''' user, and refills the grid. fs_LastSortField and fs_LastSortOrder are shared with the other
    ''' three grids' sort handlers, so the toggle depends on the last sort in any grid.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        ' Clicking the same field again flips between ASC and DESC. A new field starts at DESC.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortByNotes") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim sortString As String
        ' The header CSS class then overrides the toggle: NoSort or ASC becomes DESC, DESC becomes
        ' ASC, and every other sortable column is reset to NoSort. The loop starts at column 1, so
        ' column 0 is never examined.
        For col As Integer = 1 To grid.Columns.Count - 1
            If Not grid.Columns(col).SortExpression = "" Then
                If e.SortExpression = grid.Columns(col).SortExpression Then
                    If grid.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
                    ElseIf grid.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
                    ElseIf grid.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sortString = col & "|" & "gridHeaderSortASC"
                        ViewState("sortByNotes") = e.SortExpression.ToString & " ASC"
                    Else
                        grid.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next col

        ' Saves "column|cssClass|expression", for example "2|gridHeaderSortDESC|create_date DESC",
        ' under "ProjectNotesSortOrder|userId". fp_getGridSortOrder splits it back on a later
        ' first load. If no column matched, sortString stays empty and the saved text begins with
        ' "|".
        Dim s, s1 As String
        s = "ProjectNotesSortOrder" + "|" + Session("gs_user_Id").ToString
        s1 = sortString + "|" & ViewState("sortByNotes")
        gf_WriteSettings("", s, s1)

        ' fp_FillGridNotes reads sortNotesBy rather than sortByNotes. Copying the value across is
        ' what makes the new order reach the SQL.
        ViewState("sortNotesBy") = ViewState("sortByNotes")
        fp_FillGridNotes()

    End Sub
    ''' <summary>
    ''' Adds header tooltips and, for each data row, sets the delete and edit icons to either a
    ''' security message or the real action, based on the row creator and the rights string.
    ''' </summary>
    Protected Sub grid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Integer
            For i = 0 To grid.Columns.Count - 1
                Dim sToolTip As String = "Sort by " & grid.Columns(i).HeaderText
                e.Item.Cells(i).ToolTip = sToolTip
            Next i
        End If
        ' Every row other than the header and footer is handled here.
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            Dim nID As String = e.Item.Cells(0).Text
            ' hdnuserid holds the note's creator. Delete is refused for your own note when
            ' position 36 is "0", and for another user's note when position 37 is "0". For
            ' example, with 36 = "0" and 37 = "1", your own rows show the message while other
            ' users' rows ask for confirmation.
            If (Session("ProjectSec")(36) = "0" And Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnuserid"), HiddenField).Value) Or _
               (Session("ProjectSec")(37) = "0" And Not Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnuserid"), HiddenField).Value) Then


                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Notes','Notes');return false;")

            Else
                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this note?')")

            End If


            ' Positions 39 and 40 govern viewing own and others' notes. When viewing is allowed,
            ' the icon opens ProjectNotesDetailview in a popup with the note id and creator id.
            If (Session("ProjectSec")(39) = "0" And Session("gs_user_id") = (DirectCast(e.Item.FindControl("hdnuserid"), HiddenField).Value)) Or _
               (Session("ProjectSec")(40) = "0" And Not Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnuserid"), HiddenField).Value) Then


                DirectCast(e.Item.FindControl("btnEditNote"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Notes ','Notes');return false;")

            Else
                DirectCast(e.Item.FindControl("btnEditNote"), Image).Attributes.Add("onclick", "window.open('ProjectNotesDetailview.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Notes&noteID=" + nID + "&createUserID=" + DirectCast(e.Item.FindControl("hdnuserid"), HiddenField).Value + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1145,left=80,top=10');")
            End If
        End If
    End Sub

#End Region '//Notes

    ''' <summary>
    ''' Refreshes only the notes grid.
    ''' </summary>
    Protected Sub btndopostback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btndopostback.Click

        fp_FillGridNotes()

    End Sub
    ''-------------------------------------------------------------------------
    ''******For Submittals Datagrid******


    Private Sub gridsubmitals_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridsubmitals.DeleteCommand
        ' Checks delete rights at positions 48 and 49 through fp_CanDelete. It then removes the
        ' submittal, its project link, its status history, its contacts and its events, and
        ' refills the grid. Any failure is swallowed.
        Try
            Dim _Project_Id As Guid = Guid.Parse(Session("pid"))
            Dim _SubmittalID As Guid = Guid.Parse(e.Item.Cells(0).Text)
            If Not fp_CanDelete("SELECT created_by_id FROM submittal WHERE submittal_id='" & _SubmittalID.ToString & "'", 48, 49) Then Exit Sub
            Dim sqlText As String

            Dim objSubmittal As New submittal
            Dim objSubmittalProj As New submittal_project
            ' The submittal row goes first. Its project link is then found by submittal_id, so
            ' that lookup does not depend on the submittal row.
            objSubmittal.Delete_submittal(_SubmittalID)

            sqlText = "SELECT submittal_project_id FROM submittal_project WHERE submittal_id='" + _SubmittalID.ToString + "' "
            sqlText = gf_ExecuteQueryScalar(sqlText, System.Web.HttpContext.Current.Session("cnGlobal"))
            ' An empty result means no project link was found, so no link delete is attempted.
            If Not (sqlText = "") Then
                objSubmittalProj.Delete_submittal_project(Guid.Parse(sqlText))
            End If

            Dim objSubmittal_Status_History As New submittal_status_history
            objSubmittal_Status_History.Delete_submittal_status_history(_SubmittalID)
            Dim objsubmittal_contact As New submittal_contact
            objsubmittal_contact.Delete_submittal_contact_By_SubmittalID(_SubmittalID)

            ''--------------------------------using event class to delete recursive----------
            sqlText = "SELECT event_id FROM event WHERE submittal_id='" + _SubmittalID.ToString + "';"

            Dim ds As New DataTable
            ds = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sqlText)

            ' Each event tied to the submittal is removed through clsEvents.DeleteEntry, one event
            ' id at a time.
            If Not ds Is Nothing Then
                If ds.Rows.Count > 0 Then
                    Dim objevents As New clsEvents
                    For i As Integer = 0 To ds.Rows.Count - 1
                        objevents.DeleteEntry(ds.Rows(i).Item("event_id"))
                    Next
                End If
            End If

            fp_FillGridSubmitals()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets header tooltips, then sets the edit and delete icons per row from the creator id and
    ''' the rights string.
    ''' </summary>
    Private Sub gridsubmitals_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridsubmitals.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Integer
            For i = 0 To gridsubmitals.Columns.Count - 1
                Dim sToolTip As String = "Sort by " & gridsubmitals.Columns(i).HeaderText
                e.Item.Cells(i).ToolTip = sToolTip
            Next i
        End If
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            Dim nID As String = e.Item.Cells(0).Text
            ' The creator id is read from the twelfth cell, so the grid's column layout fixes this
            ' index.
            Dim createUserID As String = e.Item.Cells(11).Text
            ' Positions 51 and 52 govern opening own and others' submittals. When allowed, the
            ' icon opens ProjectSubmittalDetailview with the submittal id and creator id.
            If (Session("ProjectSec")(51) = "0" And (Session("gs_user_id").ToString = createUserID)) Or (Session("ProjectSec")(52) = "0" And Session("gs_user_id").ToString <> createUserID) Then
                DirectCast(e.Item.FindControl("cmd_EditSubmittal"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittal','Submittal');return false;")
            Else
                DirectCast(e.Item.FindControl("cmd_EditSubmittal"), Image).Attributes.Add("onclick", "window.open('ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Submitals&submittalID=" + nID + "&createUserID=" + createUserID + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=762,width=1130,left=80,top=10');")

            End If
            ' Positions 48 and 49 govern delete. The message text says "Personal" whenever
            ' position 48 is "0", and "Others" otherwise.
            If (Session("ProjectSec")(48) = "0" And Session("gs_user_id") = createUserID) Or (Session("ProjectSec")(49) = "0" And Not Session("gs_user_id") = createUserID) Then
                If Session("ProjectSec")(48) = "0" Then
                    DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal (Personal)','Submittal');return false;")
                Else
                    DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal (Others)','Submittal');return false;")
                End If

            Else
                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this submittal?')")
            End If

        End If
    End Sub

    ''End Submittals Datagrid********


    Private Sub gridDrawing_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDrawing.DeleteCommand


        ' Checks delete rights at positions 42 and 43, deletes the drawing, then deletes its
        ' project link found by drawing_id. Failures are swallowed.
        Try
            Dim _Project_Id As Guid = Guid.Parse(Session("pid"))
            Dim _drawingID As Guid = Guid.Parse(e.Item.Cells(0).Text)
            If Not fp_CanDelete("SELECT created_by_id FROM drawing WHERE drawing_id='" & _drawingID.ToString & "'", 42, 43) Then Exit Sub
            Dim sqlText As String
            Dim objdrawing As New drawing
            Dim objdrawproj As New drawing_project
            objdrawing.Delete_drawing(_drawingID)

            sqlText = "SELECT drawing_project_id FROM drawing_project " _
                            & "WHERE drawing_id='" & _drawingID.ToString + "' "
            sqlText = gf_ExecuteQueryScalar(sqlText, System.Web.HttpContext.Current.Session("cnGlobal"))
            ' An empty scalar means the drawing had no project link.
            If Not (sqlText = "") Then
                objdrawproj.Delete_drawing_project(Guid.Parse(sqlText), "")
            End If

            fp_FillGridDrawings()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Header tooltips here use each cell's text, unlike the notes and submittals grids, which use
    ''' the column HeaderText.
    ''' </summary>
    Private Sub gridDrawing_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDrawing.ItemDataBound


        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Integer
            For i = 0 To gridDrawing.Columns.Count - 1
                Dim sToolTip As String = "Sort by " & e.Item.Cells(i).Text
                e.Item.Cells(i).ToolTip = sToolTip
            Next i
        End If
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            Dim nID As String = e.Item.Cells(0).Text
            Dim createUserID As String = ""
            ' Positions 45 and 46 govern editing own and others' drawings. When both are "0", the
            ' message names the personal right. The variable createUserID is reused here to hold
            ' the message text.
            If (Session("ProjectSec")(45) = "0" And Session("gs_user_id") = (DirectCast(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value)) Or _
                (Session("ProjectSec")(46) = "0" And Not Session("gs_user_id") = (DirectCast(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value)) Then
                If Session("ProjectSec")(45) = "0" Then
                    createUserID = "Edit Drawings (Personal)"
                ElseIf Session("ProjectSec")(46) = "0" Then
                    createUserID = "Edit Drawings (Others)"
                End If
                DirectCast(e.Item.FindControl("cmd_EditDrawing"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" + createUserID + "','Drawings');return false;")

            Else
                DirectCast(e.Item.FindControl("cmd_EditDrawing"), Image).Attributes.Add("onclick", "window.open('ProjectDrawingDetailView.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Drawing&drawingID=" + nID + "&createUserID=" + DirectCast(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=750,width=1128,left=80,top=10');")
            End If


            ' Positions 42 and 43 govern delete. The personal label is used only when the row is
            ' the user's own and position 42 is "0".
            If (Session("ProjectSec")(42) = "0" And Session("gs_user_id") = (DirectCast(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value)) Or _
                (Session("ProjectSec")(43) = "0" And Not Session("gs_user_id") = (DirectCast(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value)) Then
                If Session("ProjectSec")(42) = "0" And Session("gs_user_id") = (DirectCast(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value) Then
                    createUserID = "Delete Drawings (Personal)"
                Else
                    createUserID = "Delete Drawings (Others)"
                End If
                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" + createUserID + "','Drawings');return false;")

            Else
                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")

            End If
        End If
    End Sub

    ''' <summary>
    ''' The submittal date range needs both boxes, so only the To box triggers a refresh.
    ''' </summary>
    Protected Sub txtFilterSubmittalTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterSubmittalTo.TextChanged
        fp_FillGridSubmitals()
    End Sub
    Protected Sub ddlFilterSubmittalStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlFilterSubmittalStatus.SelectedIndexChanged
        fp_FillGridSubmitals()
    End Sub
    Protected Sub ddlFilterSubmittalType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlFilterSubmittalType.SelectedIndexChanged
        fp_FillGridSubmitals()
    End Sub
    ''' <summary>
    ''' The drawing date range needs both boxes, so only the To box triggers a refresh.
    ''' </summary>
    Protected Sub txtFilterDrawingTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterDrawingTo.TextChanged
        fp_FillGridDrawings()
    End Sub
    Protected Sub ddlDrawingStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlDrawingStatus.SelectedIndexChanged
        fp_FillGridDrawings()
    End Sub

    Protected Sub ddlRfiStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlRfiStatus.SelectedIndexChanged
        fp_FillGridRFI()
    End Sub
    Protected Sub ddlDrwingBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlDrwingBy.SelectedIndexChanged
        fp_FillGridDrawings()
    End Sub

#Region "Drawing Save"

    ''' <summary>
    ''' Inserts a drawing and then its project link, which share the new drawing_id. It then
    ''' refreshes the grid, clears the inputs and rebuilds the drawing filters. Any failure shows
    ''' the save-error alert.
    ''' </summary>
    Protected Sub btnAddDrawing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDrawing.Click
        Try
            Dim objDrawing As New drawing
            Dim objProd As New drawing_project
            With objDrawing
                .drawing_id = Guid.NewGuid
                .drawing_nr = txtdrawing_no.Text
                .ol_client_id = 1
                .create_date = gf_ConvertToSystemDate(Date.Now)
                ' The issue date is parsed from the display format. An empty or invalid box throws
                ' before Insert_drawing, so nothing is saved.
                .date_issued = gf_ConvertToSystemDate(txtdate_issued.Text)
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .clc_project_name = Session("pname")
                .clc_project_number = Session("pnum")
                .latest_revision = txtlatestrev.Text
                ' The full project name is written as "number: name", for example "1042: Library".
                .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                .title = txttitle.Text
                ' Hiddenstatus holds the status id picked in txtstatus. A missing pick throws
                ' here, before the insert runs.
                .status_id = Guid.Parse(Hiddenstatus.Value)
                .Insert_drawing()
            End With

            ' The link row is inserted only after Insert_drawing returns, because it points to
            ' that drawing_id.
            With objProd
                .drawing_project_id = Guid.NewGuid
                .drawing_id = objDrawing.drawing_id
                .project_id = Guid.Parse(Session("pid"))
                .ol_client_id = 1
                .Insert_drawing_project()
            End With

            fp_FillGridDrawings()
            clear_ctrls_drawings()
            ' Rebuilds the drawing filter lists so a new creator or status becomes selectable. The
            ' RFI status list is rebuilt too.
            fp_fillCombo("Drawings")

        Catch ex As Exception
            fp_ShowError("The drawing could not be saved.")
        End Try
    End Sub


#End Region ' //Drawing Save


    Protected Sub gridDrawing_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDrawing.PageIndexChanged
        ' Set the page before refilling, as the other paging handlers do.
        gridDrawing.CurrentPageIndex = e.NewPageIndex
        fp_FillGridDrawings()
    End Sub

    Private Sub gridsubmitals_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridsubmitals.PageIndexChanged
        gridsubmitals.CurrentPageIndex = e.NewPageIndex
        fp_FillGridSubmitals()
    End Sub

#Region "RFI GRID"
    ''' <summary>
    ''' Checks delete rights at positions 54 and 55, then removes the RFI, its event entry, its
    ''' contacts and its project link, in that order, and refills the grid. Failures are swallowed.
    ''' </summary>
    Private Sub gridRFI_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridRFI.DeleteCommand
        Try
            Dim _Project_Id As Guid = Guid.Parse(Session("pid"))
            Dim _RFIID As Guid = Guid.Parse(e.Item.Cells(0).Text)
            If Not fp_CanDelete("SELECT created_by_id FROM rfi WHERE rfi_id='" & _RFIID.ToString & "'", 54, 55) Then Exit Sub
            Dim objRF As New rfi
            Dim objeve As New clsEvents
            Dim objCnt As New rfi_contact
            Dim objProj As New rfi_project

            objRF.Delete_rfi(_RFIID)
            ' DeleteEntry receives the RFI id text from the row's first cell.
            objeve.DeleteEntry(e.Item.Cells(0).Text)
            objCnt.Delete_rfi_contact(_RFIID)
            objProj.Delete_rfi_project(_RFIID)

            fp_FillGridRFI()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets tooltips, the edit and delete icon actions, and the overdue colour for each RFI row.
    ''' </summary>
    Private Sub gridRFI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRFI.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Integer
            For i = 0 To gridRFI.Columns.Count - 1
                Dim sToolTip As String = "Sort by " & e.Item.Cells(i).Text
                e.Item.Cells(i).ToolTip = sToolTip
            Next i
        End If
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            Dim nID As String = e.Item.Cells(0).Text
            ' Positions 57 and 58 govern editing own and others' RFIs. When allowed, the icon
            ' opens ProjectRFIDetailview with the RFI id and creator id.
            If (Session("ProjectSec")(57) = "0" And Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Or _
               (Session("ProjectSec")(58) = "0" And Not Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Then

                DirectCast(e.Item.FindControl("cmd_EditRfi"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit RFI (Personal)','RFI');return false;")

            Else
                DirectCast(e.Item.FindControl("cmd_EditRfi"), Image).Attributes.Add("onclick", "window.open('ProjectRFIDetailview.aspx?Page=Project&LogPage=Project&cancel=logsTab^^RFI&RFI_ID=" + nID + "&createUserID=" + DirectCast(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=665,width=1125,left=80,top=10');")

            End If
            ' Positions 54 and 55 govern the delete icon; the same pair is rechecked by
            ' fp_CanDelete in gridRFI_DeleteCommand.
            If (Session("ProjectSec")(54) = "0" And Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Or _
               (Session("ProjectSec")(55) = "0" And Not Session("gs_user_id") = DirectCast(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Then

                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit RFI (Personal)','RFI');return false;")

            Else
                DirectCast(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")

            End If

            ' An empty label means the RFI was returned, so Days_Overdue is NULL. A negative
            ' number, such as -3 for three days past due, turns the label red.
            If Not DirectCast(e.Item.FindControl("lblOverdue"), Label).Text = "" Then
                If CDbl(DirectCast(e.Item.FindControl("lblOverdue"), Label).Text) < 0 Then
                    DirectCast(e.Item.FindControl("lblOverdue"), Label).ForeColor = System.Drawing.Color.Red
                End If
            End If
        End If

    End Sub

#End Region ' //RFI GRID


    ''' <summary>
    ''' Empties the note entry boxes after a save. The contact name and date are kept.
    ''' </summary>
    Private Sub clear_ctrls_notes()
        txt_Start.Text = ""
        txtType.Text = ""
        txtDescription.Text = ""
    End Sub

    ''' <summary>
    ''' Empties the drawing entry boxes after a save.
    ''' </summary>
    Private Sub clear_ctrls_drawings()
        txtdrawing_no.Text = ""
        txttitle.Text = ""
        txtlatestrev.Text = ""
        txtstatus.Text = ""
    End Sub

    ''' <summary>
    ''' The fixed key means only one alert is registered per response. msg is placed inside single
    ''' quotes, so it must not contain an apostrophe.
    ''' </summary>
    Private Sub fp_ShowError(ByVal msg As String)
        ClientScript.RegisterStartupScript(Me.GetType(), "fp_ShowError", "alert('" & msg & "');", True)
    End Sub

    ''' <summary>
    ''' Returns False when the user lacks the delete right for this row's owner. Convert.ToString
    ''' turns a null scalar into "", which never matches the user id. The comparison ignores case,
    ''' so GUID text in upper or lower case compares equal. Example: position 36 is "0" and the
    ''' owner is the current user, so isOwn is True and the result is False.
    ''' </summary>
    Private Function fp_CanDelete(ByVal sqlOwner As String, ByVal personalIdx As Integer, ByVal othersIdx As Integer) As Boolean
        Dim ownerId As String = Convert.ToString(gf_ExecuteQueryScalar(sqlOwner, System.Web.HttpContext.Current.Session("cnGlobal")))
        Dim isOwn As Boolean = String.Equals(ownerId, Session("gs_user_id").ToString(), StringComparison.OrdinalIgnoreCase)
        Return Not ((Session("ProjectSec")(personalIdx) = "0" And isOwn) Or (Session("ProjectSec")(othersIdx) = "0" And Not isOwn))
    End Function


    ''' <summary>
    ''' The RFI due-date range needs both boxes, so only the To box triggers a refresh.
    ''' </summary>
    Private Sub txtFilterRFITo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterRFITo.TextChanged
        Try

            fp_FillGridRFI()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The grid is refilled first so its DataSource is a fresh DataTable. The sort logic then
    ''' matches fp_Sort, using key sortBySubmittal and the shared fs_ fields. The table is rebound
    ''' through a DataView sorted by the new expression, so the order changes without a second
    ''' query. sortSubmittalsBy carries the same order into later SQL fills.
    ''' </summary>
    Private Sub gridsubmitals_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridsubmitals.SortCommand
        fp_FillGridSubmitals()
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBySubmittal") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim sortString As String
        For col As Integer = 1 To gridsubmitals.Columns.Count - 1
            If Not gridsubmitals.Columns(col).SortExpression = "" Then
                If e.SortExpression = gridsubmitals.Columns(col).SortExpression Then
                    If gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
                    ElseIf gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
                    ElseIf gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sortString = col & "|" & "gridHeaderSortASC"
                        ViewState("sortBySubmittal") = e.SortExpression.ToString & " ASC"
                    Else
                        gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridsubmitals.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next col

        ' Saved under "ProjectSubmittalsSortOrder|userId" in the same "column|cssClass|expression"
        ' form that fp_getGridSortOrder reads.
        Dim s, s1 As String
        s = "ProjectSubmittalsSortOrder" + "|" + Session("gs_user_Id").ToString
        s1 = sortString + "|" & ViewState("sortBySubmittal")
        gf_WriteSettings("", s, s1)

        ViewState("sortSubmittalsBy") = ViewState("sortBySubmittal")
        ' After a failed fill the DataSource may not be a DataTable. In that case nothing is
        ' rebound, and the new order appears on the next fill.
        Dim _dt As DataTable = TryCast(gridsubmitals.DataSource, DataTable)
        If _dt IsNot Nothing Then
            Dim dv As New DataView(_dt)
            dv.Sort = Me.ViewState("sortBySubmittal")
            gridsubmitals.DataSource = dv
            gridsubmitals.DataBind()
        End If

    End Sub


    Private Sub gridRFI_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridRFI.PageIndexChanged
        gridRFI.CurrentPageIndex = e.NewPageIndex
        fp_FillGridRFI()
    End Sub

    ''' <summary>
    ''' Same steps as the submittal sort, using sortByRfi and sortRFIBy. Because fp_FillGridRFI
    ''' disposes its table after binding, the DataView here wraps that disposed table.
    ''' </summary>
    Private Sub gridRFI_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridRFI.SortCommand
        fp_FillGridRFI()
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortByRfi") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim sortString As String
        For col As Integer = 1 To gridRFI.Columns.Count - 1
            If Not gridRFI.Columns(col).SortExpression = "" Then
                If e.SortExpression = gridRFI.Columns(col).SortExpression Then
                    If gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
                    ElseIf gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
                    ElseIf gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sortString = col & "|" & "gridHeaderSortASC"
                        ViewState("sortByRfi") = e.SortExpression.ToString & " ASC"
                    Else
                        gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridRFI.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next col

        Dim s, s1 As String
        ' Saved under "ProjectRFISortOrder|userId" in the same three-part form.
        s = "ProjectRFISortOrder" + "|" + Session("gs_user_Id").ToString
        s1 = sortString + "|" & ViewState("sortByRfi")
        gf_WriteSettings("", s, s1)

        ViewState("sortRFIBy") = ViewState("sortByRfi")
        Dim _dt As DataTable = TryCast(gridRFI.DataSource, DataTable)
        If _dt IsNot Nothing Then
            Dim dv As New DataView(_dt)
            dv.Sort = Me.ViewState("sortByRfi")
            gridRFI.DataSource = dv
            gridRFI.DataBind()
        End If

    End Sub


    ''' <summary>
    ''' Same steps as the submittal sort, using sortByDrawing and sortDrawingsBy.
    ''' </summary>
    Private Sub gridDrawing_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDrawing.SortCommand
        fp_FillGridDrawings()
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortByDrawing") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim sortString As String
        For col As Integer = 1 To gridDrawing.Columns.Count - 1
            If Not gridDrawing.Columns(col).SortExpression = "" Then
                If e.SortExpression = gridDrawing.Columns(col).SortExpression Then
                    If gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
                    ElseIf gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortString = col & "|" & "gridHeaderSortDESC"
                        ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
                    ElseIf gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sortString = col & "|" & "gridHeaderSortASC"
                        ViewState("sortByDrawing") = e.SortExpression.ToString & " ASC"
                    Else
                        gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridDrawing.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next col

        Dim s, s1 As String
        ' Saved under "ProjectDrawingsSortOrder|userId" in the same three-part form.
        s = "ProjectDrawingsSortOrder" + "|" + Session("gs_user_Id").ToString
        s1 = sortString + "|" & ViewState("sortByDrawing")
        gf_WriteSettings("", s, s1)

        ViewState("sortDrawingsBy") = ViewState("sortByDrawing")
        Dim _dt As DataTable = TryCast(gridDrawing.DataSource, DataTable)
        If _dt IsNot Nothing Then
            Dim dv As New DataView(_dt)
            dv.Sort = Me.ViewState("sortByDrawing")
            gridDrawing.DataSource = dv
            gridDrawing.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Restores one grid's saved sort on first load. It reads "pParam|userId" and splits the stored
    ''' value on "|". Element 2 becomes the ViewState sort expression, element 0 the column index
    ''' and element 1 that column's header class. For example, "3|gridHeaderSortASC|csi_nr ASC" sets
    ''' column 3's header to gridHeaderSortASC and the sort to "csi_nr ASC". An empty setting falls
    ''' back to "description ASC" and leaves the headers alone. A malformed value is swallowed,
    ''' keeping whatever was already set. An unknown pParam sets nothing.
    ''' </summary>
    Private Sub fp_getGridSortOrder(ByVal grid_name As System.Web.UI.WebControls.DataGrid, ByVal pParam As String)
        Try
            Dim iCol As Integer
            Dim s, key As String
            s = ""
            key = pParam & "|" + Session("gs_user_Id")
            s = gf_GetSettings("", key, "", "String")
            Select Case pParam
                Case "ProjectNotesSortOrder"
                    If s = "" Then
                        ViewState("sortNotesBy") = "description ASC"
                        Exit Select
                    Else
                        ViewState("sortNotesBy") = s.Split("|")(2)
                    End If
                    iCol = CInt(s.Split("|")(0))
                    grid_name.Columns(iCol).HeaderStyle.CssClass = s.Split("|")(1)
                Case "ProjectSubmittalsSortOrder"
                    If s = "" Then
                        ViewState("sortSubmittalsBy") = "description ASC"
                        Exit Select
                    Else
                        ViewState("sortSubmittalsBy") = s.Split("|")(2)
                    End If
                    iCol = CInt(s.Split("|")(0))
                    grid_name.Columns(iCol).HeaderStyle.CssClass = s.Split("|")(1)
                Case "ProjectDrawingsSortOrder"
                    If s = "" Then
                        ViewState("sortDrawingsBy") = "description ASC"
                        Exit Select
                    Else
                        ViewState("sortDrawingsBy") = s.Split("|")(2)
                    End If
                    iCol = CInt(s.Split("|")(0))
                    grid_name.Columns(iCol).HeaderStyle.CssClass = s.Split("|")(1)
                Case "ProjectRFISortOrder"
                    If s = "" Then
                        ViewState("sortRFIBy") = "description ASC"
                        Exit Select
                    Else
                        ViewState("sortRFIBy") = s.Split("|")(2)
                    End If
                    iCol = CInt(s.Split("|")(0))
                    grid_name.Columns(iCol).HeaderStyle.CssClass = s.Split("|")(1)
            End Select
        Catch ex As Exception
        End Try
    End Sub

End Class

Option Explicit On
Imports ArchiOffice
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports BQTimeLock2016Netx64
Partial Public Class DocumentsSearch
    Inherits System.Web.UI.Page

    Dim bRequestFromReport As Boolean

    ''' <summary>
    ''' Loads the Page with the required controls.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '*****************************Check Session Expirey - Start ******************************'
        If Session("ID") <> Me.Session.SessionID Then
            ' Response.End stops the request, so a mismatched session never reaches the search
            ' code.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        '*****************************Check Session Expirey - End********************************'

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try


            If Not Page.IsPostBack Then
                ' Restore the last search's control values only on first load; postbacks keep the
                ' user's input.
                Search.gf_InitilizeControlsValues(Me, "DocumentSearchControl")
            End If
            ' bRequestFromReport is a page field and is lost between requests, so it must be set
            ' on every load before the click handler reads it. The dynamic hidden field is
            ' likewise added again on every load.
            If (Search.gb_RequestFromReportCenter) Then
                bRequestFromReport = True
                Dim hModule As New System.Web.UI.WebControls.HiddenField
                hModule.ID = "requestFrom"
                hModule.Value = "report"
                pnlmain.Controls.Add(hModule)
            End If


        Catch ex As Exception

        End Try

        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub

    ''' <summary>
    ''' Set the attributes like tablename & childform to the controls on the page just before the page is rendered.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' The tablename attribute tells the search code which table each field belongs to. Fields
        ' not listed here carry no tablename.
        Dim sTableName As String = "project"
        txtproject_number_ft.Attributes.Add("tablename", sTableName)
        txtproject_name_ft.Attributes.Add("tablename", sTableName)
        sTableName = "contact"
        txtcontact_name_ft.Attributes.Add("tablename", sTableName)
        sTableName = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", sTableName)
        txtcclc_user_name_ft.Attributes.Add("tablename", sTableName)
        txtmclc_user_name_ft.Attributes.Add("tablename", sTableName)
        sTableName = "email"
        txtemail_sent_on_ft.Attributes.Add("tablename", sTableName)
        txtemail_to_ft.Attributes.Add("tablename", sTableName)
        txtemail_from_ft.Attributes.Add("tablename", sTableName)
        txtemail_cc_ft.Attributes.Add("tablename", sTableName)
        txtemail_bcc_ft.Attributes.Add("tablename", sTableName)
        txtemail_subject_ft.Attributes.Add("tablename", sTableName)
        txtemail_text_body_ft.Attributes.Add("tablename", sTableName)
        sTableName = "email_attachment"
        txtfilename_original_ft.Attributes.Add("tablename", sTableName)

        chkbx_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_ModifiedBy_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_LastViewvedBy_ActiveOnly.Attributes.Add("ignore", "true")
        'This ignore attribute inform to the ArchiSearch not to include this control info while generating the SearchedTableInfoStruct.
    End Sub


    ''' <summary>
    ''' Controlls the Search button events based on button id - fires the new search / refine search.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click

        ' This matches the ClientID, not the ID. A button rendered with a prefixed ClientID
        ' matches no case, and nothing runs.
        Select Case DirectCast(sender, Button).ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchDocuments("NEW")

            Case "BTNREDUCE"
                fp_SearchDocuments("REDUCE")

            Case "BTNEXTEND"
                fp_SearchDocuments("EXTEND")

        End Select

    End Sub

    ''' <summary>
    ''' Select / Filter the fields based on the search fields properties such as DataType.
    ''' Get the fields value which user has inputed in the search form & construct SQL statement.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SearchDocuments(pSearchType As String)

        Try
            Dim dDate As DateTime
            Dim sDate As String

            ' Dates are reformatted only when not refined. The user's culture format is turned
            ' into MM/dd/yyyy before the search code reads the text boxes.
            If Not Request.QueryString("Refined") = "true" Then
                If (txtcreate_date.Text.Trim <> "") Then
                    txtcreate_date.Text = gf_GetMeDate(AOCulture.gf_ConvertToSystemDate(txtcreate_date.Text)).ToString
                    dDate = CDate(txtcreate_date.Text)
                    sDate = dDate.ToString("MM/dd/yyyy")
                    txtcreate_date.Text = sDate
                End If
                If (txtmodify_date.Text.Trim <> "") Then
                    txtmodify_date.Text = gf_GetMeDate(AOCulture.gf_ConvertToSystemDate(txtmodify_date.Text))
                    dDate = CDate(txtmodify_date.Text)
                    sDate = dDate.ToString("MM/dd/yyyy")
                    txtmodify_date.Text = sDate
                End If
            End If

            Dim sExStr As String = ""
            ' The contact join is needed only when a contact name is given, and every search
            ' type appends it.
            If txtcontact_name_ft.Text <> "" Then

                sExStr = " LEFT JOIN document_contact dc  ON dc.document_id=Document.document_id LEFT JOIN contact  ON dc.contact_id=contact.contact_id "

            End If

            Dim sChildForm As String = ""
            If (Request.QueryString("Page") IsNot Nothing) Then
                ' Page is passed on so the list page can return to the caller.
                sChildForm = "../ListForms/DocumentList.aspx?requestFromSearch=true" & "&Page=" & Request.QueryString("Page") & ""
            Else
                sChildForm = "../ListForms/DocumentList.aspx?requestFromSearch=true"
            End If

            Dim SearchInstance As New Search
            'Relation of Document.aspx page
            SearchInstance.ListOfRelation.Add("document")
            'document_project table added in order to search by Project fields
            SearchInstance.ListOfRelation.Add("document_project")
            SearchInstance.ListOfRelation.Add("document_contact")
            SearchInstance.ListOfRelation.Add("project")
            SearchInstance.ListOfRelation.Add("contact")
            SearchInstance.ListOfRelation.Add("user_table")


            Dim SearchedAndNewQuery As String = String.Empty
            Dim dt As DataTable = Nothing

            ' Without a stored query, EXTEND and REDUCE have nothing to work on and fall back to a
            ' new search.
            If (Session("PreviousSearchQueryDoc") = Nothing) Then
                pSearchType = "NEW"
            End If

            'If Refine Search in Process
            If pSearchType = "EXTEND" Then

                'Get Session data for Previous SearchResults
                Dim dtPreviousSearchResult As DataTable = Nothing
                If Session("dtPreviousSearchTableDoc") Is Nothing Then
                    ' After a NEW search the table is cleared, so the first EXTEND or REDUCE
                    ' rebuilds it from the stored query text.
                    dtPreviousSearchResult = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDoc").ToString) 'Re-build DataTable from Fresh Search
                Else
                    dtPreviousSearchResult = DirectCast(Session("dtPreviousSearchTableDoc"), DataTable)
                End If


                dt = SearchInstance.SearchResultSet(Me, DocumentList.gs_SQL, "Document", DocumentList.gs_JoinClaus + sExStr, DocumentList.gs_WhereClaus, SearchedAndNewQuery, "EXTEND", "")

                If (Not IsNothing(dt)) Then
                    Session("PreviousSearchQueryDoc") = SearchedAndNewQuery
                    dt.Merge(dtPreviousSearchResult)
                    ' Merge without a primary key keeps both copies of a row found by both
                    ' searches. ToTable(True) keeps one row per distinct set of column values.
                    Session("dtPreviousSearchTableDoc") = dt.DefaultView.ToTable(True)  'Needed to remove Duplicate (It's very Important)
                    Search.SearchedDataTable = DirectCast(Session("dtPreviousSearchTableDoc"), DataTable)
                Else
                    Search.SearchedDataTable = dtPreviousSearchResult
                End If


            ElseIf pSearchType = "REDUCE" Then

                'Get Session data for Previous SearchResults
                Dim dtPreviousSearchResult As DataTable = Nothing
                If Session("dtPreviousSearchTableDoc") Is Nothing Then
                    dtPreviousSearchResult = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDoc").ToString) 'Re-build DataTable from Fresh Search
                Else
                    dtPreviousSearchResult = DirectCast(Session("dtPreviousSearchTableDoc"), DataTable)
                End If

                dt = SearchInstance.SearchResultSet(Me, DocumentList.gs_SQL, "Document", DocumentList.gs_JoinClaus + sExStr, "", SearchedAndNewQuery, "", "")
                If (Not IsNothing(dt)) Then
                    Session("PreviousSearchQueryDoc") = SearchedAndNewQuery

                    Dim dtRefine As DataTable = Nothing
                    ' Except compares rows by field values. Previous rows that also match the new
                    ' criteria are dropped, so REDUCE keeps only the previous rows this query did
                    ' not find.
                    Dim deRemain = dtPreviousSearchResult.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)
                    If (Not deRemain Is Nothing) Then
                        If (deRemain.Count > 0) Then
                            dtRefine = deRemain.CopyToDataTable()
                        Else
                            dtRefine = dtPreviousSearchResult.Clone()
                        End If
                    End If

                    ' An empty remainder stores an empty table with the previous columns, which is
                    ' shown, and the next EXTEND or REDUCE starts from it.
                    Session("dtPreviousSearchTableDoc") = dtRefine
                    If (Not dtRefine Is Nothing) Then
                        ' if there is no matching record then dt SearchedResultSet can not be filled
                        Search.SearchedDataTable = dtRefine
                    Else
                        Search.SearchedDataTable = dtPreviousSearchResult.Clone()
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "Document", Search.SearchedDataTable)
                End If


            ElseIf pSearchType = "NEW" Then

                'In case of new search we should set session object to nothing
                Session("PreviousSearchQueryDoc") = Nothing
                ' Stored query and table are replaced, so later EXTEND and REDUCE start from this
                ' result.
                dt = SearchInstance.SearchResultSet(Me, DocumentList.gs_SQL, "Document", DocumentList.gs_JoinClaus + sExStr, DocumentList.gs_WhereClaus, SearchedAndNewQuery, "", "")

                'store the result as previous search result
                Session("PreviousSearchQueryDoc") = SearchedAndNewQuery
                Session("dtPreviousSearchTableDoc") = Nothing


                Search.SearchedDataTable = dt
            End If

            ' To save last Search in Session
            Session("DocumentSearchControl") = SearchInstance.PageControlsWithValues

            If (bRequestFromReport) Then

                Dim iRecordCount As Integer = 0
                ' SearchedDataTable holds the result shown for this search type: duplicates
                ' removed in EXTEND and the remainder in REDUCE.
                If Not IsNothing(Search.SearchedDataTable) Then
                    iRecordCount = Search.SearchedDataTable.Rows.Count
                End If

                ClientScript.RegisterStartupScript(Page.GetType, "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                ' Reset the flag so a later request is not treated as coming from the report
                ' center.
                Search.gb_RequestFromReportCenter = False
            Else
                If (Request.QueryString("AssignDocument") = "y") Then

                    Server.Transfer(sChildForm & "&LogPage=" & Request.QueryString("LogPage") & "&cancel=" & Request.QueryString("cancel") & "&_id=" & Request.QueryString("_id") & "&AssignDocument=y" & "&LogID=" & Request.QueryString("LogID") & "&PName= " & Request.QueryString("PName") & "")

                Else
                    ' Server.Transfer ends the current response, so nothing after it runs.
                    Server.Transfer(sChildForm)
                End If
            End If

        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType, "searchError", "<script>alert('The search could not be completed. Please check the entered values and try again.');</script>")
        End Try

    End Sub


End Class

' Runs invoice searches from a billing criteria form and hands the results on, either to the
' invoice list page or back to a report center caller. A click on search, reduce or extend sends a
' mode to fp_SearchBilling. That method keeps the last query text and result table in session, so
' later clicks can narrow or widen the earlier result. Page_Load must run first: it checks the
' session, restores saved control values on first load, and sets the report-center flag that
' decides where the results go. Page_PreRender only adds markup attributes to the criteria
' controls.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class BillingSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load before any click handler runs, and read in fp_SearchBilling to choose
    ''' between a client script callback and a page transfer. It lives only for one request.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored ID and the current session ID means the session is stale.
        ' Response.End stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields pass product values to client script on every load, postbacks
        ' included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)


        Try
            If Not IsPostBack Then
                ' This restores control values only on the first load, using the same session key
                ' that fp_SearchBilling saves under after each search.
                Search.gf_InitilizeControlsValues(Me, "BillingSearchControl")
            End If

            ' The hidden field tells client script that the request came from the report center.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hiddenSearchInfo = New HiddenField()
                hiddenSearchInfo.ID = "requestFrom"
                hiddenSearchInfo.Value = "report"
                pnlmain.Controls.Add(hiddenSearchInfo)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Dim sTableName As String

        ' Each text box gets the table it searches and, for id fields, the name of its companion
        ' hidden field.
        sTableName = "project"
        txtproject_name_ft.Attributes.Add("tablename", sTableName)
        txtproject_number_ft.Attributes.Add("tablename", sTableName)

        txtproject_leader_id_fm.Attributes.Add("tablename", sTableName)
        txtproject_leader_id_fm.Attributes.Add("HiddenField", "hdnproject_leader_id_fm")

        'originator
        txtoriginator_id_fm.Attributes.Add("tablename", sTableName)
        txtoriginator_id_fm.Attributes.Add("HiddenField", "hdnoriginator_id_fm")

        txtprinciple_id_fm.Attributes.Add("tablename", sTableName)
        txtprinciple_id_fm.Attributes.Add("HiddenField", "hdnprinciple_id_fm")

        'contact
        sTableName = "project_contact"
        txtcontact_id_fm.Attributes.Add("tablename", sTableName)
        txtcontact_id_fm.Attributes.Add("HiddenField", "hdncontact_id_fm")

        ' The active-only checkboxes are marked with ignore="true".
        chkbx_Principal_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Contact_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Originator_ActiveOnly.Attributes.Add("ignore", "true")
        chkbx_Leader_ActiveOnly.Attributes.Add("ignore", "true")

    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        ' The mode is chosen from the button's uppercased ClientID, so a renamed button or one
        ' inside a naming container matches no case and does nothing.
        Dim sButton As String = CType(sender, Button).ClientID.ToUpper

        Select Case sButton

            Case "BTNSEARCH"
                fp_SearchBilling("NEW")

            Case "BTNREDUCE"
                fp_SearchBilling("REDUCE")

            Case "BTNEXTEND"
                fp_SearchBilling("EXTEND")

        End Select

    End Sub

    Private Sub fp_SearchBilling(pSearchType As String)

        Try
            ' ContactId is copied from the _id query value. ReturnPage is passed through, or set
            ' to Search when it is absent or empty.
            Dim sReturnPage As String = "../ListForms/InvoiceList.aspx?requestFromSearch=true" + "&ContactId=" + Request.QueryString("_id")
            If Not Request.QueryString("ReturnPage") Is Nothing And Not Request.QueryString("ReturnPage") = String.Empty Then
                sReturnPage = sReturnPage + "&ReturnPage=" + Request.QueryString("ReturnPage")
            Else
                sReturnPage = sReturnPage + "&ReturnPage=Search"
            End If


            Dim oSearch As Search = New Search
            oSearch.ListOfRelation.Add("invoice")
            oSearch.ListOfRelation.Add("project")

            Dim sSearchedQuery As String = String.Empty
            Dim dtSearchedTable As DataTable = Nothing

            ' Extend and reduce need an earlier query, so without one any mode becomes a new
            ' search.
            If Session("PreviousSearchQueryBill") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim dtPreviousTable As DataTable = Nothing
                If Session("dtPreviousSearchTableBill") Is Nothing Then
                    ' If no result table is cached, the previous result is rebuilt from the stored
                    ' query text.
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryBill").ToString())
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableBill"), DataTable)
                End If

                ' The new results are merged with the previous ones. ToTable(True) then drops
                ' identical rows, so previous A,B plus new B,D become A,B,D.
                dtSearchedTable = oSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", InvoiceList.gs_JoinClaus, String.Empty, sSearchedQuery, "EXTEND", "")

                If Not dtSearchedTable Is Nothing Then
                    Session("PreviousSearchQueryBill") = sSearchedQuery
                    dtSearchedTable.Merge(dtPreviousTable)
                    Session("dtPreviousSearchTableBill") = (dtSearchedTable.DefaultView.ToTable(True))
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableBill"), DataTable)
                Else
                    ' When the search returns nothing, the previous result stands unchanged.
                    Search.SearchedDataTable = dtPreviousTable
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousTable As DataTable = Nothing
                If Session("dtPreviousSearchTableBill") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryBill").ToString())
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableBill"), DataTable)
                End If

                dtSearchedTable = oSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", InvoiceList.gs_JoinClaus, String.Empty, sSearchedQuery, "", "")
                Session("PreviousSearchQueryBill") = sSearchedQuery

                If Not dtSearchedTable Is Nothing Then
                    Session("PreviousSearchQueryBill") = sSearchedQuery
                    Dim dataTableFromSearch As DataTable
                    ' Except with DataRowComparer compares rows by column values and keeps the
                    ' previous rows that the new search did not return. For example, previous
                    ' A,B,C and new B,D leave A,C.
                    Dim queryResults = dtPreviousTable.AsEnumerable().Except(dtSearchedTable.AsEnumerable(), DataRowComparer.Default)

                    ' The clone supplies an empty table with the same columns, because
                    ' CopyToDataTable throws on an empty sequence.
                    dataTableFromSearch = dtPreviousTable.Clone()
                    If Not queryResults Is Nothing AndAlso queryResults.Count > 0 Then
                        dataTableFromSearch = queryResults.CopyToDataTable()
                    End If

                    ' An empty difference stores an empty table, so the next extend or reduce
                    ' starts from no rows.
                    Session("dtPreviousSearchTableBill") = dataTableFromSearch

                    If Not dataTableFromSearch Is Nothing Then
                        Search.SearchedDataTable = dataTableFromSearch
                    Else
                        Search.SearchedDataTable = dtPreviousTable
                    End If

                    ' Only the reduce path fills the result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "Invoice", Search.SearchedDataTable)
                Else
                    Search.SearchedDataTable = dtPreviousTable
                End If

            ElseIf pSearchType = "NEW" Then
                Session("PreviousSearchQueryBill") = Nothing
                ' Only a new search adds the finalized-invoice filter. After the call,
                ' sSearchedQuery is stored so a later extend or reduce can rebuild from it, and
                ' the cached table is cleared.
                dtSearchedTable = oSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", InvoiceList.gs_JoinClaus, " where invoice.flag_finalized=1", sSearchedQuery, "", "")
                Session("PreviousSearchQueryBill") = sSearchedQuery
                Session("dtPreviousSearchTableBill") = Nothing
                Search.SearchedDataTable = dtSearchedTable
            End If


            ' Saving the control values lets Page_Load restore the criteria when the form is shown
            ' again.
            Session("BillingSearchControl") = oSearch.PageControlsWithValues
            If bRequestFromReport = True Then
                Dim intSearchedRecord = 0
                If Not IsNothing(Search.SearchedDataTable) Then
                    intSearchedRecord = Search.SearchedDataTable.Rows.Count
                End If
                ' Report-center callers get the row count through a client script call instead of
                ' a transfer. The shared flag is then reset so that later searches transfer
                ' normally.
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & intSearchedRecord & ");</script>")
                Search.gb_RequestFromReportCenter = False
            Else
                Server.Transfer(sReturnPage)
            End If
        Catch ex As Exception
            ' Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Sub
End Class

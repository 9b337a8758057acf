Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Imports System.Data
Imports System.Math
Imports System.Collections.Generic
Imports System.Linq

Public Class DrawingSearch
    Inherits System.Web.UI.Page

	#Region "Page Initialization"

	Dim bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        '1-Save PD product name to hidden field to be used by JS
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)

        '3-Save Mode to hidden field to be used by JS
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


		'Assign a table name and it's field name Tag to the textboxes to achieve the Auto Text field functionality
		Dim ls_TableName As String = "drawing_contact"
		txtcontact_id_ft.Attributes.Add("tablename", ls_TableName)

		txtcontact_id_ft.Attributes.Add("tablename", ls_TableName)

		'To Add the hidden fields attribute to the textbox control
		txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")

		ls_TableName = "project"
		txtproject_name_fm.Attributes.Add("tablename", ls_TableName)
		txtproject_number_fm.Attributes.Add("tablename", ls_TableName)

		'Get the lookup value for the dropdownlist control
		txtdescription_fm.Attributes.Add("tablename", "value_lists_values")

		' The attribute value must match the hidden field's ID exactly as it is declared.
		txtcreated_by_id.Attributes.Add("HiddenField", "hdncreated_by_id")

		txtmodified_by_id.Attributes.Add("HiddenField", "hdntmodified_by_id")
		txtdate_issued.Attributes.Add("matchtype", "exect")
		txtmodify_date.Attributes.Add("matchtype", "exect")
		txtcreate_date.Attributes.Add("matchtype", "exect")
		txtlatest_revision.Attributes.Add("matchtype", "exect")

		Try
			''set security levels
			If Not IsPostBack Then
				'security level in session
				If Not Session("ProjectSec") Is Nothing Then
				Else
					' Security is loaded once per session and reused by later requests.
					Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
				End If
				' Restores the criteria saved under this key after the last search.
				Call Search.gf_InitilizeControlsValues(Me, "DrawingSearchFindControl") 'To Load Any Existng values of Project Search if search condition is entered from the project List page
			End If

			' Page_Load runs before the click handler, so bRequestFromReport is set by the time
			' fp_SearchDrawing reads it. Dynamic controls are not kept between postbacks, so the
			' hidden field is added again on every request.
			If Search.gb_RequestFromReportCenter = True Then
				bRequestFromReport = True
				Dim theHiddenField As HiddenField = New HiddenField
				theHiddenField.ID = "requestFrom"
				theHiddenField.Value = "report"
				pnlmain.Controls.Add(theHiddenField)
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

	'Active Only CheckBox Attribute Added in Prerender Event
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
		' Added in PreRender so the attribute is present on every render, postbacks included.
		chkbx_ActiveOnly.Attributes.Add("ignore", "true")
		chkbx_ModifiedBy_ActiveOnly.Attributes.Add("ignore", "true")
	End Sub

	#End Region

	#Region "Searching the Required Records"

	''' <summary>
	''' Call to search the Searching Fields based on Search Criteria 
	''' than it will set the Table_Name, Join_Condition, SQL
	'''  then pass to The Search class
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
		' The Select matches on ClientID. If the buttons move into a naming container, or the
		' ClientID mode changes the generated ID, no case matches and the click does nothing.
		Dim l_ButtonName As String = DirectCast(sender, System.Web.UI.WebControls.Button).ClientID.ToUpper

		Select Case l_ButtonName
			Case "BTNSEARCH"
				fp_SearchDrawing("NEW")
			Case "BTNREDUCE"
				fp_SearchDrawing("REDUCE")
			Case "BTNEXTEND"
				fp_SearchDrawing("EXTEND")
		End Select
	End Sub

	''' <summary>
	''' Create button can based on single and multiple search criteria.
	''' Filtration of records is done here based drawing value
	''' than it will set the Table_Name, Join_Condition, SQL
	'''  then pass to The Search class
	''' </summary>
	Private Sub fp_SearchDrawing(ByVal pSearchType As String)
		Try
			' The current page number is passed along so the list opens on the same page.
			Dim ls_Page As String = "../ListForms/DrawingList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            '' BT 1071: BT - 1725
            ' As we move across different pages with the filter applied and then redirect back to Dwg page we lost the filter applied.
            ' In case a search has been performed from another page we need to return to the same page.
            If Search.gb_RequestFromReportCenter Then
                ls_Page = Search.ReportCenterURL
            End If
			''Initialize Search object and Set listof Relation for freetext search
			Dim lo_Search_class As New Search
			With lo_Search_class

				'To add Relation to the drawing table Which is not having relation in the table
				'to fetch the Project_number and Project_name from the project table .
				.ListOfRelation.Add("project")

				'Add to use the join in the query that add in the drawingList page
				.ListOfRelation.Add("drawing_Project")

				'To join the Table For fetching the user_name for the user_id . 
				.ListOfRelation.Add("user_table")

				Dim ls_WhereCondition As String = String.Empty
				Dim lo_SearchedDataTable As DataTable = Nothing
				Dim ls_UserLevelSecCond As String = String.Empty

				'Level 2 security
				If Session("ProjectSec")(44) = "0" Then
					' When this security flag is "0", results are limited to drawings created by
					' the current user. Quotes are doubled so the user id stays inside the SQL
					' literal.
					ls_UserLevelSecCond = " Where drawing.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
				End If

                ' With no stored condition there is nothing to widen or narrow, so Extend and
                ' Reduce run as a new search.
                If Session("PreviousSearchQueryDrawing") = Nothing Then
                    pSearchType = "NEW"
                End If

                If pSearchType = "EXTEND" Then
                    '____________________________________________________________________________________________________
                    Dim ldtb_PreviousSearchTable As DataTable = Nothing
                    ' The table is cleared after a new search, so the base is rebuilt from the
                    ' stored condition string and the cached table is used only after an earlier
                    ' Extend or Reduce.
                    If Session("dtPreviousSearchTableDrawing") Is Nothing Then
                        ldtb_PreviousSearchTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDrawing").ToString)
                    Else
                        ldtb_PreviousSearchTable = CType(Session("dtPreviousSearchTableDrawing"), DataTable)
                    End If
                    lo_SearchedDataTable = .SearchResultSet(Me, DrawingList.gs_SQL, "DRAWING", DrawingList.gs_JoinClaus, ls_UserLevelSecCond, ls_WhereCondition, "EXTEND", "")
                    If lo_SearchedDataTable IsNot Nothing Then		'set session values only when search condition has been found
                        Session("PreviousSearchQueryDrawing") = ls_WhereCondition
                        lo_SearchedDataTable.Merge(ldtb_PreviousSearchTable)
                        ' Merge keeps both copies of a row found by both searches, and
                        ' ToTable(True) drops exact duplicates. Example: previous A, B, C plus new
                        ' C, D merge to five rows and leave four.
                        Session("dtPreviousSearchTableDrawing") = lo_SearchedDataTable.DefaultView.ToTable(True)
                        Search.SearchedDataTable = Session("dtPreviousSearchTableDrawing")
                    Else
                        Search.SearchedDataTable = ldtb_PreviousSearchTable
                    End If

                    '____________________________________________________________________________________________________
                ElseIf pSearchType = "REDUCE" Then
                    '____________________________________________________________________________________________________
                    Dim ldtb_PreviousSearchTable As DataTable = Nothing

                    If Session("dtPreviousSearchTableDrawing") Is Nothing Then
                        ldtb_PreviousSearchTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDrawing").ToString)
                    Else
                        ldtb_PreviousSearchTable = CType(Session("dtPreviousSearchTableDrawing"), DataTable)
                    End If

                    lo_SearchedDataTable = .SearchResultSet(Me, DrawingList.gs_SQL, "DRAWING", DrawingList.gs_JoinClaus, ls_UserLevelSecCond, ls_WhereCondition, "", "")
                    If lo_SearchedDataTable IsNot Nothing Then		'set session values only when search condition has been found
                        Session("PreviousSearchQueryDrawing") = ls_WhereCondition

                        Dim ResultTable As DataTable = Nothing
                        ' Rows are compared by column values, not by reference. The result is the
                        ' previous rows minus those the new criteria match. Example: previous A,
                        ' B, C with new match B leaves A and C.
                        Dim query As IEnumerable(Of DataRow) = ldtb_PreviousSearchTable.AsEnumerable().Except(lo_SearchedDataTable.AsEnumerable(), DataRowComparer.Default)
                        If Not query Is Nothing AndAlso query.Count > 0 Then
                            ResultTable = query.CopyToDataTable()
                        Else
                            ResultTable = ldtb_PreviousSearchTable.Clone()
                        End If

                        ' When every previous row is matched, this stores an empty table, so the
                        ' next Extend or Reduce starts from no rows.
                        Session("dtPreviousSearchTableDrawing") = ResultTable

                        ' When no rows remain, the list is given an empty table with the previous columns.
                        If ResultTable IsNot Nothing Then
                            Search.SearchedDataTable = ResultTable
                        Else
                            Search.SearchedDataTable = ldtb_PreviousSearchTable.Clone()
                        End If

                        SearchedResultSet.FillSearchedResultSet(Me, "DRAWING", Search.SearchedDataTable)
                    End If

                ElseIf pSearchType = "NEW" Then
                    Session("PreviousSearchQueryDrawing") = Nothing
                    lo_SearchedDataTable = .SearchResultSet(Me, DrawingList.gs_SQL, "DRAWING", DrawingList.gs_JoinClaus, ls_UserLevelSecCond, ls_WhereCondition, "", "")
                    Session("PreviousSearchQueryDrawing") = ls_WhereCondition
                    Session("dtPreviousSearchTableDrawing") = Nothing
                    'Store the table to the session variable SearchedDataTable
                    Search.SearchedDataTable = lo_SearchedDataTable
                End If
				' Saved so the criteria can be refilled when the user comes back to this page.
				Session("DrawingSearchFindControl") = .PageControlsWithValues
                Session("DrawingSearchFindControlHidden") = .PageControlsWithHiddenFields

                'Search Datatable set as Session variable so we can carry out the search criteria from one page to another.
                'Redirct ot the listing page.As the listing page load we will find again the search value from the DrawingSearchFindControl satess in the session.						

                If bRequestFromReport Then

                    ' Stays 0 when the search returns no table.
                    Dim recordsCount As Integer = 0
                    If Not IsNothing(lo_SearchedDataTable) Then
                        recordsCount = lo_SearchedDataTable.Rows.Count
                    End If
                    ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & recordsCount & ");</script>")
                    ' The flag is reset once the count is reported, so the next search goes to the
                    ' drawing list.
                    Search.gb_RequestFromReportCenter = False
                Else
                    Server.Transfer(ls_Page)
                End If
            End With

        Catch ex As System.Exception
            Throw
        End Try
    End Sub

    #End Region
    
End Class

' Code-behind for a time-entry grid that pages through data in cached blocks and records which
' rows the user checked. OptimizedGridLoading fetches up to pageSize × noOfPages rows in one call,
' keeps them in ViewState and binds only the current page's slice. Later calls that are not
' "Create Page" reuse that cached block. The hidden page field supplies the start index. When the
' cached block has no rows past page one, ResetOptimizedGridLoading forces a fresh fetch.
Imports System.Text
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.HttpContext
Imports System.Linq
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TEList
    Inherits System.Web.UI.Page

#Region "Data"

#Region "Declarations"

#End Region

#End Region

#Region "Procedures"

    Private Sub fnGetCheckedTEList()

        Dim rowCount As Integer = gridTE.Rows.Count

        ' Reset first so unchecked rows from an earlier call do not carry over.
        Session("CheckedTEList") = ""

        For i As Integer = 0 To rowCount - 1

            Dim chkSelect As CheckBox = DirectCast(gridTE.Rows(i).FindControl("chkSelect"), CheckBox)

            If chkSelect.Checked = True Then
                ' Each id is quoted, with apostrophes doubled, so the list reads like a SQL IN
                ' list. For example, ids A1 and B2 give 'A1','B2',.
                Session("CheckedTEList") += "'" & DirectCast(gridTE.Rows(i).FindControl("hiddenTEid"), HiddenField).Value.Replace("'", "''") & "',"
            End If
        Next

        ' Drops the trailing comma. When nothing is checked, the session value stays empty.
        If Not String.IsNullOrEmpty(Session("CheckedTEList")) Then
            Session("CheckedTEList") = Session("CheckedTEList").ToString().Substring(0, Session("CheckedTEList").ToString().Length - 1)
        End If

    End Sub

    Private Sub OptimizedGridLoading(ByRef dataGrid As GridView, ByVal pageSize As Integer, ByVal query As String, ByVal startIndex As Integer, ByRef selectedPageHidden As HiddenField, ByRef HdnTotalRecords As HiddenField, ByVal createOrLoadPage As String, Optional ByVal noOfPages As Integer = 10)

        Dim sortingExpression As String = String.Empty

        ' The query must contain "ORDER BY", or LastIndexOf returns -1 and Substring throws.
        sortingExpression = query.Substring(query.LastIndexOf("ORDER BY")).Replace("ORDER BY", "")

        If (sortingExpression <> Nothing) Then
            ' A sort on PROJECT_NUMBER is mapped to CLC_PROJECT_NUMBER, and only its direction is
            ' kept.
            If sortingExpression.Contains("PROJECT_NUMBER") Then
                sortingExpression = "CLC_PROJECT_NUMBER " & If(sortingExpression.ToUpper().Contains("DESC"), "DESC", "ASC")
            End If
        End If

        query = query.Substring(0, query.LastIndexOf("ORDER BY"))

        If String.IsNullOrEmpty(selectedPageHidden.Value) Then
            startIndex = 1
        Else
            ' The startIndex argument is always overwritten, either here or with 1 above.
            startIndex = selectedPageHidden.Value
        End If

        If createOrLoadPage = "Create Page" OrElse String.IsNullOrEmpty(createOrLoadPage) Then

            ' After the first page, the fetch starts one row later. For example, startIndex 20
            ' with pageSize 10 and 10 pages fetches 100 rows from row 21.
            ViewState("GridPaginatedRecords") = mdlData.gf_GetAllPaginatedRecords(Session("cnGlobal"), IIf(startIndex = 1, startIndex, startIndex + 1), pageSize * noOfPages, sortingExpression, query)

            HdnTotalRecords.Value = (CType(ViewState("GridPaginatedRecords"), DataTable)).Rows.Count

            Dim lotTable As DataTable = CType(ViewState("GridPaginatedRecords"), DataTable)

            If CDbl(HdnTotalRecords.Value) > 0 Then

                For i As Integer = 0 To CDbl(HdnTotalRecords.Value) - 1

                    lotTable(i)("SLIP_TYPE") = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(lotTable(i)("SLIP_TYPE").ToString().ToLower())

                Next

                ViewState("GridPaginatedRecords") = lotTable

            End If

        End If

        If DirectCast(ViewState("GridPaginatedRecords"), DataTable).Rows.Count > 0 Then

            ' Selects one page from the cached block. With pageSize 10, index 1 gives rows 1 to
            ' 10, and index 20 gives rows 21 to 30.
            dataGrid.DataSource = (DirectCast(ViewState("GridPaginatedRecords"), DataTable)).[Select]("rowNumber >= " & System.Convert.ToString(IIf(startIndex = 1, startIndex, startIndex + 1)) & " And rowNumber <= " & System.Convert.ToString(IIf(startIndex = 1, pageSize, startIndex + pageSize))).CopyToDataTable()

        Else

            If startIndex > 1 Then

                ' After the reset, the mode is "Create Page" again, so the recursive call below
                ' fetches again instead of looping on the empty cache.
                ResetOptimizedGridLoading()

                ' Restores the ORDER BY clause that was cut off earlier, because the recursive
                ' call splits on it again.
                query &= " ORDER BY " & sortingExpression

                OptimizedGridLoading(gridTE, hdnPageSize.Value, query.ToUpper(), If(Not ViewState("startIndex") = Nothing, ViewState("startIndex"), 1), selectedPageHidden, HdnTotalRecords, ViewState("CreateOrLoadPage"))

                Exit Sub

            Else

                dataGrid.DataSource = (DirectCast(ViewState("GridPaginatedRecords"), DataTable))

            End If

        End If

        dataGrid.DataBind()

    End Sub

    ''' <summary>
    ''' Clears paging state so the next load refetches from the first page.
    ''' </summary>
    Private Sub ResetOptimizedGridLoading()


        ViewState("CreateOrLoadPage") = "Create Page"
        ViewState("startIndex") = Nothing
        hdnSelectedPage.Value = 0
        hdnPageNo.Value = Nothing

    End Sub

#End Region

End Class

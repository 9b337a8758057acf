' Pages a time and expense grid by fetching a block of rows once into ViewState and then binding
' one page-sized slice of it, and gathers the slip ids of checked rows into a session string.
' OptimizedGridLoading splits the query at its last ORDER BY and fetches pageSize times noOfPages
' rows when the mode is "Create Page" or empty. When the cached block is empty past the first
' page, ResetOptimizedGridLoading sets the mode back to "Create Page" and the method calls itself
' again.
Imports System.Web.UI.WebControls

Partial Public Class TEFilter
    Inherits System.Web.UI.Page


    Public Enum PagerRequest
        StartPage = 0
        EndPage
        Other
    End Enum


    Private Sub fnGetCheckedTEList()
        Dim lvGridRow As GridViewRow


        Session("CheckedTEList") = ""
        For lnRow = 0 To gridTimeExpense.Rows.Count - 1
            lvGridRow = gridTimeExpense.Rows(lnRow)

            Dim chkSelect As CheckBox = CType(lvGridRow.FindControl("chkSelect"), CheckBox)

            If chkSelect.Checked Then
                ' Single quotes are doubled so each id can sit inside a quoted SQL list.
                Session("CheckedTEList") += "'" & CType(lvGridRow.FindControl("slipid"), HiddenField).Value.Replace("'", "''") & "',"
            End If
        Next

        If Not String.IsNullOrEmpty(Session("CheckedTEList")) Then
            ' Drops the trailing comma, so ids A and B give 'A','B'; with nothing checked the
            ' value stays empty.
            Session("CheckedTEList") = Session("CheckedTEList").ToString().Substring(0, Session("CheckedTEList").ToString().Length() - 1)
        End If
    End Sub


    Private Sub OptimizedGridLoading(ByRef dataGrid As GridView, pageSize As Integer, query As String, startIndex As Integer, ByRef selectedPageField As HiddenField, ByRef HdnTotalRecords As HiddenField, createOrLoadPage As String, Optional noOfPages As Integer = 10)
        Dim orderBy As String = query.Substring(query.LastIndexOf("ORDER BY")).Replace("ORDER BY", "")
        query = query.Substring(0, query.LastIndexOf("ORDER BY"))
        ' The startIndex argument is ignored and replaced by the selected page field, or 1 when
        ' that field is empty.
        startIndex = If(String.IsNullOrEmpty(selectedPageField.Value), 1, selectedPageField.Value)
        If (createOrLoadPage = "Create Page" OrElse String.IsNullOrEmpty(createOrLoadPage)) Then
            ViewState("GridPaginatedRecords") = gf_GetAllPaginatedRecords(Session("cnGlobal"), IIf(startIndex = 1, startIndex, startIndex + 1), (pageSize * noOfPages), orderBy, query)
            HdnTotalRecords.Value = CType(ViewState("GridPaginatedRecords"), DataTable).Rows.Count
        End If

        If CType(ViewState("GridPaginatedRecords"), DataTable).Rows.Count > 0 Then
            ' With pageSize 10, startIndex 1 selects rows 1 to 10, and startIndex 10 selects rows
            ' 11 to 20.
            dataGrid.DataSource = CType(ViewState("GridPaginatedRecords"), DataTable).Select("rowNumber >= " & Convert.ToString(IIf(startIndex = 1, startIndex, startIndex + 1)) & " And rowNumber <= " & Convert.ToString(IIf(startIndex = 1, pageSize, startIndex + pageSize))).CopyToDataTable()
        Else
            If startIndex > 1 Then
                ResetOptimizedGridLoading()
                ' The ORDER BY clause is put back so the recursive call can split the query again.
                query = query & " " & "ORDER BY " & orderBy
                OptimizedGridLoading(gridTimeExpense, hdnPageSize.Value, query.ToUpper(), If(Not ViewState("startIndex") = Nothing, ViewState("startIndex"), 1), selectedPageField, HdnTotalRecords, ViewState("CreateOrLoadPage"))
                Exit Sub
            Else
                dataGrid.DataSource = CType(ViewState("GridPaginatedRecords"), DataTable)
            End If
        End If
        dataGrid.DataBind()
    End Sub


    Private Sub ResetOptimizedGridLoading()
        ViewState("CreateOrLoadPage") = "Create Page"
        ViewState("startIndex") = Nothing
        hdnSelectedPage.Value = 0
        hdnPageNo.Value = Nothing
    End Sub

End Class

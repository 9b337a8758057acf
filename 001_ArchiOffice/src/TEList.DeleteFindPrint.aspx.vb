' Handles deleting, finding, printing and page-size changes for the time and expense slip grid.
' Several handlers rebind the grid with BindGrid, passing the three hidden-field values that hold
' the current find-all, sorting and find state. Sort order and page size are kept as per-user
' settings keyed by the session's user id. Printing hands the selected slip ids to the shared
' report routine, which opens the report centre in a new window.
Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Drawing.Color
Partial Public Class TEList
    Inherits System.Web.UI.Page


#Region "Events"
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            Dim SelectedIDs As String = teselectedid.Value
            ' In VB an empty string equals Nothing, so a blank selection skips the delete
            ' entirely.
            If SelectedIDs <> Nothing Then
                Dim laIDs As New List(Of String)
                For Each lsID As String In SelectedIDs.Split(","c)
                    Dim lnID As Guid
                    ' Only entries that parse as a Guid (a slip id) are kept, quoted, so just slip
                    ' ids reach the IN list.
                    If Guid.TryParse(lsID.Trim(), lnID) Then laIDs.Add("'" & lnID.ToString() & "'")
                Next
                ' Rows are removed only when their completion_image contains COMPLETE, NOCHARGE or
                ' HOLD in any letter case, so selected slips in other states stay untouched.
                Dim sSQL As String = "Delete FROM time_expense WHERE time_expense_id in (" & String.Join(",", laIDs) & ") and (upper(completion_image)  like '%COMPLETE%' OR upper(completion_image)  like '%NOCHARGE%' OR upper(completion_image)  like '%HOLD%')"
                Call gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), sSQL)
                ' The grid is rebound with the saved find and sort state before the selection is
                ' cleared, so the user keeps the same view.
                BindGrid(hdnButtonFindAllValue.Value, hdnSortingValue.Value, hdnButtonFindValue.Value)
                teselectedid.Value = Nothing
            End If

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "DeleteError", "alert('The selected entries could not be deleted.');", True)
        End Try
    End Sub
    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' Uses the same argument order as the rebinds that read the hidden fields, with only the
        ' third flag set.
        BindGrid(False, False, True)
    End Sub

#End Region

#Region "Subs \ Functions"
    Private Sub fp_SetGridTotalRecords()
        Try
            ' A Single defaults to 0, so the client receives 0 when the grid has no data source.
            Dim lnTotal As Single
            If gridTE.DataSource IsNot Nothing Then
                lnTotal = hndslipCount.Value
            End If
            ' Passes the grid id, the slip count and 25 to the client-side function
            ' gf_SetGridTotalRecords.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('gridTE', " & lnTotal & ", 25)", True)
        Catch ex As Exception
        End Try

    End Sub
    Private Sub fp_getGridSortOrder()
        Try
            Dim lsStr As String = ""
            Dim lsSetting, lsSetId, lsHeader As String
            lsSetId = "TEListSortOrder|" + Session("gs_user_Id")
            lsSetting = gf_GetSettings(lsStr, lsSetId, "", "String")
            ' With no saved setting, the grid falls back to sorting by project number ascending.
            If lsSetting = "" Then
                ViewState("OrderBy") = "project_number ASC"
            Else
                ' The setting is read as "columnIndex|cssClass|orderBy", so "3|sortAsc|client_name
                ' ASC" sorts by client_name and styles column 3's header with sortAsc.
                ViewState("OrderBy") = lsSetting.Split("|")(2)
                Dim lnColumnIndex As Integer = CInt(lsSetting.Split("|")(0))
                lsHeader = lsSetting.Split("|")(1)
                gridTE.Columns(lnColumnIndex).HeaderStyle.CssClass = lsHeader
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region


    Private Sub lnkPrintTElist_Click(sender As Object, e As EventArgs) Handles lnkPrintTElist.Click, lnkPrint.Click
        gp_PrintTimeExpenseList(Me, Session("slipsNavigationID"))
    End Sub

    ''' <summary>
    ''' Prints the Time Expense List of the slips pSlipIDs names ('id','id') and opens it in the
    ''' report centre's window: the list's Print and the slip frame page's Print.
    ''' </summary>
    Public Shared Sub gp_PrintTimeExpenseList(ByVal pPage As Page, ByVal pSlipIDs As String)
        Dim ReportVariables As String
        Try
            Dim codeReportName As String = "Time Expense List"
            ' pSlipIDs is placed unchanged inside the TEID IN list, so it must already be quoted
            ' and comma-separated.
            Dim codeReportQuerySelection As String = "TEID IN (" & pSlipIDs & ")"
            Dim codeReportSessionFullName As String = "ReportDocument_" & codeReportName

            ' An empty return string is treated as success, and the window opens only if the
            ' report document is then found in session under "ReportDocument_Time Expense List".
            If report.PrintReport(codeReportName, 0, ReportVariables, Nothing, Nothing, Nothing, Nothing, codeReportQuerySelection, "") = String.Empty Then
                If pPage.Session(codeReportSessionFullName) IsNot Nothing Then
                    pPage.ClientScript.RegisterClientScriptBlock(pPage.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & pPage.Server.UrlEncode(codeReportSessionFullName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        ' The settings key is the class name, the grid id and the user id, for example
        ' "TEList_gridTE_<user id>".
        Dim codePath As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "_" & gridTE.ID & "_" & Session("gs_user_Id")
        Dim vnPageSize As String = ddlrowsno.SelectedItem.Text
        ' The new page size is saved before the rebind, so the next bind can pick it up.
        gf_WriteSettings("", codePath, vnPageSize)
        ResetOptimizedGridLoading()
        BindGrid(hdnButtonFindAllValue.Value, hdnSortingValue.Value, hdnButtonFindValue.Value)
    End Sub
End Class

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Drawing
Imports System.Math
Imports System.Diagnostics
Imports ArchiOffice.AOCulture
''' <summary>
''' Code-behind for a project's billing transactions tab. Page_Load works out the invoiced, paid and
''' balance totals before binding the grid, because the grid's footer handler reads that balance.
''' Invoice draft actions and refunds come in as postbacks, and their results show up in the same
''' request's totals. Grid sort choices are saved per user in settings, and invoice dialog dates are
''' shared through settings as well.
''' </summary>
Public Class ProjectTransaction
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page fields live for one request only, so these totals are worked out again on every load
    ''' and every postback.
    ''' </summary>
    Dim _totalinvoiced As Decimal = 0
    Dim _totalpaid As Decimal = 0
    Public fdate As Date = Date.MinValue.AddYears(10)
    Public tdate As Date = Date.MaxValue.AddYears(-10)
    Dim projectId As Nullable(Of Guid)
    ''' <summary>
    ''' Invoiced minus paid. A negative value means the client has paid more than was invoiced, and
    ''' the footer then offers that excess as a refund.
    ''' </summary>
    Private ldProjectBal As Decimal = 0
    ''' <summary>
    ''' Column sums from lf_settotal, kept in fields so the footer branch of RowDataBound can read
    ''' them after the data rows are bound.
    ''' </summary>
    Dim tPayment As Decimal = 0
    Dim trefund As Decimal = 0
    Dim tretainer As Decimal = 0
    Dim tcredit As Decimal = 0
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session is treated as expired: a
        ' message is written and the response ends before any data is touched.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Hidden field for product Mode(Demo or Not)
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            If Not Page.IsPostBack Then

                ' ProjectSec is indexed by character position, and "0" at a position means that
                ' right is denied. The hidden fields pass the denial to client script.
                If Session("ProjectSec")(72) = "0" Then
                    hdntransactionsNew.Value = "0"
                End If

                ' Only one edit restriction is recorded, and position 76 is checked first. If 76
                ' is denied, the result is "0&Edit Transaction" no matter what 78 and 80 hold.
                If Session("ProjectSec")(76) = "0" Then
                    hdntransactionEdit.Value = "0&Edit Transaction"
                ElseIf Session("ProjectSec")(78) = "0" Then
                    hdntransactionEdit.Value = "0&Preview and Print Transaction"
                ElseIf Session("ProjectSec")(80) = "0" Then
                    hdntransactionEdit.Value = "0&View Transaction"
                End If

                If Session("ProjectSec")(70) = "0" Then
                    hdnCanCreateInv.Value = "0"
                End If

                ' The saved sort is loaded on first load only. Later postbacks keep it in
                ' ViewState.
                fp_getGridSortOrder()

                gf_SaveUserPageView(Me, SecModules.Projects, "ProjectBilling&BillingTab=TransactionBtn", CType(Session("pid"), String))

                ' A "0" result means the project has no draft invoice, so only Create Invoice is
                ' offered. Otherwise the draft's Delete and Finalize links are shown and Create is
                ' disabled.
                If Invoice.HasDraftInvoice(Guid.Parse(CType(Session("pid"), String)).ToString, "1") = "0" Then
                    lnkCreateInv.Visible = True
                    lnkDeleteDraft.Visible = False
                    lnkCreateInv.Disabled = False

                    lnkFinDraft.Visible = False
                Else
                    lnkCreateInv.Visible = False
                    lnkDeleteDraft.Visible = True
                    lnkCreateInv.Disabled = True

                    lnkFinDraft.Visible = True
                End If

                ' Fills the invoice dialog's date boxes from the user's saved settings.
                fp_fillDates()
                ' The project's display type goes into a hidden helper field for client script.
                hdnHelper.Value = gf_ExecuteQueryScalar("SELECT project_type_display FROM project WHERE project_id = '" & Guid.Parse(CStr(Context.Session("pid"))).ToString & "'", CType(Context.Session("cnGlobal"), SqlConnection))
            Else
                ' Postbacks raised from script are routed by the name of the event source posted
                ' with the form. Each action runs before the totals below are worked out, so the
                ' refreshed figures already include it.
                If Me.Page.Request.Params.Get(postEventSourceID) = "fp_refund" Then
                    Me.fp_RefundPayment()

                ElseIf Request.Form(postEventSourceID).Trim() = "fp_FinalizeDraft" Then
                    fp_FinalizeDraft()

                ElseIf Request.Form(postEventSourceID).Trim() = "fp_deleteDraft" Then
                    fp_deleteDraft()
                End If
            End If
            ' Totals are recomputed on every request. They must be set before lf_FillInvoiceGrid,
            ' because the footer row built during DataBind reads ldProjectBal to decide whether to
            ' show the refund link.
            _totalinvoiced = Project.gf_ProjectTotalInvoiced(New System.Guid(Session("Pid").ToString), Session("gs_ol_client"), True)
            _totalpaid = Project.gf_ProjectTotalPaid(New System.Guid(Session("Pid").ToString), Session("gs_ol_client"))
            ldProjectBal = _totalinvoiced - _totalpaid

            lf_FillInvoiceGrid()

            totalinvoicedTxt.Text = _totalinvoiced.ToString
            totalpaidTxt.Text = _totalpaid.ToString
            ' Example: invoiced 1000 and paid 1200 show a balance of -200.
            projectbalanceTxt.Text = _totalinvoiced - _totalpaid

            billingclientTxt.Text = CStr(Session("clientname"))

            hdnclientid.Value = Session("clientid").ToString()

        Catch ex As Exception
            Trace.Warn(ex.Message)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "loadError", "alert('Unable to load project transactions.');", True)
        Finally
            ' The Finally and the call after it both run even when loading fails, so date and
            ' currency format info still reaches the client.
            gf_AddDateFormatInfo(Me)
        End Try

        gf_AddDateFormatAndCurrencyInfo(Me)

    End Sub

    ''' <summary>
    ''' Binds the grid to the project's transactions, limited by the optional from and to date boxes
    ''' and ordered by the sort held in ViewState. It also keeps the bound transaction IDs in
    ''' session for the My List action.
    ''' </summary>
    Private Sub lf_FillInvoiceGrid()


        Dim fd As Nullable(Of Date)
        Dim td As Nullable(Of Date)
        Try

            ' Falls back to the on-demand project ID when no project is selected in session.
            If Session("pid") Is Nothing Then
                Session("pid") = Session("pidOnDemand")
            End If

            ' Strips the culture display format from the date boxes so CDate can parse them.
            ' Page_PreRender puts the format back before rendering.
            gf_RemoveFormat(AOCulture.Format.AODate, transactionfromdateTxt, transactiontodateTxt)
            projectId = New Guid(Session("Pid").ToString)

            If projectId.HasValue Then

                ' An empty box leaves its bound as Nothing, which is passed on as no limit on that
                ' side.
                If Not transactionfromdateTxt.Text = "" Then fd = CDate(transactionfromdateTxt.Text)
                If Not transactiontodateTxt.Text = "" Then td = CDate(transactiontodateTxt.Text)

                Dim dtTransactions As DataTable = Transaction.gf_GetProjectTransactions(projectId.Value, 1, fd, td)
                If dtTransactions IsNot Nothing Then
                    Dim dv As New DataView(dtTransactions)
                    ' ViewState sortBy holds an expression such as "transaction_date ASC", and the
                    ' grid is bound to the sorted copy as a DataTable.
                    dv.Sort = CStr(ViewState.Item("sortBy"))
                    projecttransactionGrd.DataSource = dv.ToTable
                    projecttransactionGrd.DataBind()

                End If

                ' Each ID is wrapped in single quotes so that lnkcmd_mylist_Click can join the
                ' array straight into a SQL IN list.
                Dim transactionIDs() As String = (From p In CType(projecttransactionGrd.DataSource, DataTable).AsEnumerable() Select "'" & p.Field(Of Guid)("trans_id").ToString & "'").ToArray
                Session("transID") = transactionIDs
            End If
        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds up the Payment, Credit, Retainer and Refund columns of the bound table into the page
    ''' fields. It sums only when the grid source is not a DataView, and lf_FillInvoiceGrid binds a
    ''' DataTable.
    ''' </summary>
    Sub lf_settotal()
        If projecttransactionGrd.DataSource.GetType().ToString().ToUpper <> "System.Data.DataView".ToUpper Then
            'datatable
            Dim dt As DataTable = projecttransactionGrd.DataSource
            Decimal.TryParse(dt.Compute("Sum(Payment)", ""), tPayment)
            Decimal.TryParse(dt.Compute("Sum(Credit)", ""), tcredit)
            Decimal.TryParse(dt.Compute("Sum(Retainer)", ""), tretainer)
            Decimal.TryParse(dt.Compute("Sum(Refund)", ""), trefund)
        End If
    End Sub

    ''' <summary>
    ''' Adds sort tooltips to the header, hides the lock icon on unlocked rows, and fills the footer
    ''' with the column totals and, for an overpaid project, the refund amount.
    ''' </summary>
    Protected Sub projecttransactionGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projecttransactionGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To projecttransactionGrd.Columns.Count - 1
                ' The Edit column gets no sort tooltip.
                If Not projecttransactionGrd.Columns(i).HeaderText = "Edit" Then
                    e.Row.Cells(i).ToolTip = "Sort by " & projecttransactionGrd.Columns(i).HeaderText
                End If
            Next
        End If


        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                ' Only rows whose hidden lock value is "1" keep the lock image.
                If Not (TryCast(e.Row.FindControl("hndlock"), HiddenField).Value = "1") Then
                    TryCast(e.Row.FindControl("imglock"), System.Web.UI.WebControls.Image).Visible = False
                End If
            End If

            If e.Row.RowType = DataControlRowType.Footer Then

                ' The footer is bound after all data rows, so the sums here cover the whole bound
                ' table and not just the current page.
                lf_settotal()
                Dim lb As Label = TryCast(e.Row.FindControl("lblTotalPayment"), Label)
                If lb IsNot Nothing Then
                    lb.Text = gf_ApplyCurrencyFormat(tPayment, 2)
                End If

                lb = TryCast(e.Row.FindControl("lblTotalCredit"), Label)
                If lb IsNot Nothing Then
                    lb.Text = gf_ApplyCurrencyFormat(tcredit, 2)
                End If

                lb = TryCast(e.Row.FindControl("lblTotalRetainer"), Label)
                If lb IsNot Nothing Then
                    lb.Text = gf_ApplyCurrencyFormat(tretainer, 2)
                End If
                lb = TryCast(e.Row.FindControl("lblTotalRefund"), Label)
                If lb IsNot Nothing Then
                    lb.Text = gf_ApplyCurrencyFormat(trefund, 2)
                End If

                '----- show the refund link here
                If ldProjectBal < 0 Then
                    CType(e.Row.FindControl("lnkrefundAmount"), Label).Text = gf_ApplyCurrencyFormat(ldProjectBal, 2)
                    CType(e.Row.FindControl("lnkrefund"), LinkButton).Visible = True
                    CType(e.Row.FindControl("lnkrefundAmount"), Label).Visible = True
                    txtRefundAvail.Text = ldProjectBal * -1
                    txtRefundApply.Text = ldProjectBal * -1
                    hdnAmountToApply.Value = ldProjectBal * -1

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Moves to the requested page and binds again. The new page index must be set before
    ''' lf_FillInvoiceGrid calls DataBind.
    ''' </summary>
    Protected Sub projecttransactionGrd_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles projecttransactionGrd.PageIndexChanging

        projecttransactionGrd.PageIndex = e.NewPageIndex
        lf_FillInvoiceGrid()
    End Sub

    ''' <summary>
    ''' Puts the currency and date display formats back on the boxes, including those that
    ''' lf_FillInvoiceGrid stripped for parsing.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Try
            gf_ApplyFormat(AOCulture.Format.AOCurrency, totalinvoicedTxt, totalpaidTxt, projectbalanceTxt)
            gf_ApplyFormat(AOCulture.Format.AODate, transactionfromdateTxt, transactiontodateTxt)

        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the transactions currently shown in the grid into the shared search result set, then
    ''' sends the top-level window to the transaction list page in search mode for this project.
    ''' </summary>
    Protected Sub lnkcmd_mylist_Click(sender As Object, e As EventArgs) Handles lnkcmd_mylist.Click
        Try
            If Session("transID") IsNot Nothing Then

                Dim trsIDs() As String = Session("transID")
                If trsIDs IsNot Nothing AndAlso trsIDs.Length > 0 Then
                    ' The query is the list form's base SELECT plus its join clause, filtered by
                    ' the quoted IDs saved by lf_FillInvoiceGrid and ordered by transaction
                    ' number.
                    Dim sql As String = TransactionListf.gs_SQL & " " & "transaction_table" & " " & TransactionListf.gs_JoinClaus
                    sql = sql & " where transaction_table.trans_id IN (" & String.Join(", ", trsIDs) & ") ORDER BY " & "transaction_table" & ".trans_no "
                    SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", TypeHelper.gf_GetDataTable(sql))
                End If

            End If

            ' Redirects from script because the page runs two frames deep inside its parent.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "redirct", "javascript: parent.parent.window.location = '../ListForms/TransactionList.aspx?requestFromSearch=true&PTList=true&Page=Billing&pid=" & Session("pid") & "';", True)

            Exit Sub
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles both clear buttons, and the sender's ID decides which date bound is emptied before
    ''' the grid is bound again.
    ''' </summary>
    Protected Sub cmdcleardateFilter_Click(sender As Object, e As ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click
        Try

            If CType(sender, Web.UI.WebControls.ImageButton).ID = "cmdclearfromdate" Then
                transactionfromdateTxt.Text = ""
            Else : transactiontodateTxt.Text = ""
            End If
            lf_FillInvoiceGrid()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Either date box changing binds the grid again with the new range.
    ''' </summary>
    Protected Sub transactionfromdateTxt_TextChanged(sender As Object, e As EventArgs) Handles transactionfromdateTxt.TextChanged, transactiontodateTxt.TextChanged
        lf_FillInvoiceGrid()
    End Sub
    ''' <summary>
    ''' Cycles the clicked column's header class and sort expression, saves the choice per user, and
    ''' binds the grid again.
    ''' </summary>
    Private Sub projecttransactionGrd_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles projecttransactionGrd.Sorting
        Dim gridSort As String
        Try
            Dim sortBy As String

            ' Remembers the last sorted field and direction in ViewState.
            If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression.ToString
                ViewState("fs_LastSortOrder") = "DESC"
            End If

            ViewState("sortBy") = e.SortExpression
            ' Starts at column 1. Every other sortable column is reset to the no-sort class,
            ' keeping right alignment where it had it.
            For i As Integer = 1 To projecttransactionGrd.Columns.Count - 1
                If projecttransactionGrd.Columns(i).SortExpression <> "" Then
                    If e.SortExpression = projecttransactionGrd.Columns(i).SortExpression Then
                        ' For the clicked column the header class decides the new direction:
                        ' unsorted goes to DESC, ASC goes to DESC, and DESC goes to ASC. gridSort
                        ' records "columnIndex|class" for saving.
                        If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderNoSort") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass =
                                projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort",
                                                                                              "gridHeaderSortDESC")
                            gridSort = CStr((i)) & "|" & "gridHeaderSortDESC"
                            ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                        ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortASC") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass =
                                projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC",
                                                                                              "gridHeaderSortDESC")
                            gridSort = CStr((i)) & "|" & "gridHeaderSortDESC"
                            ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                        ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortDESC") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass =
                                projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC",
                                                                                              "gridHeaderSortASC")
                            gridSort = CStr((i)) & "|" & "gridHeaderSortASC"
                            ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                        ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                        Else
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    Else
                        If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                        Else
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                End If
            Next

            Dim gskey As String
            ' The setting is stored per user under "ProjectTransactionSortOrder|userId".
            gskey = "ProjectTransactionSortOrder" & "|" & Session("gs_user_Id").ToString

            ' Saved value format is "columnIndex|headerClass|sortExpression". Example: column 3
            ' sorted descending by amount gives "3|gridHeaderSortDESC|amount DESC", which
            ' fp_getGridSortOrder splits apart again.
            sortBy = gridSort & "|" & ViewState("sortBy")
            gf_WriteSettings("", gskey, sortBy)
            lf_FillInvoiceGrid()

            Dim dv As DataView = TryCast(projecttransactionGrd.DataSource, DataView)
            If dv Is Nothing Then
                Exit Sub
            Else
                Dim dtTransactions As DataTable = dv.ToTable()
                If dtTransactions IsNot Nothing Then
                    Dim dv1 As New DataView(dtTransactions)
                    dv1.Sort = CStr(ViewState.Item("sortBy"))
                    projecttransactionGrd.DataSource = dv1.ToTable
                    projecttransactionGrd.DataBind()
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Restores the user's saved sort on first load. With no saved value it sorts by
    ''' transaction_date ascending.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim gridSort As String
            Dim argkey As String

            argkey = "ProjectTransactionSortOrder" + "|" + Session("gs_user_Id")

            gridSort = gf_GetSettings("", argkey, "", "String")

            If gridSort = "" Then
                ViewState("sortBy") = "transaction_date ASC"
            Else
                ' Part 2 is the sort expression, part 0 the column index and part 1 the header
                ' class to restore. Any parsing error is swallowed, which leaves the grid with its
                ' default header classes.
                ViewState("sortBy") = gridSort.Split("|")(2)
                Dim colIndex As Integer = CInt(gridSort.Split("|")(0))
                ' Right-aligned columns keep their alignment class in front of the restored sort
                ' class.
                If projecttransactionGrd.Columns(colIndex).HeaderStyle.CssClass.ToString.Contains("textalignright") Then
                    projecttransactionGrd.Columns(colIndex).HeaderStyle.CssClass = "textalignright " & gridSort.Split("|")(1)
                Else
                    projecttransactionGrd.Columns(colIndex).HeaderStyle.CssClass = gridSort.Split("|")(1)

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Records a refund of the amount held in the hidden apply field as one Refund transaction with
    ''' a single matching item. The amount is read from the values that the footer set for an
    ''' overpaid project.
    ''' </summary>
    Private Sub fp_RefundPayment()
        Dim dtblExpenseTrans As DataTable
        Dim amntToapply As Decimal = gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(Me.hdnAmountToApply.Value)
        Dim totalexp As Decimal = gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(Me.txtRefundAvail.Text)

        ' Nothing is saved unless the amount is above zero.
        If IsNumeric(amntToapply) AndAlso amntToapply > 0 Then
            dtblExpenseTrans = New DataTable

            Dim trans As New Transaction(Guid.Parse(Session("Pid").ToString), Guid.Parse(Session("clientid").ToString), CType(Session("gs_ol_client"), Byte))
            trans.trans_id = System.Guid.NewGuid
            ' The transaction amount is stored as negative, and clc_refund turns it back to
            ' positive. Example: applying 200 gives amount -200 and clc_refund 200.
            trans.amount = CType(amntToapply * -1, Double)
            trans.clc_retainer = 0
            trans.clc_credit = 0
            trans.clc_payment = 0
            trans.clc_transaction_type = "Refund"
            trans.notes = "Refund"
            trans.clc_refund = trans.amount * -1
            trans.flag_payment = 0
            trans.flag_payment_to_retainer = 0
            trans.flag_credit = 0
            trans.flag_refund = 1

            trans.created_by_id = New Guid(Session("gs_user_id").ToString)
            trans.cl_client_id = 1
            trans.transaction_date = Now.Date
            trans.amounttoapply = amntToapply
            trans.flag_exported_to_accounting = 0
            trans.flag_retainer = 0
            trans.flag_payment_from_retainer = 0
            trans.create_date = Now.Date
            trans.Modify_date = Now.Date
            ' The balance left after the refund, stored as negative. Example: 200 available with
            ' 150 applied gives (200 - 150) * -1 = -50, and applying all 200 gives 0.
            trans.clc_account_balance = CType((totalexp - amntToapply) * -1, Double)
            Dim objtransitem As Object = New Object()
            objtransitem = New TransactionItem
            objtransitem.ol_client_id = 1 '    ol_client_id
            objtransitem.project_id = Guid.Parse(Session("Pid").ToString)
            objtransitem.trans_id = trans.trans_id
            objtransitem.trans_type = "Refund"
            objtransitem.tran_item_date = trans.transaction_date
            objtransitem.amount = amntToapply
            objtransitem._tProjectName = trans.clc_project_name
            objtransitem._tProjectnumber = trans.project_number

            objtransitem.created_by_id = New Guid(Session("gs_user_id").ToString)
            objtransitem.modify_date = Date.Now
            objtransitem.ol_client_id = 1
            objtransitem.notes = trans.notes
            objtransitem.create_date = Date.Now


            objtransitem.flag_refund = 1

            ' The item must be added before gf_save so it is saved with its parent transaction.
            trans.TransactionItems.Add(objtransitem)
            trans.gf_save()

        End If
    End Sub


    ''' <summary>
    ''' Saves the dialog's invoice and cutoff dates as user settings, reloads them into the boxes,
    ''' and generates a draft invoice for the project.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(sender As Object, e As EventArgs) Handles btnContinue.Click

        Dim LinvNo As String
        Dim beginBillingDate As Date
        Dim endBillingDate As Date


        Try
            'write into user setting table 
            gf_WriteSettings("", "INVOICEDATE", CType(gf_ConvertToSystemDate(hdninvoicedate.Value), String))
            gf_WriteSettings("", "CUTOFENDDATE", CType(gf_ConvertToSystemDate(hdncutofenddate.Value), String))
            ' An empty start date is saved as empty rather than converted.
            If Not hdncutofstartdate.Value = "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", CType(gf_ConvertToSystemDate(hdncutofstartdate.Value), String))
            Else
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If

            ' Reloads the boxes from the settings just written, so the billing range below comes
            ' from the saved values.
            fp_fillDates()

            ' Defaults: with no start date billing begins on 01/01/2000, and with no end date it
            ' ends today.
            If cutofstartdateTxt.Text <> "" Then
                beginBillingDate = gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            Else
                beginBillingDate = CDate("01/01/2000")
            End If

            If cutofenddateTxt.Text <> "" Then
                endBillingDate = gf_ConvertToSystemDate(cutofenddateTxt.Text)
            Else
                endBillingDate = Today.Date

            End If

            'Simplify ContactType in invoice module and create report
            'we don't show billtype year anymore so we always send false
            LinvNo = Invoice.gf_GenerateInvoice(Session("Pid").ToString, Me, gf_ConvertToSystemDate(hdninvoicedate.Value), beginBillingDate, endBillingDate, False, True, CBool(hdnPermitted.Value), hdnCustInvNo.Value)
            ' Results "4" to "7" are passed to client script as sDialog, and the Create Invoice
            ' link is put back. Any other non-empty result is the new draft's number.
            If LinvNo = "4" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return
            ElseIf LinvNo = "5" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True

                Return
            ElseIf LinvNo = "6" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return
            ElseIf LinvNo = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return

            ElseIf Not LinvNo = "" Then
                ' Once a draft exists only Delete and Finalize are offered. The custom number,
                ' preview flag and permission flag are cleared so they are not used again for the
                ' next invoice.
                hdnCustInvNo.Value = ""
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True
                Invoice.gf_PreviewInvoice(LinvNo, False, "", False, False)
                hdnChkPreview.Value = ""
                hdnPermitted.Value = "False"
            End If


        Catch ex As Exception
            Trace.Warn(ex.Message)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "invoiceError", "alert('Unable to generate the invoice.');", True)
        End Try

    End Sub

    ''' <summary>
    ''' Finalizes the project's draft invoice. On success it refreshes stored balances and the
    ''' client's billing color, then shows Create Invoice again; on failure the draft links stay.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim StrInvId As String = Guid.Parse(CType(Session("pid"), String)).ToString
        Dim msg As String = ""
        If Invoice.finalizeInvoice(StrInvId, msg) = True Then
            Dim dtblProjects As DataTable = Nothing
            dtblProjects = New DataTable
            ' The retainer and project balances are read from the first row returned for this
            ' client and project.
            dtblProjects = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString), 1, Session("pid").ToString())
            If dtblProjects IsNot Nothing AndAlso dtblProjects.Rows.Count > 0 Then
                Dim objproj As New Project()
                objproj.clc_project_retainer_balance = Convert.ToDouble(Decimal.Parse(dtblProjects.Rows(0)("clc_project_retainer_balance")))
                objproj.clc_t_project_balance = Convert.ToDouble(Decimal.Parse(dtblProjects.Rows(0)("clc_t_project_balance")))

                ' The same balances are written to both the returned row's project and the current
                ' session project.
                objproj.Update_project(Guid.Parse(dtblProjects.Rows(0)("project_id").ToString()), False) 'update the parent project
                objproj.Update_project(Guid.Parse(CType(Session("pid"), String)), False) 'update the current project
            End If
            Contact.gf_BillingColor(Session("clientid").ToString())

            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False
        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True

        End If


        ' Runs whether or not finalizing succeeded, so the dialog dates always reflect the saved
        ' settings.
        fp_fillDates()

    End Function

    ''' <summary>
    ''' Finds the project's draft invoice and deletes it. The links go back to Create Invoice when
    ''' deletion succeeds or when no draft was found.
    ''' </summary>
    Private Sub fp_deleteDraft()
        Dim sSQL As String
        Dim objSQLNative As New SQLNative
        Dim dr As SqlDataReader
        ' Starts as True, so a project with no draft still gets its links reset.
        Dim InvIdDelStatus As Boolean = True
        Try

            sSQL = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & Guid.Parse(CStr(Session("pid"))).ToString & "' AND flag_draft = 1"
            dr = objSQLNative.ExecuteSqlReader(sSQL)

            If dr.HasRows Then
                ' Only the first draft row is deleted.
                dr.Read()
                InvIdDelStatus = Invoice.deleteAnyInvoice(dr(0).ToString, Session("pid").ToString, Session("gs_ol_client").ToString, True)
            End If
            If InvIdDelStatus Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If

        Catch ex As Exception
            Trace.Warn(ex.Message)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "draftError", "alert('Unable to delete the draft invoice.');", True)
        Finally
            ' The reader is closed even after an error, and the Nothing check covers a failure
            ' before it was opened.
            If dr IsNot Nothing Then dr.Close()

        End Try
        fp_fillDates()

    End Sub

    ''' <summary>
    ''' Loads the saved invoice, cutoff end and cutoff start dates, formats them for display, and
    ''' copies each into both its hidden field and its visible text box so client script and the
    ''' dialog agree.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim Linvdate As String
        Dim Lcutofdate As String
        Dim Lcutofsdate As String


        Linvdate = gf_ApplyDateFormat(gf_GetSettings("", "INVOICEDATE", "", "String"))
        Lcutofdate = gf_ApplyDateFormat(gf_GetSettings("", "CUTOFENDDATE", "", "String"))
        Lcutofsdate = gf_ApplyDateFormat(gf_GetSettings("", "CUTOFSTARTDATE", "", "String"))

        hdncutofenddate.Value = Lcutofdate
        hdninvoicedate.Value = Linvdate
        invoicedateTxt.Text = Linvdate
        cutofenddateTxt.Text = Lcutofdate
        hdncutofstartdate.Value = Lcutofsdate

        cutofstartdateTxt.Text = Lcutofsdate

    End Sub


End Class

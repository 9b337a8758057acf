' Generates invoices for a project and prepares their expense slips. It also rolls phase totals
' forward or back when an invoice changes state. gf_GenerateInvoice reads the project's billing
' settings into a new Invoice and passes it to gf_CreateInvoice. The private expense routines
' share one piece of state, the Invoice's expenseSQLQuery list of quoted slip ids:
' getUnbilledExpenseSlips fills it, and setNonReimbExpenses, applyExpMarkup, applyTax_expense and
' getTotal_expense each select by it. applyExpMarkup writes the markup column that the tax and
' total routines read, and getTotal_expense folds that markup into invoiced_amount and rounds the
' tax total set by applyTax_expense.
Imports ArchiOffice.mdlGlobalFunctions
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports ArchiOffice.mdlGenInvoiceFunctions
Imports ArchiOffice.Constant
Imports System.Web
Imports System.Web.UI
Imports Microsoft.VisualBasic

Partial Public Class Invoice

    ''' <summary>
    ''' For each phase of the project, rolls this invoice's billed fees and slip totals into the
    ''' phase's running figures. Finalized adds them and any other action subtracts them, so the
    ''' other actions undo what finalizing added. Always returns True, including when the query
    ''' yields no table.
    ''' </summary>
    Public Shared Function fp_UpdatePhaseCals(ByVal pProjID As String, ByVal pInvID As String, ByVal pInvAction As Action) As Boolean
        Dim rsPhase As New DataTable
        Dim strSQLString As String
        ' One phase object is reused for every row; its calculated fields are zeroed at the end of
        ' each pass, so a row with no stored value starts from 0 rather than from the previous
        ' phase's figures.
        Dim lobjPhase As New project_phase
        Dim lcInvoicedFees_Fixed As Decimal
        '- updating fields for phases where time/ expense are exists for current invoice
        strSQLString = "SELECT ISNULL(t.total, 0) as total, pp.* From project_phase pp " & _
                        "LEFT JOIN (SELECT SUM(ISNULL(total,0)) as total, phase_id from time_expense " & _
                        "where invoice_id = '" & Replace(pInvID, "'", "''") & "' group by phase_id) t " & _
                        "ON pp.project_phase_id = t.phase_id where pp.project_id = '" & Replace(pProjID, "'", "''") & "'"
        ' The LEFT JOIN keeps phases with no slips on this invoice, and ISNULL gives them a total
        ' of 0, so those phases are still updated.
        rsPhase = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQLString)

        If rsPhase Is Nothing Then Return True
        For Each lrowPhase As DataRow In rsPhase.Rows

            '- invoiced fees fixed
            If IsNumeric(lrowPhase("clc_invoiced_fees_fixed")) Then
                lobjPhase.clc_invoiced_fees_fixed = lrowPhase("clc_invoiced_fees_fixed")
            End If

            If IsNumeric(lrowPhase("invoice_bill_fees")) Then
                If Not IsNumeric(lobjPhase.clc_invoiced_fees_fixed) Then
                    lobjPhase.clc_invoiced_fees_fixed = 0
                End If
                If pInvAction = Action.Finalized Then
                    ' Example: a stored 1,000 invoiced plus 250 billed on this invoice gives 1,250
                    ' when finalized and 750 for any other action.
                    lobjPhase.clc_invoiced_fees_fixed += lrowPhase("invoice_bill_fees")
                Else
                    lobjPhase.clc_invoiced_fees_fixed -= lrowPhase("invoice_bill_fees")
                End If
            End If

            If IsNumeric(lrowPhase("budget_fees_fixed") & "") Then
                If lrowPhase("budget_fees_fixed") > 0 Then
                    ' Invoiced percent is a fraction of the fixed budget, e.g. 1,250 / 5,000 =
                    ' 0.25; with no positive budget it stays at the 0 left by the reset.
                    lobjPhase.clc_invoiced_percent = lobjPhase.clc_invoiced_fees_fixed / lrowPhase("budget_fees_fixed")
                End If
            End If

            '- Actual Percent Cap
            If IsNumeric(lrowPhase("total") & "") Then
                If pInvAction = Action.Finalized Then
                    ' Starts from the stored cap figure, or 0 when it is blank, then adds or
                    ' subtracts this invoice's slip total for the phase.
                    lobjPhase.clc_actual_percent_cap = IIf(IsNumeric(lrowPhase("clc_actual_percent_cap") & ""), lrowPhase("clc_actual_percent_cap"), 0) + lrowPhase("total")
                Else
                    lobjPhase.clc_actual_percent_cap = IIf(IsNumeric(lrowPhase("clc_actual_percent_cap") & ""), lrowPhase("clc_actual_percent_cap"), 0) - lrowPhase("total")
                End If
            End If

            ' The per-invoice billing inputs are cleared once they have been moved into the
            ' running totals, so the next invoice starts from zero.
            lobjPhase.invoice_bill_fees = 0
            lobjPhase.invoice_bill_percent = 0
            lobjPhase.Update_project_phase(lrowPhase("project_phase_id"), False)

            lobjPhase.clc_invoiced_fees_fixed = 0
            lobjPhase.clc_invoiced_percent = 0
            lobjPhase.clc_actual_percent_cap = 0

        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns the invoice_number of the project's invoice with the latest create_date for the
    ''' session's client, or an empty string on any error. When several invoices share that date,
    ''' TOP 1 without an ORDER BY takes any one of them.
    ''' </summary>
    Public Shared Function getLastInvoiceNumber(ByVal pProjectID As String) As String

        Dim lrsInvoice As SqlDataReader
        Dim strSQLString As String
        Dim SQLNative As New SQLNative
        Dim lcInvNum As String
        Try
            '- get the last invoice for the project

            strSQLString = "SELECT I.invoice_number "
            strSQLString &= "FROM invoice I "
            strSQLString &= "WHERE I.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " "
            strSQLString &= "AND I.project_id = '" & Replace(pProjectID, "'", "''") & "' AND I.invoice_id = "
            strSQLString += "(SELECT TOP 1 invoice_id FROM invoice WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " "
            strSQLString &= "AND project_id = '" & Replace(pProjectID, "'", "''") & "' AND create_date = (SELECT MAX(create_date) FROM invoice WHERE "
            strSQLString &= "project_id = '" & Replace(pProjectID, "'", "''") & "'))"

            lrsInvoice = SQLNative.ExecuteSqlReader(strSQLString)

            If lrsInvoice.HasRows Then
                lrsInvoice.Read()
                lcInvNum = "" & lrsInvoice("invoice_number")
            End If

            lrsInvoice.Close()

            Return lcInvNum
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest invoice_date among the project's other invoices, excluding the one passed
    ''' in; any exception yields today's date instead.
    ''' </summary>
    Public Shared Function getLastInvoiceDate(ByVal objinv As Invoice) As Date
        Dim datLastInvdate As Date
        Try

            datLastInvdate = gf_ExecuteQueryScalar("SELECT MAX(invoice_date) FROM invoice WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND project_id = '{" & objinv.project_id.ToString & "}' AND invoice_id <> '{" & objinv.invoice_id.ToString & "}'", HttpContext.Current.Session("cnGlobal"))
        Catch ex As Exception
            datLastInvdate = Today
        End Try

        Return datLastInvdate

    End Function

    ''' <summary>
    ''' Builds an Invoice from the project's project_bill row and creates it through
    ''' gf_CreateInvoice. Returns the new invoice id on success. When a draft already exists, it
    ''' alerts and returns "". Any other result code comes back as text only when pShowMsg is True,
    ''' otherwise as "". An exception or a missing billing row also gives "" unless pShowMsg is set.
    ''' </summary>
    Public Shared Function gf_GenerateInvoice(ByVal pProjId As String, ByVal pPage As Page, ByVal sDate As Date, Optional ByVal pCutOffStart As Date = Nothing _
                                              , Optional pCutOffEnd As Date = Nothing, Optional ByVal pPreview As Boolean = False, Optional pShowMsg As Boolean = False _
                                              , Optional ByVal pIsPermitted As Boolean = False, Optional ByVal sCustInvNum As String = "") As String

        Dim lngInvID As String
        Dim lintRetVal As Integer
        Dim lblnCutOffDate As Boolean = False
        Dim lobjInv As Invoice = New Invoice
        Dim lblnShowRet As Boolean
        Dim lblnShowBal As Boolean
        Dim lrsProjects_gp As DataTable = New DataTable

        Try
            lrsProjects_gp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM project_bill WHERE project_id = '" & Replace(pProjId, "'", "''") & "'")
            If lrsProjects_gp IsNot Nothing AndAlso lrsProjects_gp.Rows.Count > 0 Then

                ' Blank or non-numeric cap and markup amounts are written back into the row as 0,
                ' so the later IsNumeric reads see a number.
                If Not IsNumeric(lrsProjects_gp.Rows(0).Item("hourly_cap_amount").ToString) Then
                    lrsProjects_gp.Rows(0).Item("hourly_cap_amount") = 0
                End If

                If Not IsNumeric(lrsProjects_gp.Rows(0).Item("expense_markup_amount").ToString) Then
                    lrsProjects_gp.Rows(0).Item("expense_markup_amount") = 0
                End If

                '- assgin standart master data
                lobjInv.project_id = Guid.Parse(pProjId)
                lobjInv.ol_client_id = HttpContext.Current.Session("gs_ol_client")

                ' A supplied start date marks the invoice as date-limited; otherwise the start
                ' falls back to the fixed date 01/01/2000 and lblnCutOffDate stays False.
                If pCutOffStart <> Nothing Then
                    lobjInv.cutOffStart = gf_GetMeDate(pCutOffStart)
                    lblnCutOffDate = True
                Else
                    lobjInv.cutOffStart = CDate("01/01/2000")
                End If

                ' Without an end date the cut-off runs to today.
                If pCutOffEnd <> Nothing Then
                    lobjInv.cutOffEnd = gf_GetMeDate(CStr(pCutOffEnd))
                Else
                    lobjInv.cutOffEnd = Today.Date
                End If

                lobjInv.invoice_date = CDate(gf_GetMeDate(sDate.ToString))
                lobjInv.invoice_method = lrsProjects_gp.Rows(0)("invoice_method").ToString
                lobjInv.user_id = Guid.Parse(HttpContext.Current.Session("gs_user_id").ToString)
                lobjInv.expense_markup_by = lrsProjects_gp.Rows(0)("expense_markup_by").ToString
                lobjInv.invoice_message = lrsProjects_gp.Rows(0)("invoice_message").ToString
                lobjInv.alt_invoice_number = sCustInvNum

                ' The markup amount becomes expenseMarkup, which applyExpMarkup uses either as a
                ' multiplier or as a flat value, depending on expense_markup_by.
                If IsNumeric(lrsProjects_gp.Rows(0)("expense_markup_amount").ToString) Then
                    lobjInv.expenseMarkup = CDbl(lrsProjects_gp.Rows(0)("expense_markup_amount").ToString)
                End If

                ' Only the exact text "1" turns time or expense display on; anything else leaves
                ' the Invoice default.
                If lrsProjects_gp.Rows(0)("flag_invoice_time").ToString = "1" Then
                    lobjInv.timeShow = True
                End If

                If lrsProjects_gp.Rows(0)("flag_invoice_exp").ToString = "1" Then
                    lobjInv.expenseShow = True
                End If
                ' adjustment_by "0" selects a percentage adjustment; any other value, including
                ' blank, selects a dollar amount.
                If lrsProjects_gp.Rows(0)("adjustment_by").ToString = "0" Then
                    lobjInv.adjustmentBy = "%"
                Else
                    lobjInv.adjustmentBy = "$"
                End If
                ' Non-numeric adjustment settings default to 0.
                lobjInv.adjustmentApplyTo = IIf(IsNumeric(lrsProjects_gp.Rows(0)("adjustment_apply_to").ToString), lrsProjects_gp.Rows(0)("adjustment_apply_to").ToString, 0)
                lobjInv.adjustmentValue = IIf(IsNumeric(lrsProjects_gp.Rows(0)("adjustment_amount").ToString), lrsProjects_gp.Rows(0)("adjustment_amount").ToString, 0)
                lobjInv.adjustmentMethod = IIf(IsNumeric(lrsProjects_gp.Rows(0)("adjustment_type").ToString), lrsProjects_gp.Rows(0)("adjustment_type").ToString, 0)
                lobjInv.cap = 0
                lobjInv.capAmount = 0
                ' Both branches load the cap flag and amount; only the DSE/DPE method also loads
                ' the multiplier rate and type.
                Select Case lobjInv.invoice_method
                    Case "Multiple of DSE/DPE"
                        lobjInv.cap = IIf(IsNumeric(lrsProjects_gp.Rows(0)("flag_cap").ToString), lrsProjects_gp.Rows(0)("flag_cap").ToString, 0)
                        lobjInv.capAmount = IIf(IsNumeric(lrsProjects_gp.Rows(0).Item("hourly_cap_amount")), lrsProjects_gp.Rows(0).Item("hourly_cap_amount"), 0)
                        lobjInv.dpesMult = IIf(IsNumeric(lrsProjects_gp.Rows(0)("dsedpe_rate").ToString), lrsProjects_gp.Rows(0)("dsedpe_rate").ToString, 0)
                        lobjInv.dpesType = lrsProjects_gp.Rows(0)("dsedpe_type").ToString
                    Case Else
                        lobjInv.cap = IIf(IsNumeric(lrsProjects_gp.Rows(0)("flag_cap").ToString), lrsProjects_gp.Rows(0)("flag_cap").ToString, 0)
                        lobjInv.capAmount = IIf(IsNumeric(lrsProjects_gp.Rows(0).Item("hourly_cap_amount")), lrsProjects_gp.Rows(0).Item("hourly_cap_amount"), 0)
                End Select

                ' Any value other than "0", including blank, turns the retainer display on;
                ' balance due below follows the same rule.
                If Not lrsProjects_gp.Rows(0)("flag_show_retainer") & "" = "0" Then
                    lblnShowRet = True
                Else
                    lblnShowRet = False
                End If

                If Not lrsProjects_gp.Rows(0)("invoice_balance_due") & "" = "0" Then
                    lblnShowBal = True
                Else
                    lblnShowBal = False
                End If

                ' Each display flag is 1 only when the column holds "1", and 0 otherwise.
                lobjInv.flag_detaileddraft = If((lrsProjects_gp.Rows(0)("flag_show_detailed_draft").ToString() = "1"), 1, 0)
                lobjInv.flag_show_basic = If((lrsProjects_gp.Rows(0)("flag_show_basic").ToString() = "1"), 1, 0)
                lobjInv.flag_show_additional = If((lrsProjects_gp.Rows(0)("flag_show_additional").ToString() = "1"), 1, 0)
                '- Withput any action pass the object
                lintRetVal = gf_CreateInvoice(True, lobjInv, lblnCutOffDate, lblnShowRet, lblnShowBal, lngInvID, pIsPermitted, pPreview)


                ' The result code chooses the return: 0 hands back lngInvID as left by
                ' gf_CreateInvoice, and 1 means a draft invoice already exists.
                If lintRetVal = 0 Then
                    Return lngInvID
                ElseIf lintRetVal = 1 Then
                    Alert.Show("Draft Invoice already there")

                    Return ""
                End If
            End If

            Return If(pShowMsg = True, lintRetVal, "")
        Catch ex As Exception
            Return ""
        End Try

    End Function

#Region " UnBilled Expenses "
    ''' <summary>
    ''' Finds completed, approved or no-charge expense slips (slip_type_id 2) that have a charge
    ''' status set and fall inside the cut-off dates. It appends their quoted ids to
    ''' objInv.expenseSQLQuery for the later IN (...) queries.
    ''' </summary>
    Private Shared Function getUnbilledExpenseSlips(ByRef objInv As Invoice, ByVal pCutOffDateStart As String, ByVal pCutOffDateEnd As String)
        Dim lrsExp As DataTable = New DataTable
        Dim strSQLString As String
        strSQLString = ""
        '- edited 14-12-2012 changed slip_type_id from 1,3 to only 2
        ' 11-24-2015 - invoice any charge state regardless of charged
        strSQLString = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C WHERE TE.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND TE.project_id = '" & objInv.project_id.ToString & "' AND (TE.completion_image LIKE '%slip_complete%' " _
            & "OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%slip_nocharge%') AND (TE.charge_status_id <>-1 AND TE.charge_status_id IS NOT NULL) AND U.contact_id = C.contact_id AND TE.user_id = U.user_id AND TE.slip_type_id = 2 "

        ' When the project requires slip approval, only approved slips qualify.
        If CShort(gf_ExecuteQueryScalar("SELECT ISNULL(flag_slip_approval,0) From project WHERE project_id='" & objInv.project_id.ToString & "'", HttpContext.Current.Session("cnGlobal"))) = 1 Then                ' flag check
            strSQLString &= "AND TE.flag_approved =1 "
        End If

        ' Without a valid start date, only the end bound applies.
        If IsDate(pCutOffDateStart) Then
            strSQLString &= "AND TE.slip_date >= '" & Replace(pCutOffDateStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        Else
            strSQLString &= " AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        End If

        strSQLString &= " ORDER BY TE.slip_date ASC "

        lrsExp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQLString)

        If Not lrsExp Is Nothing Then
            If lrsExp.Rows.Count > 0 Then
                For Each lrow As DataRow In lrsExp.Rows
                    ' Each id is written as 'id' followed by a comma and space. For example, two
                    ' slips give "'A', 'B', " and the trailing separator is cut below.
                    objInv.expenseSQLQuery &= "'"
                    objInv.expenseSQLQuery &= lrow(0).ToString
                    objInv.expenseSQLQuery &= "'"
                    objInv.expenseSQLQuery &= ", "

                Next
            End If
        End If

        '- remove last comma
        If objInv.expenseSQLQuery <> "" Then
            ' Remove from the last comma drops the comma and the space after it, leaving "'A',
            ' 'B'". If no slip matched, the list stays empty and nothing is removed.
            objInv.expenseSQLQuery = objInv.expenseSQLQuery.Remove(objInv.expenseSQLQuery.LastIndexOf(","))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Sets invoiced_amount to 0 on each listed slip whose flag_reimbursable is "1"; other slips
    ''' are not touched. Returns True regardless of what was found.
    ''' </summary>
    Private Shared Function setNonReimbExpenses(ByVal objInv As Invoice)

        Dim lrsExp As Data.DataTable = New Data.DataTable
        Dim strSQLString As String
        Dim SQLNative As New SQLNative

        ' 02/03/09 - Adding flag_reimbursable
        strSQLString = "SELECT time_expense_id, flag_reimbursable FROM time_expense WHERE time_expense_id IN (" & objInv.expenseSQLQuery & ")"

        lrsExp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQLString)

        If Not lrsExp Is Nothing Then
            If lrsExp.Rows.Count > 0 Then
                For i As Integer = 0 To lrsExp.Rows.Count - 1
                    If lrsExp.Rows(i).Item("flag_reimbursable") & "" = "1" Then
                        strSQLString = "UPDATE time_expense SET invoiced_amount = 0 WHERE time_expense_id = '" & lrsExp.Rows(i).Item("time_expense_id").ToString & "'"
                        SQLNative.ExecuteSql(strSQLString, False)
                    End If
                Next
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Computes and stores each listed slip's markup and sums all of them into
    ''' expense_markup_amount.
    ''' </summary>
    Private Shared Function applyExpMarkup(ByRef objInv As Invoice)
        '- markup applied for a given invoice

        Dim lcCalMarkupAmnt As Decimal = 0
        Dim lcMarkupAmnt As Decimal = 0
        Dim lrsExp As Data.DataTable = New Data.DataTable
        Dim strSQLString As String
        Dim SQLNative As New SQLNative
        Dim i As Integer

        strSQLString = "SELECT time_expense_id, flag_markup, invoiced_amount FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        lrsExp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQLString)

        If Not lrsExp Is Nothing Then
            If lrsExp.Rows.Count > 0 Then
                For i = 0 To lrsExp.Rows.Count - 1
                    ' With markup by 0, a marked slip's markup is invoiced_amount times
                    ' expenseMarkup, e.g. 200 × 0.1 = 20. With markup by 1, each marked slip with
                    ' a non-zero amount gets the flat expenseMarkup, e.g. 15 whatever the amount.
                    ' Every other slip gets 0.
                    If (objInv.expense_markup_by = 0) And (lrsExp.Rows(i).Item("flag_markup") & "") = "1" Then            '- 2 option markup flat
                        lcMarkupAmnt = lrsExp.Rows(i).Item("invoiced_amount") * objInv.expenseMarkup
                    ElseIf (objInv.expense_markup_by = 1) And (lrsExp.Rows(i).Item("flag_markup") & "") = "1" And (IsNumeric(lrsExp.Rows(i).Item("invoiced_amount") & "") AndAlso CDec(lrsExp.Rows(i).Item("invoiced_amount")) <> 0) Then
                        lcMarkupAmnt = objInv.expenseMarkup
                    Else
                        lcMarkupAmnt = 0
                    End If

                    lcCalMarkupAmnt += lcMarkupAmnt
                    ' Every slip's markup column is rewritten, including 0 for unmarked slips, so
                    ' an earlier markup value does not carry into the totals.
                    strSQLString = "UPDATE time_expense SET markup = " & lcMarkupAmnt & " WHERE time_expense_id = '" & lrsExp.Rows(i).Item("time_expense_id").ToString & "'"
                    SQLNative.ExecuteSql(strSQLString, False)
                Next
            End If
        End If

        objInv.expense_markup_amount = CDbl(lcCalMarkupAmnt)

        Return True

    End Function

    ''' <summary>
    ''' Taxes each listed slip through applyTax, reading the per-slip result back from objInv.tax1
    ''' and tax2 after each call. It sums those results into expenseTax1, expenseTax2 and their
    ''' total. The rows it passes carry ISNULL defaults of 0 and the markup stored by
    ''' applyExpMarkup.
    ''' </summary>
    Private Shared Function applyTax_expense(ByRef objInv As Invoice)

        Dim i As Integer
        Dim lrsExp As DataTable = New DataTable
        Dim strSQLString As String
        Dim lcExp_tax1 As Double '- calculated amount
        Dim lcExp_tax2 As Double '- calculated amount
        Dim lcExp_tax1_s As Double '- after assignment(summation)
        Dim lcExp_tax2_s As Double '- after assignment(summation)

        strSQLString = "SELECT  time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, " _
            & "isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup, " _
            & "isnull(flag_tax1,0) as flag_tax1, isnull(flag_tax2,0) as flag_tax2 FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"
        lrsExp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQLString)

        If Not lrsExp Is Nothing Then
            If lrsExp.Rows.Count > 0 Then
                For i = 0 To lrsExp.Rows.Count - 1
                    applyTax((lrsExp.Rows(i)), objInv)
                    lcExp_tax1 = objInv.tax1
                    lcExp_tax2 = objInv.tax2
                    lcExp_tax1_s = lcExp_tax1_s + lcExp_tax1
                    lcExp_tax2_s = lcExp_tax2_s + lcExp_tax2

                Next
            End If
        End If

        objInv.expenseTax1 = lcExp_tax1_s
        objInv.expenseTax2 = lcExp_tax2_s
        objInv.expenseTaxTotal = lcExp_tax1_s + lcExp_tax2_s

        Return True

    End Function

    ''' <summary>
    ''' Adds each slip's markup into its invoiced_amount, writes the result back and totals the
    ''' expenses. Running it twice on the same slips would add markup again, because the stored
    ''' amount already includes it.
    ''' </summary>
    Private Shared Function getTotal_expense(ByRef objInv As Invoice)

        Dim lcTotal_invAmnt_exp As Decimal
        Dim lrsExp As DataTable = New DataTable
        Dim strSQLString As String
        Dim SQLNative As New SQLNative
        Dim i As Integer

        strSQLString = "SELECT time_expense_id, ISNULL(invoiced_amount,0) As invoiced_amount, ISNULL(markup,0) As markup FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        lrsExp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQLString)

        If Not lrsExp Is Nothing Then
            If lrsExp.Rows.Count > 0 Then
                For i = 0 To lrsExp.Rows.Count - 1
                    '- 12/01/09 removed datatype condition

                    strSQLString = "UPDATE time_expense SET invoiced_amount = "
                    ' Both parts are rounded to cents away from zero before they are added, e.g.
                    ' 10.005 + 1.125 becomes 10.01 + 1.13 = 11.14.
                    lrsExp.Rows(i)("invoiced_amount") = Decimal.Round(CDec(lrsExp.Rows(i).Item("invoiced_amount")), 2, MidpointRounding.AwayFromZero) + Decimal.Round(CDec(lrsExp.Rows(i).Item("markup")), 2, MidpointRounding.AwayFromZero)
                    lcTotal_invAmnt_exp += lrsExp.Rows(i).Item("invoiced_amount")               ' overall total

                    ' 12-01-09 invoiced_amount = invoiced_amount + markup
                    If Not lrsExp.Rows(i).Item("markup") Is DBNull.Value Then
                        strSQLString &= lrsExp.Rows(i).Item("invoiced_amount").ToString
                        strSQLString &= " WHERE time_expense_id = '" & lrsExp.Rows(i).Item("time_expense_id").ToString & "'"
                        SQLNative.ExecuteSql(strSQLString, False)
                    End If
                Next
            End If
        End If

        ' The expense total is rounded again to cents. expenseTaxTotal, summed by
        ' applyTax_expense, is rounded here and then added to the total, e.g. 11.14 + 0.89 =
        ' 12.03.
        objInv.expenseTotal = CDbl(Decimal.Round(lcTotal_invAmnt_exp, 2, MidpointRounding.AwayFromZero))
        objInv.expenseTaxTotal = CDbl(Decimal.Round(CDec(objInv.expenseTaxTotal), 2, MidpointRounding.AwayFromZero))       ' 12-01-09 changes rounding the calculated exepense tax 
        objInv.expenseTotal_withTax = objInv.expenseTotal + objInv.expenseTaxTotal              ' adding tax with exp total
        Return True

    End Function
#End Region

End Class

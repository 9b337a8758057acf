Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Configuration

Partial Public Class Invoice

    ''' <summary>
    ''' For every phase of the project, recomputes the stored invoiced-fee, invoiced-percent and
    ''' actual-cap totals when an invoice is finalized or undone. The invoice's fees and slip totals
    ''' are added for Action.Finalized and subtracted for any other action, such as Deleted. The
    ''' method returns True on every path.
    ''' </summary>
    Public Shared Function fp_UpdatePhaseCals(ByVal pProjID As String, ByVal pInvID As String, ByVal pInvAction As Invoice.Action) As Boolean
        Dim vSQLStmt As String
        Dim vDataTable As New DataTable
        Dim vPhase_data As New project_phase

        ' Each phase row gets "total", the sum of time_expense totals booked to this invoice for
        ' that phase. Phases with no slips on the invoice get 0 through the LEFT JOIN and the
        ' outer ISNULL, so the column is never NULL.
        vSQLStmt = "SELECT ISNULL(t.total, 0) as total, pp.* " & _
                "From project_phase pp " & _
                "LEFT JOIN (SELECT SUM(ISNULL(total,0)) as total, phase_id from time_expense where invoice_id = '" & Replace(pInvID, "'", "''") & "' group by phase_id) t ON pp.project_phase_id = t.phase_id " & _
                "where pp.project_id = '" & Replace(pProjID, "'", "''") & "'"

        vDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), vSQLStmt)
        ' When no table comes back, nothing is updated and the method still reports True.
        If vDataTable Is Nothing Then Return True

        ' vPhase_data is one object reused for every row. Its calculated fields are zeroed at the
        ' end of each pass, so one phase's figures cannot carry into the next.
        For i = 0 To vDataTable.Rows.Count - 1
            ' A non-numeric stored value leaves the field as it was, which is 0 after the reset of
            ' the previous pass.
            If IsNumeric(vDataTable.Rows(i).Item("clc_invoiced_fees_fixed")) Then
                vPhase_data.clc_invoiced_fees_fixed = vDataTable.Rows(i).Item("clc_invoiced_fees_fixed")
            End If

            ' Example: stored 300 and bill fees 200 give 500 on finalize, or 100 on undo.
            If IsNumeric(vDataTable.Rows(i).Item("invoice_bill_fees")) Then
                If Not IsNumeric(vPhase_data.clc_invoiced_fees_fixed) Then vPhase_data.clc_invoiced_fees_fixed = 0

                If pInvAction = Invoice.Action.Finalized Then
                    'Add Total only if invAction is finalized.
                    vPhase_data.clc_invoiced_fees_fixed += vDataTable.Rows(i).Item("invoice_bill_fees")
                Else
                    'Else we need to subtract to undo it because after finalize invoice its update fucntion called in finalize fn. and here we are updating for draft invoice
                    vPhase_data.clc_invoiced_fees_fixed -= vDataTable.Rows(i).Item("invoice_bill_fees")
                End If
            End If


            ' The percent is a fraction, not scaled by 100. For example, 500 invoiced against a
            ' budget of 1000 gives 0.5. A budget of zero or less leaves the percent at 0, so there
            ' is no division by zero.
            If IsNumeric(vDataTable.Rows(i).Item("budget_fees_fixed") & "") Then
                If vDataTable.Rows(i).Item("budget_fees_fixed") > 0 Then
                    vPhase_data.clc_invoiced_percent = vPhase_data.clc_invoiced_fees_fixed / vDataTable.Rows(i).Item("budget_fees_fixed")
                End If
            End If

            ' The ISNULL in the query makes this test pass for every row. A non-numeric stored cap
            ' counts as 0 before the invoice total is added or subtracted.
            If IsNumeric(vDataTable.Rows(i).Item("total") & "") Then

                If pInvAction = Invoice.Action.Finalized Then
                    'Add Total only if invAction is finalized.
                    vPhase_data.clc_actual_percent_cap = IIf(IsNumeric(vDataTable.Rows(i).Item("clc_actual_percent_cap") & ""), vDataTable.Rows(i).Item("clc_actual_percent_cap"), 0) + vDataTable.Rows(i).Item("total")
                Else
                    'Else we need to subtract to undo it because after finalize invoice its update fucntion called in finalize fn. and here we are updating for draft invoice
                    vPhase_data.clc_actual_percent_cap = IIf(IsNumeric(vDataTable.Rows(i).Item("clc_actual_percent_cap") & ""), vDataTable.Rows(i).Item("clc_actual_percent_cap"), 0) - vDataTable.Rows(i).Item("total")
                End If
            End If

            ' The phase's pending bill amounts are cleared in the same update that saves the new
            ' totals, so they are not counted twice.
            vPhase_data.invoice_bill_fees = 0
            vPhase_data.invoice_bill_percent = 0
            vPhase_data.Update_project_phase(vDataTable.Rows(i).Item("project_phase_id"), False)
            ' These resets must follow the update. Moving them before it would save zeros.
            vPhase_data.clc_invoiced_fees_fixed = 0
            vPhase_data.clc_invoiced_percent = 0
            vPhase_data.clc_actual_percent_cap = 0
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the invoice number of the project's invoice with the latest create_date. When no row
    ''' matches, InvNum is never assigned, so Nothing is returned. Any exception gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function getLastInvoiceNumber(ByVal pProjectID As String) As String
        Dim objsql As New SQLNative
        Dim rstable As SqlDataReader
        Dim sqlstmt As String
        Dim InvNum As String

        ' The session client id is inserted without quotes, so it must be numeric for the
        ' statement to parse. The innermost MAX(create_date) is filtered by project only. TOP 1
        ' picks a single invoice when several share that latest date.
        Try
            sqlstmt = "SELECT I.invoice_number FROM invoice I WHERE I.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " "
            sqlstmt &= "AND I.project_id = '" & Replace(pProjectID, "'", "''") & "' AND I.invoice_id = "
            sqlstmt &= "(SELECT TOP 1 invoice_id FROM invoice WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " "
            sqlstmt &= "AND project_id = '" & Replace(pProjectID, "'", "''") & "' AND create_date = (SELECT MAX(create_date) FROM invoice WHERE "
            sqlstmt &= "project_id = '" & Replace(pProjectID, "'", "''") & "'))"

            rstable = objsql.ExecuteSqlReader(sqlstmt)

            'Retrieve record anyway
            If rstable.HasRows Then
                rstable.Read()
                InvNum = rstable("invoice_number") & ""
            End If
            ' The reader is closed on the normal path only. An exception skips this line.
            rstable.Close()

            getLastInvoiceNumber = InvNum

        Catch ex As Exception
            getLastInvoiceNumber = String.Empty
        End Try
    End Function
    ''' <summary>
    ''' This function will return the last invoice date performed for the project
    ''' </summary>
    ''' <param name="objinv">Calling Invokice Object</param>
    ''' <returns>date</returns>
    ''' <remarks></remarks>
    Public Shared Function getLastInvoiceDate(ByVal objinv As Invoice) As Date
        ' Takes the latest invoice_date among the project's other invoices, excluding the calling
        ' invoice itself. If the query or its conversion to Date throws, today's date is returned
        ' instead.
        Try
            getLastInvoiceDate = gf_ExecuteQueryScalar("SELECT MAX(invoice_date) " & _
                                                    "FROM invoice " & _
                                                    "WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND project_id = '{" & objinv.project_id.ToString & "}' AND invoice_id <> '{" & objinv.invoice_id.ToString & "}'", _
                                                    CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        Catch ex As Exception
            'Return today's date (if there are no invoice)
            Return Today
        End Try
    End Function

    ''' <summary>
    ''' Genearate invoice for the project
    ''' </summary>
    ''' <param name="pProjId"></param>
    ''' <param name="pPage"></param>
    ''' <param name="sDate"></param>
    ''' <param name="pCutOffStart"></param>
    ''' <param name="pCutOffEnd"></param>
    ''' <param name="pPreview"></param>
    ''' <param name="pShowMsg"></param>
    ''' <returns>Invoice Number if any issue then returns the alert string</returns>
    ''' <remarks></remarks>
    Public Shared Function gf_GenerateInvoice(ByVal pProjId As String, _
                        ByVal pPage As Page, ByVal sDate As Date, _
                        Optional ByVal pCutOffStart As Date = #12:00:00 AM#, _
                        Optional ByVal pCutOffEnd As Date = #12:00:00 AM#, _
                        Optional ByVal pPreview As Boolean = False, Optional ByVal pShowMsg As Boolean = False) As String
        ' Becomes True only when the caller passes a cutoff start, and is handed to
        ' gf_CreateInvoice.
        Dim vShowFlat As Boolean = False

        Dim vInvoice As New Invoice
        Dim vRetainerInvoicing_flag As Boolean
        Dim vBalanceDue_flag As Boolean
        Dim vDataTable As New DataTable
        Dim vtempstr As String
        Dim i As Integer

        Try
            'Get project billing information
            vDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT * FROM project_bill WHERE project_id = '" & Replace(pProjId, "'", "''") & "'")

            ' When the project has no project_bill row, no invoice is created, and i stays 0 for
            ' the return below.
            If Not vDataTable Is Nothing AndAlso vDataTable.Rows.Count > 0 Then
                'Fill invoice record with project and global information
                If vDataTable.Rows(0).Item("invoice_balance_due") & "" <> "0" Then

                End If

                ' Non-numeric cap and markup values are replaced with 0 in the in-memory row, so
                ' later reads of these columns see a number.
                If Not IsNumeric(vDataTable.Rows(0).Item("hourly_cap_amount").ToString) Then vDataTable.Rows(0).Item("hourly_cap_amount") = 0
                If Not IsNumeric(vDataTable.Rows(0).Item("expense_markup_amount").ToString) Then vDataTable.Rows(0).Item("expense_markup_amount") = 0

                ' Guid.Parse throws on a malformed project id. The Catch at the end then turns
                ' this into an empty result.
                vInvoice.project_id = Guid.Parse(pProjId)
                vInvoice.ol_client_id = HttpContext.Current.Session("gs_ol_client")

                ' #12:00:00 AM# is the Date default, midnight of 1 January year 1. It marks "no
                ' cutoff given": the start then falls back to 01/01/2000 and the end to today.
                If pCutOffStart <> #12:00:00 AM# Then
                    vInvoice.cutOffStart = gf_GetMeDate(CStr(pCutOffStart))
                    vShowFlat = True
                Else
                    vInvoice.cutOffStart = CDate("01/01/2000")
                End If

                If pCutOffEnd <> #12:00:00 AM# Then
                    vInvoice.cutOffEnd = gf_GetMeDate(CStr(pCutOffEnd))
                Else
                    vInvoice.cutOffEnd = Today.Date
                End If

                ' The requested date is reduced to its date part before it is converted.
                vInvoice.invoice_date = AOCulture.gf_ConvertToSystemDate(gf_GetMeDate(CStr(Date.Parse(sDate.ToString).Date)))

                vInvoice.invoice_method = vDataTable.Rows(0).Item("invoice_method").ToString

                vInvoice.user_id = Guid.Parse(HttpContext.Current.Session("gs_user_id").ToString)

                '*****************Step6 Expenses Markup***********************
                vInvoice.expense_markup_by = vDataTable.Rows(0).Item("expense_markup_by").ToString
                '******************End***************************************

                '*****************Step7 Invoice Message***********************
                vInvoice.invoice_message = vDataTable.Rows(0).Item("invoice_message").ToString
                '******************End***************************************


                If IsNumeric(vDataTable.Rows(0).Item("expense_markup_amount").ToString) Then
                    vInvoice.expenseMarkup = CDbl(vDataTable.Rows(0).Item("expense_markup_amount").ToString)
                End If

                If vDataTable.Rows(0).Item("flag_invoice_time").ToString = "1" Then
                    vInvoice.timeShow = True
                End If

                If vDataTable.Rows(0).Item("flag_invoice_exp").ToString = "1" Then
                    vInvoice.expenseShow = True
                End If


                ' Only "0" means percent. Any other value, including an empty one, means a dollar
                ' amount.
                If vDataTable.Rows(0).Item("adjustment_by").ToString = "0" Then
                    vInvoice.adjustmentBy = "%"
                Else
                    vInvoice.adjustmentBy = "$"
                End If
                ' IIf evaluates both branches. Non-numeric values become 0.
                vInvoice.adjustmentApplyTo = IIf(IsNumeric(vDataTable.Rows(0).Item("adjustment_apply_to").ToString), vDataTable.Rows(0).Item("adjustment_apply_to").ToString, 0)
                vInvoice.adjustmentValue = IIf(IsNumeric(vDataTable.Rows(0).Item("adjustment_amount").ToString), vDataTable.Rows(0).Item("adjustment_amount").ToString, 0)
                vInvoice.adjustmentMethod = IIf(IsNumeric(vDataTable.Rows(0).Item("adjustment_type").ToString), vDataTable.Rows(0).Item("adjustment_type").ToString, 0)

                'new changes code

                vInvoice.cap = 0
                vInvoice.capAmount = 0.0
                ' Every method reads cap and cap amount. Only "Multiple of DSE/DPE" also loads the
                ' multiplier and its type, so for other methods these keep the Invoice defaults.
                Select Case vInvoice.invoice_method
                    Case "Multiple of DSE/DPE"
                        vInvoice.cap = IIf(IsNumeric(vDataTable.Rows(0).Item("flag_cap").ToString), vDataTable.Rows(0).Item("flag_cap").ToString, 0)
                        vInvoice.capAmount = IIf(IsNumeric(vDataTable.Rows(0).Item("hourly_cap_amount")), vDataTable.Rows(0).Item("hourly_cap_amount"), 0)
                        vInvoice.dpesMult = IIf(IsNumeric(vDataTable.Rows(0).Item("dsedpe_rate").ToString), vDataTable.Rows(0).Item("dsedpe_rate").ToString, 0)
                        vInvoice.dpesType = vDataTable.Rows(0).Item("dsedpe_type").ToString
                    Case Else
                        vInvoice.cap = IIf(IsNumeric(vDataTable.Rows(0).Item("flag_cap").ToString), vDataTable.Rows(0).Item("flag_cap").ToString, 0)
                        vInvoice.capAmount = IIf(IsNumeric(vDataTable.Rows(0).Item("hourly_cap_amount")), vDataTable.Rows(0).Item("hourly_cap_amount"), 0)
                End Select
                'end new changes

                If vDataTable.Rows(0).Item("flag_show_retainer") & "" <> "0" Then
                    vRetainerInvoicing_flag = True
                Else
                    vRetainerInvoicing_flag = False
                End If

                ' Same rule: anything but "0" turns the balance-due section on.
                If vDataTable.Rows(0).Item("invoice_balance_due") & "" <> "0" Then
                    vBalanceDue_flag = True
                Else
                    vBalanceDue_flag = False
                End If

                'Create invoice records                        
                i = gf_CreateInvoice(True, vInvoice, vShowFlat, vRetainerInvoicing_flag, vBalanceDue_flag, vtempstr, False, pPreview)

                ' 0 returns the string gf_CreateInvoice produced. 1 means a draft already exists
                ' for the project, so the user is alerted and an empty string is returned.
                If i = 0 Then
                    Return vtempstr
                ElseIf i = 1 Then
                    Alert.Show("Draft Invoice already there")
                    Return ""
                End If

            End If


            ' For any other code, the code itself is returned as text, but only when pShowMsg is
            ' set.
            If pShowMsg Then
                Return i
            Else
                Return ""
            End If

        Catch ex As Exception
            ' Every exception, including a failed parse or a failed creation, yields an empty
            ' string, the same as "nothing to report".
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Retrieve all unbilled expense slips (completed, approved if required, not yet invoiced),
    ''' then build an SQL query string. Record the ID of these expense slips in the invoice's expense query string.
    ''' </summary>
    ''' <param name="objInv">Invoice object containing some values</param>
    ''' <param name="pCutOffDateStart">Starting cutoff date</param>
    ''' <param name="pCutOffDateEnd">Ending cutoff date</param>
    ''' <remarks></remarks>
    Private Shared Function getUnbilledExpenseSlips(ByRef objInv As Invoice, ByVal pCutOffDateStart As String, ByVal pCutOffDateEnd As String)
        ' Collects the ids of completed, approved or no-charge expense slips (slip_type_id 2)
        ' within the cutoff window. The ids are appended to objInv.expenseSQLQuery as a quoted,
        ' comma-separated list. That list is the IN clause read by setNonReimbExpenses,
        ' applyExpMarkup, applyTax_expense and getTotal_expense, so this method must run first.
        Dim vSQLStmt1 As String
        Dim vExpenseDT As New DataTable

        vSQLStmt1 = ""

        'Construct query string 
        vSQLStmt1 = "SELECT TE.time_expense_id " & _
                        "FROM time_expense TE, [user_table] U, contact C " & _
                        "WHERE TE.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND TE.project_id = '" & objInv.project_id.ToString & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%slip_nocharge%') AND (TE.charge_status_id <>-1 AND TE.charge_status_id IS NOT NULL) AND U.contact_id = C.contact_id AND TE.user_id = U.user_id AND TE.slip_type_id = 2 "

        'Check approval requirement for this PROJECT
        If CShort(gf_ExecuteQueryScalar("SELECT ISNULL(flag_slip_approval,0) From project WHERE project_id='" & objInv.project_id.ToString & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) = 1 Then
            ' Applied only when the project requires slip approval (flag 1), so unapproved slips
            ' are left out.
            vSQLStmt1 &= "AND TE.flag_approved =1 "
        End If


        ' Without a valid start date, only the upper bound applies, and every older unbilled slip
        ' is included.
        If IsDate(pCutOffDateStart) Then
            vSQLStmt1 &= "AND TE.slip_date >= '" & Replace(pCutOffDateStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        Else
            vSQLStmt1 &= " AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        End If


        vSQLStmt1 &= " ORDER BY TE.slip_date ASC "

        'Fill data table
        vExpenseDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), vSQLStmt1)

        ' Ids are appended with &=, so any text already in expenseSQLQuery is kept ahead of them.
        If Not vExpenseDT Is Nothing AndAlso vExpenseDT.Rows.Count > 0 Then

            For Each dr As DataRow In vExpenseDT.Rows
                'Store String for invoice string
                objInv.expenseSQLQuery &= "'"
                objInv.expenseSQLQuery &= dr(0).ToString
                objInv.expenseSQLQuery &= "'"
                objInv.expenseSQLQuery &= ", "

            Next

        End If

        ' Cuts from the last comma. For example, "'a', 'b', " becomes "'a', 'b'".
        If objInv.expenseSQLQuery <> "" Then
            objInv.expenseSQLQuery = objInv.expenseSQLQuery.Remove(objInv.expenseSQLQuery.LastIndexOf(","))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Check for non-reimbursable expenses.
    ''' </summary>
    ''' <param name="objInv">Invoice object containing some values</param>
    ''' <remarks></remarks>
    Private Shared Function setNonReimbExpenses(ByVal objInv As Invoice)
        ' For each listed slip whose flag_reimbursable is 1, sets invoiced_amount to 0 in the
        ' database.
        Dim vExpReimDT As New DataTable
        Dim vSQLStmt As String
        Dim objSql As New SQLNative
        Dim i As Integer

        vSQLStmt = "SELECT time_expense_id, flag_reimbursable " & _
                        "FROM time_expense " & _
                        "WHERE time_expense_id IN (" & objInv.expenseSQLQuery & ")"

        'Fill data table
        vExpReimDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), vSQLStmt)


        ' A Nothing table skips all updates, but the method still returns True.
        If Not vExpReimDT Is Nothing Then

            'For NON Reimbursable set invoice_amt = 0 and which is invoice able in query.....
            For i = 0 To vExpReimDT.Rows.Count - 1
                If vExpReimDT.Rows(i).Item("flag_reimbursable") & "" = "1" Then
                    vSQLStmt = "UPDATE time_expense SET invoiced_amount = 0 WHERE time_expense_id = '" & vExpReimDT.Rows(i).Item("time_expense_id").ToString & "'"

                    objSql.ExecuteSql(vSQLStmt, False)
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Retrieve client invoicing rules and apply the appropriate amount to markup
    ''' </summary>
    ''' <param name="objInv"></param>
    ''' <remarks></remarks>
    Private Shared Function applyExpMarkup(ByRef objInv As Invoice)
        ' Computes each listed slip's markup, writes it to time_expense.markup and puts the sum in
        ' expense_markup_amount. getTotal_expense later adds this stored markup into
        ' invoiced_amount.
        Dim TotalMarkup As Decimal = 0
        Dim vMarkupAmt As Decimal
        Dim MarkUpDT As New DataTable
        Dim vSQLStmt As String
        Dim objSql As New SQLNative
        Dim i As Integer

        'Retrieve data for markup
        vSQLStmt = "SELECT time_expense_id, flag_markup, invoiced_amount " & _
                        "FROM time_expense " & _
                        "WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        'Fill data table
        MarkUpDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), vSQLStmt)

        If Not MarkUpDT Is Nothing Then

            ' expense_markup_by 0 means a percentage of the slip amount. For example, 200 with
            ' expenseMarkup 0.1 gives 20. A value of 1 means a flat amount per marked slip with a
            ' non-zero amount, so three such slips at 5 give 15.
            For i = 0 To MarkUpDT.Rows.Count - 1
                '*************************Step6 Expenses Markup***************************************************************************
                If objInv.expense_markup_by = 0 And MarkUpDT.Rows(i).Item("flag_markup") & "" = "1" Then
                    'If by given %
                    vMarkupAmt = MarkUpDT.Rows(i).Item("invoiced_amount") * objInv.expenseMarkup
                ElseIf objInv.expense_markup_by = 1 And MarkUpDT.Rows(i).Item("flag_markup") & "" = "1" And MarkUpDT.Rows(i).Item("invoiced_amount") & "" <> "0" Then
                    'If by given Flat Amt
                    vMarkupAmt = objInv.expenseMarkup
                Else
                    ' Unmarked slips, and flat markup on a zero amount, get 0.
                    vMarkupAmt = 0
                End If
                '******************************End****************************************************************************************

                TotalMarkup += vMarkupAmt

                ' The markup is written for every slip, including 0, so an earlier markup on the
                ' slip is overwritten.
                vSQLStmt = "UPDATE time_expense SET markup = " & vMarkupAmt & " WHERE time_expense_id = '" & MarkUpDT.Rows(i).Item("time_expense_id").ToString & "'"
                objSql.ExecuteSql(vSQLStmt, False)

            Next

        End If

        ' The Decimal sum is stored as Double on the invoice.
        objInv.expense_markup_amount = Convert.ToDouble(TotalMarkup)

        Return True
    End Function

    ''' <summary>
    ''' Retrieve data and apply taxes to expenses
    ''' </summary>
    ''' <param name="objInv"></param>
    ''' <remarks></remarks>
    Private Shared Function applyTax_expense(ByRef objInv As Invoice)
        ' Sums the per-slip taxes on the listed slips into the invoice's expense tax fields.
        ' getTotal_expense reads expenseTaxTotal, so this method must run before it.
        Dim vExpenseTax1 As Double
        Dim vExpenseTax2 As Double
        Dim vTaxDT As New DataTable
        Dim vSQLStmt As String
        Dim i As Integer
        Dim tax1 As Double
        Dim tax2 As Double

        vSQLStmt = "SELECT  time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup " & _
                             "FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        ' The ISNULLs give applyTax zeros instead of NULLs for amount, taxes and markup.
        vTaxDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), vSQLStmt)

        If Not vTaxDT Is Nothing Then

            For i = 0 To vTaxDT.Rows.Count - 1
                '*************************Step8 Tax before markup***************************************************************************
                applyTax(vTaxDT.Rows(i), objInv)
                ' applyTax leaves each slip's taxes in objInv.tax1 and tax2. They must be read
                ' right after each call, because the next call replaces them. For example, tax1 of
                ' 1.5 and then 2 accumulate to 3.5.
                tax1 = objInv.tax1
                tax2 = objInv.tax2

                vExpenseTax1 += tax1
                vExpenseTax2 += tax2
            Next

        End If

        'Use class level variable to temporarily carry the tax values
        '...then record these tax values
        '...We are setting the tax details at lineitem level.
        objInv.expenseTax1 = vExpenseTax1
        objInv.expenseTax2 = vExpenseTax2
        ' The total is the sum of both taxes. For example, 3.5 and 1 give 4.5.
        objInv.expenseTaxTotal = vExpenseTax1 + vExpenseTax2

        Return True
    End Function

    ''' <summary>
    ''' Update amount to be invoiced to include the markup, then get the total
    ''' </summary>
    ''' <param name="objInv"></param>
    ''' <remarks></remarks>
    Private Shared Function getTotal_expense(ByRef objInv As Invoice)
        ' Adds each slip's stored markup to its invoiced_amount, writes the result back and sums
        ' the totals. Because the sum is saved, a second run on the same slips would add the
        ' markup again.
        Dim vExpenseTotal As Decimal
        Dim objSql As New SQLNative
        Dim vTotalDT As New DataTable
        Dim vSQLStmt As String
        Dim i As Integer


        ' ISNULL turns missing amounts and markups into 0, so the addition below never sees NULL.
        vSQLStmt = "SELECT time_expense_id, ISNULL(invoiced_amount,0) As invoiced_amount, ISNULL(markup,0) As markup " & _
                             "FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        'Fill data table
        vTotalDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), vSQLStmt)

        If Not vTotalDT Is Nothing Then

            For i = 0 To vTotalDT.Rows.Count - 1
                vSQLStmt = "UPDATE time_expense SET invoiced_amount = "

                'Add to invoiced_amount so that the final amount will include markup 
                vTotalDT.Rows(i).Item("invoiced_amount") += vTotalDT.Rows(i).Item("markup")

                vExpenseTotal += vTotalDT.Rows(i).Item("invoiced_amount")

                ' markup comes from ISNULL, so this holds for every row, and every slip is
                ' updated.
                If vTotalDT.Rows(i).Item("markup") IsNot DBNull.Value Then
                    vSQLStmt &= vTotalDT.Rows(i).Item("invoiced_amount").ToString
                    vSQLStmt &= " WHERE time_expense_id = '" & vTotalDT.Rows(i).Item("time_expense_id").ToString & "'"
                    objSql.ExecuteSql(vSQLStmt, False)
                End If
            Next

        End If

        ' The expense total holds amounts with markup but without tax. Tax is added only in the
        ' next line.
        objInv.expenseTotal = Convert.ToDouble(vExpenseTotal)
        ' For example, 110 of expenses with 4.5 of tax gives 114.5.
        objInv.expenseTotal_withTax = objInv.expenseTotal + objInv.expenseTaxTotal

        Return True
    End Function

End Class

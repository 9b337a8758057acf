Imports System.Web

Partial Public Class Invoice

#Region "InvoiceOptions"

    'This function will fill values of invoice options
    Private Shared Function fp_FillInvoiceOptions(pPId As String, pInvId As String, pFromDate As Date, pToDate As Date)
        ' rs is declared outside the Try so the Finally can reach it. It stays Nothing when
        ' anything fails before ExecuteReader, which is why the Finally checks for Nothing.
        Dim rs As SqlClient.SqlDataReader
        Dim dtsource As New DataTable
        Dim cmdDataBill As New SqlClient.SqlCommand

        Try
            'Create a datasource of project to fetch all the entries and we will add a record into it
            Dim daDataBill = New SqlClient.SqlDataAdapter("SELECT * FROM invoice_options", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' The command builder derives an INSERT from the adapter's SELECT columns.
            ' daDataBill.Update below needs that command to write the row added to dtsource.
            Dim cbDtaBill = New SqlClient.SqlCommandBuilder(daDataBill)
            ' Filling from SELECT * gives dtsource the full invoice_options schema along with
            ' every existing row. Only the row added below is new, so Update inserts just that
            ' one.
            daDataBill.Fill(dtsource)

            'Fetch values from project_bill first row and insert into invoice_options datatable
            cmdDataBill.Connection = HttpContext.Current.Session("cnGlobal")
            ' Only the first project_bill row for the project is copied, matched on project_id
            ' alone. When the project has no row, nothing is inserted and the function still
            ' returns True.
            cmdDataBill.CommandText = "SELECT TOP 1 * FROM project_bill WHERE project_id = @project_id"
            ' If() turns a Nothing project id into an empty string, which matches no row.
            cmdDataBill.Parameters.AddWithValue("@project_id", If(pPId, ""))
            rs = cmdDataBill.ExecuteReader

            If rs.HasRows Then
                Dim nrBill As DataRow
                nrBill = dtsource.NewRow
                rs.Read()

                ' Each copy gets a fresh key, so running this twice for one invoice adds two
                ' option rows.
                nrBill("invoice_options_id") = Guid.NewGuid
                nrBill("invoice_id") = pInvId
                nrBill("project_id") = pPId
                nrBill("ol_client_id") = 1
                nrBill("charge_status") = rs("charge_status")
                nrBill("flag_compound_interest") = rs("flag_compound_interest")
                nrBill("interest_rate") = rs("interest_rate")
                nrBill("interest_terms") = rs("interest_terms")
                nrBill("last_invoice_amount") = rs("last_invoice_amount")
                nrBill("last_invoice_date") = rs("last_invoice_date")
                nrBill("last_invoice_no") = rs("last_invoice_no")
                nrBill("payment_terms") = rs("payment_terms")
                nrBill("previous_balance") = rs("previous_balance")
                nrBill("project_balance_adjustment") = rs("project_balance_adjustment")
                nrBill("invoice_method") = rs("invoice_method")
                nrBill("flag_cap") = rs("flag_cap")
                nrBill("hourly_cap_amount") = rs("hourly_cap_amount")
                nrBill("adjustment_type") = rs("adjustment_type")
                nrBill("adjustment_by") = rs("adjustment_by")
                nrBill("adjustment_amount") = rs("adjustment_amount")
                nrBill("adjustment_apply_to") = rs("adjustment_apply_to")
                nrBill("adjustment_description") = rs("adjustment_description")
                nrBill("expense_markup_by") = rs("expense_markup_by")
                nrBill("expense_markup_amount") = rs("expense_markup_amount")
                nrBill("show_optional_report") = rs("show_optional_report")
                nrBill("flag_include_statement") = rs("flag_include_statement")
                nrBill("flag_show_retainer") = rs("flag_show_retainer")
                nrBill("invoice_report") = rs("invoice_report")
                nrBill("flag_invoice_msg_top") = rs("flag_invoice_msg_top")
                nrBill("tax_rate1") = rs("tax_rate1")
                nrBill("tax_rate2") = rs("tax_rate2")
                nrBill("unit_cost_size") = rs("unit_cost_size")
                nrBill("unit_cost_rate") = rs("unit_cost_rate")
                nrBill("unit_cost_units") = rs("unit_cost_units")
                nrBill("tax_method") = rs("tax_method")
                nrBill("tax_rate_time") = rs("tax_rate_time")
                nrBill("tax_rate_exp") = rs("tax_rate_exp")
                nrBill("flag_invoice_time") = rs("flag_invoice_time")
                nrBill("flag_invoice_time_showrate") = rs("flag_invoice_time_showrate")
                nrBill("flag_invoice_exp") = rs("flag_invoice_exp")
                nrBill("flag_invoice_time_showhrs") = rs("flag_invoice_time_showhrs")
                nrBill("invoice_time_method") = rs("invoice_time_method")
                nrBill("invoice_exp_method") = rs("invoice_exp_method")
                nrBill("invoice_summarize_by") = rs("invoice_summarize_by")
                nrBill("flag_invoice_exp_qtyrate") = rs("flag_invoice_exp_qtyrate")
                nrBill("flag_show_fee_calc") = rs("flag_show_fee_calc")
                nrBill("invoice_balance_due") = rs("invoice_balance_due")
                nrBill("dsedpe_rate") = rs("dsedpe_rate")
                nrBill("dsedpe_type") = rs("dsedpe_type")
                nrBill("poc_value") = rs("poc_value")
                nrBill("poc_percent") = rs("poc_percent")
                nrBill("poc_fees_clc") = rs("poc_fees_clc")
                nrBill("invoice_output") = rs("invoice_output")
                'Stopped for project_bill and added for followig columns
                nrBill("date_range_from") = pFromDate
                ' Unlike the other columns, the date range comes from the caller.
                ' completeNewInvoiceRecord passes the invoice's cut-off start and end.
                nrBill("date_range_to") = pToDate
                nrBill("Flag_Show_Task") = rs("Flag_Show_Task")

                ' The reader is closed before Update because both use the session connection. That
                ' connection cannot run another command while a reader is open on it unless
                ' multiple active result sets are enabled.
                rs.Close()
                dtsource.Rows.Add(nrBill)
                ' Update inserts the new row through the builder's command. AcceptChanges then
                ' marks it unchanged, so a later Update on dtsource would not insert it again.
                daDataBill.Update(dtsource)
                dtsource.AcceptChanges()
            End If

            Return True
        Catch ex As Exception
            ' Any failure returns False, including a column missing from either table.
            ' completeNewInvoiceRecord does not check this result, so it still returns True after
            ' a failed copy.
            Return False
        Finally
            ' This covers an exception raised while the row is being filled. On the normal path it
            ' closes a reader that is already closed, which SqlDataReader allows.
            If rs IsNot Nothing Then rs.Close()
        End Try

    End Function

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' The count spans the whole invoice table with no client or project filter, so any existing
    ''' invoice with this number returns True.
    ''' </summary>
    Public Shared Function fp_checkInvoiceNumberInUse(ls_InvoiceNumber As String) As Boolean

        Dim ls_Sql As String


        'Do not worry about user or client across databases--the invoicenumbers are always unique within database
        'Only checking entered ones for this client
        ls_Sql = "SELECT COUNT(*) FROM invoice WHERE invoice_number ='" &
                 gf_CleanString(ls_InvoiceNumber) & "'"
        Dim sql As New SQLNative
        If sql.ExecuteScalar(ls_Sql) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' This is the same check against alt_invoice_number. invoiceNumber_increment runs both, so a
    ''' new number collides with neither column.
    ''' </summary>
    Public Shared Function fp_checkAltInvoiceNumberInUse(ls_InvoiceNumber As String) As Boolean

        Dim ls_Sql As String


        'Do not worry about user or client across databases--the invoicenumbers are always unique within database
        'Only checking entered ones for this client
        ls_Sql = "SELECT COUNT(*) FROM invoice WHERE alt_invoice_number ='" &
             gf_CleanString(ls_InvoiceNumber) & "'"
        Dim sql As New SQLNative
        If sql.ExecuteScalar(ls_Sql) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region


#Region "Invoice Print Template Checking"

    'Porject ID should be the current project
    Private Shared Function fnCheckForInvTemplate(ol_client_id As String, ls_ProjectID As String) As Integer
        Try
            Dim ls_Sql As String = ""


            ' The project id is matched with braces added, the same form the project_bill queries
            ' in fp_SetBillDefaults use.
            ls_Sql = "SELECT invoice_report FROM project_bill WHERE ol_client_id=@ol_client_id" _
                & " AND  project_id=@project_id"
            Dim sql As New SQLNative
            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(ls_Sql)
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            cmd.Parameters.AddWithValue("@project_id", "{" & ls_ProjectID & "}")
            ' Convert.ToString turns both a missing row and a NULL invoice_report into an empty
            ' string, so both give 0. Any non-empty template name gives 1.
            Dim Templates As String = Convert.ToString(cmd.ExecuteScalar())

            If String.IsNullOrEmpty(Templates) Then
                Return 0
            Else
                Return 1
            End If
        Catch ex As Exception
            ' Errors also give 0, so a failed lookup reads the same as a project with no template.
            Return 0
        End Try

    End Function


#End Region 'End region for chk template availablity

    ''' <summary>
    ''' This counts held slips, those with the hold image and charge status -1. Unlike
    ''' HasDraftInvoice and fnCheckForInvTemplate, it rethrows errors to the caller instead of
    ''' returning a default.
    ''' </summary>
    Public Shared Function checkSlipsOnHold(ls_ProjectID As String, ol_client_id As String, bCutOffStart As Boolean, ls_cutOffStart As String,
                                            ls_cutOffEnd As String) As Integer
        Try

            Dim ls_Sql As String

            ls_Sql = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=@ol_client_id"

            ls_Sql = ls_Sql & " AND TE.project_id=@project_id"

            ls_Sql = ls_Sql & " AND TE.completion_image = '../AO_Images/slip_hold.png' AND TE.charge_status_id=-1 "

            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(ls_Sql)
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            cmd.Parameters.AddWithValue("@project_id", ls_ProjectID)

            ' With bCutOffStart, both bounds apply. Otherwise a non-empty end date bounds the
            ' range on its own, and an empty end date counts held slips of every date.
            If bCutOffStart Then
                ' The clauses are appended to CommandText after the command is created. Each one
                ' is added together with its own parameters, so every placeholder has a value.
                cmd.CommandText = cmd.CommandText & " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"
                cmd.Parameters.AddWithValue("@cutoff_start", ls_cutOffStart)
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)

            ElseIf ls_cutOffEnd <> "" Then      'if it is current, check without start date only for slips oon the current project, OR general
                cmd.CommandText = cmd.CommandText & " AND TE.slip_date <=  @cutoff_end"
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)

            End If

            ' The COUNT comes back as an object and is converted to Integer on return.
            Return cmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Function fnSlipApprovalRequird(ls_ProjectID As String) As Boolean
        Dim ls_sql As String
        Dim flaf_slip_approval As Boolean

        Try
            Dim sql As New SQLNative
            ls_sql = "SELECT flag_slip_approval FROM PROJECT WHERE project_id=@project_id"
            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(ls_sql)
            cmd.Parameters.AddWithValue("@project_id", ls_ProjectID)
            ' ExecuteScalar gives Nothing when the project has no row, and that converts to False.
            ' A NULL flag cannot convert to Boolean, so it reaches the Catch and also gives False.
            flaf_slip_approval = cmd.ExecuteScalar()
            Return flaf_slip_approval


        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' This counts invoices with flag_draft = 1 for the project. completeNewInvoiceRecord sets that
    ''' flag on each invoice it saves. Errors give 0, the same answer as no draft.
    ''' </summary>
    Public Shared Function HasDraftInvoice(ls_ProjectID As String, ol_client_id As String) As Integer
        Try

            Dim ls_Sql As String

            ls_Sql = " SELECT count(invoice_id) FROM invoice  WHERE project_id=@project_id" &
                     " AND ol_client_id=@ol_client_id" &
                     " AND flag_draft=1"
            Dim sql As New SQLNative

            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(ls_Sql)
            cmd.Parameters.AddWithValue("@project_id", "{" & ls_ProjectID & "}")
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            Return cmd.ExecuteScalar()

        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' This counts slips marked complete but not approved. A NULL flag_approved counts as
    ''' unapproved, and the date-range rules match checkSlipsOnHold.
    ''' </summary>
    Public Shared Function checkSlipsUnapproved(ls_ProjectID As String, ol_client_id As String, bCutOffStart As Boolean,
                                                ls_cutOffStart As String, ls_cutOffEnd As String) As Integer

        Try

            Dim ls_Sql As String

            ls_Sql = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=@ol_client_id"

            ls_Sql = ls_Sql & " AND TE.project_id=@project_id"

            ls_Sql = ls_Sql & " AND TE.completion_image LIKE '%slip_complete%'"

            ls_Sql = ls_Sql & " AND (flag_approved IS null OR flag_approved=0)"


            If bCutOffStart Then

                ls_Sql = ls_Sql & " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"

            ElseIf ls_cutOffEnd <> "" Then      'if it is current, check without start date only for slips oon the current project, OR general
                ls_Sql = ls_Sql & " AND TE.slip_date <= @cutoff_end"

            End If

            Dim sql As New SQLNative

            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(ls_Sql)
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            cmd.Parameters.AddWithValue("@project_id", "{" & ls_ProjectID & "}")
            ' The parameters follow the same branches as the date clause above, so each
            ' placeholder in the text gets exactly one value.
            If bCutOffStart Then
                cmd.Parameters.AddWithValue("@cutoff_start", ls_cutOffStart)
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            ElseIf ls_cutOffEnd <> "" Then
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            End If

            Return cmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This counts slips whose completion image marks them incomplete. The date-range rules and
    ''' parameter handling are the same as in checkSlipsUnapproved.
    ''' </summary>
    Public Shared Function checkSlipsIncomplete(ls_ProjectID As String, ol_client_id As String, bCutOffStart As Boolean,
                                                ls_cutOffStart As String, ls_cutOffEnd As String) As Integer

        Try

            Dim ls_Sql As String

            ls_Sql = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=@ol_client_id"

            ls_Sql = ls_Sql & " AND TE.project_id=@project_id"

            ls_Sql = ls_Sql & " AND TE.completion_image LIKE '%slip_incomplete%'"


            If bCutOffStart Then

                ls_Sql = ls_Sql & " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"

            ElseIf ls_cutOffEnd <> "" Then      'if it is current, check without start date only for slips oon the current project, OR general
                ls_Sql = ls_Sql & " AND TE.slip_date <=  @cutoff_end"

            End If

            Dim sql As New SQLNative

            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(ls_Sql)
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            cmd.Parameters.AddWithValue("@project_id", "{" & ls_ProjectID & "}")
            If bCutOffStart Then
                cmd.Parameters.AddWithValue("@cutoff_start", ls_cutOffStart)
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            ElseIf ls_cutOffEnd <> "" Then
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            End If

            Return cmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The function returns the number stored in invoice_defaults when it was called. With IncReq
    ''' True, it also stores the next unused number there, so successive calls hand out successive
    ''' numbers. With IncReq False, it only reads.
    ''' </summary>
    Public Shared Function invoiceNumber_increment(Optional ByVal IncReq As Boolean = True) As String

        Dim sql As New SQLNative()
        Dim sSQL As String = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        Dim sOldNum As String = sql.ExecuteScalar(sSQL)
        ' An empty or missing stored number is replaced by "TEMP - " plus a random integer. That
        ' string is then incremented and returned like any other number.
        If sOldNum = Nothing Then sOldNum = "TEMP - " & New Random().Next()


        Dim asSeparators() As String = New String() {"-", " ", "."}
        Dim sCurSeparator As String = ""
        Dim iITemCount As Integer
        ' The loop stops at the first entry of asSeparators that has any match, and only that
        ' separator is used for the split below.
        For ii As Integer = 0 To asSeparators.Length - 1
            sCurSeparator = asSeparators(ii)
            Dim iii As Integer = New System.Text.RegularExpressions.Regex(sCurSeparator).Matches(sOldNum).Count
            If iii > 0 Then iITemCount = iii : Exit For
        Next

        Dim iCurindex 'Getting last found separator
        If iITemCount > 0 Then
            iCurindex = sOldNum.LastIndexOf(sCurSeparator)
        Else
            iCurindex = 0
        End If

        If iCurindex >= sOldNum.Length Then iCurindex = sOldNum.Length - 1 'Final Check

        ' Take INV-0042 as an example. The separator is at index 3, so sLastString is 0042,
        ' iLenOfLastString is 5 and Fixed is INV-.
        Dim sLastString As String = sOldNum.Substring(iCurindex + 1)
        Dim iLenOfLastString As Integer = sOldNum.Length - iCurindex
        Dim Fixed As String = sOldNum.Substring(0, sOldNum.Length - iLenOfLastString + 1)

        Dim iLastNumber As Long
        ' A tail that is not numeric leaves iLastNumber at 0, so INV-ABC becomes INV-000.
        If IsNumeric(sLastString) Then
            iLastNumber = CDbl(sLastString) + 1
        End If

        Dim StrExtrapad As String = ""
        ' The tail is padded back to its old width. For 43, the loop adds 5 - 2 - 1 = 2 zeros,
        ' giving INV-0043. When the number gains a digit, as 9999 does becoming 10000, no zeros
        ' are added and the number gets longer.
        For k As Integer = 1 To iLenOfLastString - iLastNumber.ToString.Length - 1
            StrExtrapad = StrExtrapad & "0"
        Next

        Dim sNewInvoiceNumber As String = Fixed & StrExtrapad & iLastNumber.ToString
        If IncReq = True Then
            ' A number already in use is stored first, so the recursive call below reads it and
            ' moves past it.
            If fp_checkInvoiceNumberInUse(sNewInvoiceNumber) Then
                'Update it so that it is more appropriate
                sSQL = "UPDATE invoice_defaults SET invoice_number='" & sNewInvoiceNumber & "'"
                sql.ExecuteScalar(sSQL)

                'Get new Invoice number
                While fp_checkInvoiceNumberInUse(sNewInvoiceNumber)
                    ' Each recursive call reads the number just stored, stores a later one and
                    ' returns the one it read. The loop repeats until the returned number is free.
                    sNewInvoiceNumber = invoiceNumber_increment()
                End While

            End If

            ' The alternate-number column gets the same store-and-advance treatment, starting from
            ' whatever the first check settled on.
            If fp_checkAltInvoiceNumberInUse(sNewInvoiceNumber) Then
                'Update it so that it is more appropriate
                sSQL = "UPDATE invoice_defaults SET invoice_number='" & sNewInvoiceNumber & "'"
                sql.ExecuteScalar(sSQL)


                While fp_checkAltInvoiceNumberInUse(sNewInvoiceNumber)
                    sNewInvoiceNumber = invoiceNumber_increment()
                End While
            End If

            ' The final candidate is written as the next number to hand out, whether or not either
            ' collision loop ran.
            sSQL = "UPDATE invoice_defaults SET invoice_number='" & sNewInvoiceNumber & "'"
            sql.ExecuteScalar(sSQL)
        End If
        ' sOldNum is returned, not sNewInvoiceNumber, so the caller gets the number that was
        ' waiting in invoice_defaults before this call.
        Return sOldNum

    End Function

    ''' <summary>
    ''' This steps the stored number back by one. It returns the number it writes, or an empty
    ''' string when it writes nothing.
    ''' </summary>
    Public Shared Function invoiceNumber_decrement(ByVal sOldNum As String)

        Dim sql As New SQLNative()

        strSQL = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        Dim sCurrentNum As String = sql.ExecuteScalar(strSQL)
        If sCurrentNum = Nothing Then sCurrentNum = "TEMP - " & New Random().Next()

        Dim vStringAry As String()

        ' The split uses the first of hyphen, space or period that the number contains. When none
        ' is present, splitting on NullChar leaves the whole number as a single piece.
        If sCurrentNum <> "" Then
            If sCurrentNum.Contains("-") Then
                vStringAry = sCurrentNum.Split("-")
            ElseIf sCurrentNum.Contains(" ") Then
                vStringAry = sCurrentNum.Split(" ")
            ElseIf sCurrentNum.Contains(".") Then
                vStringAry = sCurrentNum.Split(".")
            Else
                vStringAry = sCurrentNum.Split(ControlChars.NullChar)
            End If
        End If

        Dim sCurrentNumIncrement As String = vStringAry(vStringAry.Length - 1)

        If sOldNum <> "" Then
            If sOldNum.Contains("-") Then
                vStringAry = sOldNum.Split("-")
            ElseIf sOldNum.Contains(" ") Then
                vStringAry = sOldNum.Split(" ")
            ElseIf sOldNum.Contains(".") Then
                vStringAry = sOldNum.Split(".")
            Else
                vStringAry = sOldNum.Split(ControlChars.NullChar)
            End If

            ' sOldNum is written back only when its tail is exactly one below the stored tail. The
            ' comparison converts the string to a number. With stored INV-0043, sOldNum INV-0042
            ' gives 42 = 42 and is written back, while INV-0040 returns an empty string and leaves
            ' the table unchanged.
            If vStringAry(vStringAry.Length - 1) = sCurrentNumIncrement - 1 Then
                sCurrentNum = sOldNum
            Else
                Return ""
            End If
        Else
            ' With no sOldNum, the stored number itself is decremented and keeps its width. For
            ' INV-0043, Fixed is INV- and the tail is 0043, and 42 padded with two zeros gives
            ' INV-0042.
            sOldNum = sCurrentNum

            Dim asSeparators() As String = New String() {"-", " ", "."}
            Dim sCurSeparator As String = ""
            Dim iITemCount As Integer
            For ii As Integer = 0 To asSeparators.Length - 1
                sCurSeparator = asSeparators(ii)
                Dim iii As Integer = New System.Text.RegularExpressions.Regex(System.Text.RegularExpressions.Regex.Escape(sCurSeparator)).Matches(sOldNum).Count
                If iii > 0 Then iITemCount = iii : Exit For
            Next

            Dim sLastNumSeperatorPlace As Integer
            If iITemCount > 0 Then
                sLastNumSeperatorPlace = sOldNum.LastIndexOf(sCurSeparator)
            Else
                sLastNumSeperatorPlace = 0
            End If

            Dim sLastString As String = sOldNum.Substring(sLastNumSeperatorPlace + 1)

            Dim iLenOfLastString As Integer = sOldNum.Length - sLastNumSeperatorPlace
            Dim Fixed As String = sOldNum.Substring(0, sOldNum.Length - iLenOfLastString + 1)

            ' CDbl throws on a non-numeric tail. Nothing here catches it, so the exception reaches
            ' the caller before anything is written.
            sCurrentNumIncrement = CDbl(sLastString) - 1

            Dim sPad As String = ""

            For k As Integer = 1 To iLenOfLastString - sCurrentNumIncrement.ToString.Length - 1
                sPad = sPad & "0"
            Next
            sCurrentNum = Fixed & sPad & sCurrentNumIncrement.ToString

        End If


        ' Single quotes in the number are doubled before it is stored.
        strSQL = "UPDATE invoice_defaults SET invoice_number='" & sCurrentNum.Replace("'", "''") & "'"
        sql.ExecuteSql(strSQL, False)

        Return sCurrentNum

    End Function


    ''' <summary>
    ''' Every slip tied to the invoice is marked billed. setDraftStatus_time_expense set those
    ''' slips' invoice_id and draft image earlier. The client filter comes from the session, not
    ''' from a parameter.
    ''' </summary>
    Private Shared Function finalizeSlips(ByVal pInvID As String) As Boolean
        Try
            Dim sSql As String

            sSql = "UPDATE time_expense SET " &
                                "completion_image = '../AO_Images/slip_billed.png', " &
                                "clc_completion_image = '../AO_Images/slip_billed_sm.png' " &
                                "WHERE ol_client_id = @ol_client_id " &
                                "AND invoice_id = @invoice_id"
            Dim cmd As SqlClient.SqlCommand = fp_CreateCommand(sSql)
            cmd.Parameters.AddWithValue("@ol_client_id", HttpContext.Current.Session("gs_ol_client"))
            cmd.Parameters.AddWithValue("@invoice_id", pInvID)
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function clearProjectInvoicedAmounts(ByVal iProjectID As String) As Boolean
        Dim sSQL As String
        Dim sql As New SQLNative
        Try
            'We don't care about phases, they get handles in the initial load because right now the invoice screen is being used to 
            'add notes. Eventually they won't be when the new Notes facility comes online

            'This will amend all amounts for a project

            sSQL = "UPDATE project_phase SET clc_invoice_bill_fees = NULL, " &
                                        "clc_invoice_bill_percent = NULL, " &
                                        "invoice_bill_fees = NULL, " &
                                        "invoice_bill_percent = NULL " &
                                        "WHERE project_id = @project_id"

            ' The phase and project updates run as separate commands with no shared transaction.
            ' If the second one fails, the phase amounts stay cleared and the function returns
            ' False.
            Dim cmdPhase As SqlClient.SqlCommand = fp_CreateCommand(sSQL)
            ' The project id is used exactly as passed; no braces are added here.
            cmdPhase.Parameters.AddWithValue("@project_id", iProjectID)
            cmdPhase.ExecuteNonQuery()

            sSQL = "UPDATE project SET invoice_bill_fees = NULL, " &
                                      "invoice_bill_percent = NULL, " &
                                      "clc_inv_t_bill_fees = NULL, " &
                                      "clc_inv_t_bill_prcnt = NULL " &
                                      "WHERE project_id = @project_id"
            Dim cmdProject As SqlClient.SqlCommand = fp_CreateCommand(sSQL)
            cmdProject.Parameters.AddWithValue("@project_id", iProjectID)
            cmdProject.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The command is bound to the session's cnGlobal connection but not opened. Callers execute it
    ''' immediately, so that connection must already be open.
    ''' </summary>
    Private Shared Function fp_CreateCommand(pSql As String) As SqlClient.SqlCommand
        Return New SqlClient.SqlCommand(pSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
    End Function

End Class

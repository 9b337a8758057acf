Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports CrystalDecisions.Web


Partial Public Class Invoice

#Region "PROPERTIES"
    ''' <summary>
    ''' The properties mirror invoice columns. The nullable ones can be left without a value, while
    ''' invoice_id and expense_markup_by always hold one (an empty Guid or 0 by default).
    ''' </summary>
    Public Property invoice_id As Guid
    Public Property ol_client_id As Integer?
    Public Property project_id As Guid?
    Public Property expense_markup_amount As Double?
    Public Property expense_markup_by As Int16
    Public Property invoice_number As String
    Public Property alt_invoice_number As String
    Public Property payment_terms As Guid?
    Public Property previous_balance As Double?
    Public Property invoice_method As String
    Public Property flag_draft As Integer?

#End Region

#Region "SHARED FUNCTIONS"
    ''' <summary>
    ''' Creates one invoice_options row for invoice pInvId by copying the project's project_bill
    ''' settings. It gives the row a new id and adds the requested date range, then saves it through
    ''' the adapter. It returns True when the insert succeeds and also when the project has no
    ''' project_bill row, in which case nothing is inserted. It returns False on any exception. No
    ''' return type is declared, so callers receive an Object holding the Boolean.
    ''' </summary>
    Private Shared Function fp_FillInvoiceOptions(ByVal pPId As String, ByVal pInvId As String, ByVal pFromDate As Date, ByVal pToDate As Date)
        Dim sdrProjBill As SqlDataReader
        Dim dtInvOptions As New DataTable
        Dim cmdSQL As New SqlCommand
        Try
            'Fill Invoice Options Data Table and Data Adapter
            Dim sdaInvOp As New SqlDataAdapter("SELECT * FROM invoice_options", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The command builder generates the INSERT that sdaInvOp.Update needs. Without it,
            ' Update cannot save the added row and throws, which ends in a False return.
            Dim scbInvOp As New SqlCommandBuilder(sdaInvOp)
            sdaInvOp.Fill(dtInvOptions)
            'Get Project Invoice options
            cmdSQL.Connection = HttpContext.Current.Session("cnGlobal")
            cmdSQL.CommandText = "SELECT TOP 1 * FROM project_bill WHERE project_id = @project_id"
            cmdSQL.Parameters.AddWithValue("@project_id", pPId)
            sdrProjBill = cmdSQL.ExecuteReader
            ' When the project has no billing row, the function skips straight to Return True with
            ' no options row written.
            If sdrProjBill.HasRows Then
                Dim drInvOp As DataRow = dtInvOptions.NewRow
                sdrProjBill.Read()
                drInvOp("invoice_options_id") = Guid.NewGuid
                drInvOp("invoice_id") = pInvId
                drInvOp("project_id") = pPId
                ' The client id is written as the constant 1, not copied from project_bill.
                drInvOp("ol_client_id") = 1

                ' Each column is copied by name. A name missing from either the reader or the
                ' table throws, and the Catch turns that into a False return. DBNull values are
                ' copied through unchanged.
                drInvOp("charge_status") = sdrProjBill("charge_status")
                drInvOp("flag_compound_interest") = sdrProjBill("flag_compound_interest")
                drInvOp("interest_rate") = sdrProjBill("interest_rate")
                drInvOp("interest_terms") = sdrProjBill("interest_terms")
                drInvOp("last_invoice_amount") = sdrProjBill("last_invoice_amount")
                drInvOp("last_invoice_date") = sdrProjBill("last_invoice_date")
                drInvOp("last_invoice_no") = sdrProjBill("last_invoice_no")
                drInvOp("payment_terms") = sdrProjBill("payment_terms")
                drInvOp("previous_balance") = sdrProjBill("previous_balance")
                drInvOp("project_balance_adjustment") = sdrProjBill("project_balance_adjustment")
                drInvOp("invoice_method") = sdrProjBill("invoice_method")
                drInvOp("flag_cap") = sdrProjBill("flag_cap")
                drInvOp("hourly_cap_amount") = sdrProjBill("hourly_cap_amount")
                drInvOp("adjustment_type") = sdrProjBill("adjustment_type")
                drInvOp("adjustment_by") = sdrProjBill("adjustment_by")
                drInvOp("adjustment_amount") = sdrProjBill("adjustment_amount")
                drInvOp("adjustment_apply_to") = sdrProjBill("adjustment_apply_to")
                drInvOp("adjustment_description") = sdrProjBill("adjustment_description")
                drInvOp("expense_markup_by") = sdrProjBill("expense_markup_by")
                drInvOp("expense_markup_amount") = sdrProjBill("expense_markup_amount")
                drInvOp("show_optional_report") = sdrProjBill("show_optional_report")

                drInvOp("flag_include_statement") = sdrProjBill("flag_include_statement")
                drInvOp("flag_show_retainer") = sdrProjBill("flag_show_retainer")
                drInvOp("invoice_report") = sdrProjBill("invoice_report")
                drInvOp("flag_invoice_msg_top") = sdrProjBill("flag_invoice_msg_top")

                drInvOp("tax_rate1") = sdrProjBill("tax_rate1")
                drInvOp("tax_rate2") = sdrProjBill("tax_rate2")

                drInvOp("unit_cost_size") = sdrProjBill("unit_cost_size")
                drInvOp("unit_cost_rate") = sdrProjBill("unit_cost_rate")
                drInvOp("unit_cost_units") = sdrProjBill("unit_cost_units")
                drInvOp("tax_method") = sdrProjBill("tax_method")

                drInvOp("tax_rate_time") = sdrProjBill("tax_rate_time")
                drInvOp("tax_rate_exp") = sdrProjBill("tax_rate_exp")

                drInvOp("flag_invoice_time") = sdrProjBill("flag_invoice_time")
                drInvOp("flag_invoice_time_showrate") = sdrProjBill("flag_invoice_time_showrate")
                drInvOp("flag_invoice_exp") = sdrProjBill("flag_invoice_exp")
                drInvOp("flag_invoice_time_showhrs") = sdrProjBill("flag_invoice_time_showhrs")

                drInvOp("invoice_time_method") = sdrProjBill("invoice_time_method")
                drInvOp("invoice_exp_method") = sdrProjBill("invoice_exp_method")

                drInvOp("invoice_summarize_by") = sdrProjBill("invoice_summarize_by")
                drInvOp("flag_invoice_exp_qtyrate") = sdrProjBill("flag_invoice_exp_qtyrate")

                drInvOp("flag_show_fee_calc") = sdrProjBill("flag_show_fee_calc")
                drInvOp("invoice_balance_due") = sdrProjBill("invoice_balance_due")
                drInvOp("dsedpe_rate") = sdrProjBill("dsedpe_rate")
                drInvOp("dsedpe_type") = sdrProjBill("dsedpe_type")

                drInvOp("poc_value") = sdrProjBill("poc_value")
                drInvOp("poc_percent") = sdrProjBill("poc_percent")
                drInvOp("poc_fees_clc") = sdrProjBill("poc_fees_clc")

                drInvOp("invoice_output") = sdrProjBill("invoice_output")
                ' The date range comes from the caller, not from project_bill.
                drInvOp("date_range_from") = pFromDate
                drInvOp("date_range_to") = pToDate

                drInvOp("Flag_Show_Task") = sdrProjBill("Flag_Show_Task")

                ' The reader is closed before Update runs. An open reader on the same connection
                ' would make the INSERT command fail. The Finally closes it again, which is
                ' harmless on a closed reader.
                sdrProjBill.Close()
                dtInvOptions.Rows.Add(drInvOp)
                ' Update sends the added row as an INSERT. AcceptChanges then leaves the table
                ' with no pending changes.
                sdaInvOp.Update(dtInvOptions)
                dtInvOptions.AcceptChanges()
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' The Nothing check covers failures that happen before ExecuteReader assigns the
            ' reader, such as an error in Fill.
            If sdrProjBill IsNot Nothing Then sdrProjBill.Close()
        End Try
    End Function

    ''' <summary>
    ''' Counts invoices whose invoice_number equals the cleaned input and returns True when at least
    ''' one exists. invoiceNumber_increment uses it to skip numbers already taken.
    ''' </summary>
    Public Shared Function fp_checkInvoiceNumberInUse(ByVal ls_InvoiceNumber As String) As Boolean
        Dim ls_sql As String = "SELECT COUNT(*) FROM invoice WHERE invoice_number ='" & gf_CleanString(ls_InvoiceNumber) & "'"
        Dim lo_SNative As New SQLNative
        If lo_SNative.ExecuteScalar(ls_sql) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same count as fp_checkInvoiceNumberInUse, but against alt_invoice_number. A candidate number
    ''' therefore has to be free in both columns before invoiceNumber_increment stores it.
    ''' </summary>
    Public Shared Function fp_checkAltInvoiceNumberInUse(ByVal ls_InvoiceNumber As String) As Boolean
        Dim ls_sql As String = "SELECT COUNT(*) FROM invoice WHERE alt_invoice_number ='" & gf_CleanString(ls_InvoiceNumber) & "'"
        Dim lo_SNative As New SQLNative
        If lo_SNative.ExecuteScalar(ls_sql) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when the project's project_bill row names a non-empty invoice_report. It returns 0
    ''' when there is no row, the value is null or empty, or the query throws.
    ''' </summary>
    Private Shared Function fnCheckForInvTemplate(ByVal ol_client_id As String, ByVal ls_ProjectID As String) As Integer
        Try
            Dim ls_sql As String = "SELECT invoice_report FROM project_bill WHERE ol_client_id=@ol_client_id AND  project_id=@project_id"
            Dim lo_SNative As New SQLNative
            ' The project id is sent in braced GUID form, which SQL Server accepts when converting
            ' a string to uniqueidentifier.
            Dim lo_invTemp As Object = fp_ExecuteScalarParams(ls_sql,
                New SqlParameter("@ol_client_id", ol_client_id),
                New SqlParameter("@project_id", "{" & ls_ProjectID & "}"))
            Dim ls_invTemp As String = If(lo_invTemp Is Nothing OrElse IsDBNull(lo_invTemp), "", CStr(lo_invTemp))
            If String.IsNullOrEmpty(ls_invTemp) Then
                Return 0
            Else
                Return 1
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Counts the client's slips on this project that show the on-hold image and have
    ''' charge_status_id -1. It returns 0 on any error, so a failure looks the same as having no
    ''' held slips.
    ''' </summary>
    Public Shared Function checkSlipsOnHold(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Try
            Dim ls_sql As String = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=@ol_client_id"
            ls_sql = ls_sql & " AND TE.project_id=@project_id"
            ls_sql += " AND TE.completion_image = '../AO_Images/slip_hold.png' AND TE.charge_status_id=-1 "
            ' With bCutOffStart set, both bounds apply. Otherwise only the end bound applies, and
            ' only when it is non-empty. For example, bCutOffStart False with ls_cutOffEnd ""
            ' applies no date filter at all.
            If bCutOffStart Then
                ls_sql = ls_sql & " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"
            ElseIf ls_cutOffEnd <> "" Then
                ls_sql = ls_sql & " AND TE.slip_date <=  @cutoff_end"
            End If
            ' Both cutoff parameters are always added, even when the SQL does not use them.
            ' Nothing arguments become "" so each parameter carries a value.
            Dim cnt As Integer = CInt(fp_ExecuteScalarParams(ls_sql,
                New SqlParameter("@ol_client_id", ol_client_id),
                New SqlParameter("@project_id", ls_ProjectID),
                New SqlParameter("@cutoff_start", If(ls_cutOffStart, "")),
                New SqlParameter("@cutoff_end", If(ls_cutOffEnd, ""))))
            Return cnt
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the project's flag_slip_approval converted to Boolean. If no project row is found,
    ''' Nothing converts to False. A null flag cannot convert from DBNull, so it throws, and the
    ''' Catch returns False.
    ''' </summary>
    Private Shared Function fnSlipApprovalRequird(ByVal ls_ProjectID As String) As Boolean
        Try
            Dim lo_SNative As New SQLNative
            Return fp_ExecuteScalarParams("SELECT flag_slip_approval FROM PROJECT WHERE project_id=@project_id",
                New SqlParameter("@project_id", ls_ProjectID))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts invoices for this project and client with flag_draft = 1, returning 0 when there are
    ''' none or when the query fails.
    ''' </summary>
    Public Shared Function HasDraftInvoice(ByVal ls_ProjectID As String, ByVal ol_client_id As String) As Integer
        Try
            Dim ls_sql As String = " SELECT count(invoice_id) FROM invoice " & _
                " WHERE project_id=@project_id" & _
                " AND ol_client_id=@ol_client_id" & _
                " AND flag_draft=1"

            Dim lo_SNative As New SQLNative
            Dim cnt As Integer = fp_ExecuteScalarParams(ls_sql,
                New SqlParameter("@project_id", "{" & ls_ProjectID & "}"),
                New SqlParameter("@ol_client_id", ol_client_id))
            Return cnt
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Counts slips marked complete (image name containing slip_complete) whose flag_approved is
    ''' null or 0, using the same cutoff rules as checkSlipsOnHold. It returns 0 on error.
    ''' </summary>
    Public Shared Function checkSlipsUnapproved(ByVal ls_ProjectID As String, ByVal ol_client_id As String,
                                                ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Try

            Dim ls_sql As String = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=@ol_client_id"
            ls_sql = ls_sql & " AND TE.project_id=@project_id"
            ls_sql += " AND TE.completion_image LIKE '%slip_complete%'"
            ls_sql += " AND (flag_approved IS null OR flag_approved=0)"
            If bCutOffStart Then
                ls_sql = ls_sql & " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"
            ElseIf ls_cutOffEnd <> "" Then
                ls_sql = ls_sql & " AND TE.slip_date <= @cutoff_end"
            End If
            Dim lo_SNative As New SQLNative
            Dim cnt As Integer = fp_ExecuteScalarParams(ls_sql,
                New SqlParameter("@ol_client_id", ol_client_id),
                New SqlParameter("@project_id", "{" & ls_ProjectID & "}"),
                New SqlParameter("@cutoff_start", If(ls_cutOffStart, "")),
                New SqlParameter("@cutoff_end", If(ls_cutOffEnd, "")))
            Return cnt
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Counts slips whose image name contains slip_incomplete, under the same client, project and
    ''' cutoff rules. It returns 0 on error.
    ''' </summary>
    Public Shared Function checkSlipsIncomplete(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Try
            Dim ls_sql As String = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=@ol_client_id"
            ls_sql = ls_sql & " AND TE.project_id=@project_id"
            ls_sql += " AND TE.completion_image LIKE '%slip_incomplete%'"
            If bCutOffStart Then
                ls_sql = ls_sql & " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"
            ElseIf ls_cutOffEnd <> "" Then
                ls_sql = ls_sql & " AND TE.slip_date <=  @cutoff_end"
            End If
            Dim lo_SNative As New SQLNative
            Dim cnt As Integer = fp_ExecuteScalarParams(ls_sql,
                New SqlParameter("@ol_client_id", ol_client_id),
                New SqlParameter("@project_id", "{" & ls_ProjectID & "}"),
                New SqlParameter("@cutoff_start", If(ls_cutOffStart, "")),
                New SqlParameter("@cutoff_end", If(ls_cutOffEnd, "")))
            Return cnt
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the invoice number currently stored in Invoice_defaults. When IncReq is True, it
    ''' also advances the stored value to the next number that is free in both invoice_number and
    ''' alt_invoice_number. The value returned is always the number read at the start, never the
    ''' newly stored one.
    ''' </summary>
    Public Shared Function invoiceNumber_increment(Optional IncReq As Boolean = True) As String
        Dim oSnative As New SQLNative
        Dim ls_sql As String = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        Dim strMaxInvoice As String = CStr(oSnative.ExecuteScalar(ls_sql))
        ' A stored value that is Nothing or empty is replaced by "TEMP - " plus a random number,
        ' so the split below still finds a delimiter.
        If strMaxInvoice = Nothing Then strMaxInvoice = "TEMP - " & CStr(New Random().Next())
        Dim Delimiters() As String = {"-", " ", "."}
        Dim SplitDelimiter As String = ""
        Dim maxIdx As Object
        Dim iDelimCount, iDelimIdx As Integer
        ' The first delimiter found, in the order hyphen, space, period, decides where the numeric
        ' tail starts. The strings are used as regex patterns, so the period matches any
        ' character. A number with no delimiter, such as "1005", therefore picks the period,
        ' maxIdx becomes -1, and the whole string is treated as the number.
        For iDelimIdx = 0 To Delimiters.Length - 1
            SplitDelimiter = Delimiters(iDelimIdx)
            Dim regX As New Regex(SplitDelimiter)
            iDelimCount = regX.Matches(strMaxInvoice).Count
            If iDelimCount > 0 Then
                Exit For
            End If
        Next
        If iDelimCount > 0 Then
            maxIdx = strMaxInvoice.LastIndexOf(SplitDelimiter)
        Else
            maxIdx = 0
        End If
        If maxIdx >= strMaxInvoice.Length Then maxIdx = strMaxInvoice.Length - 1
        ' Example: for "INV-0042", maxIdx is 3, LastNumber is "0042", iNumLength is 5 and Prefix
        ' is "INV-".
        Dim LastNumber As String = strMaxInvoice.Substring(maxIdx + 1)
        Dim NewNumber As Integer
        Dim iNumLength As Integer = strMaxInvoice.Length - maxIdx
        Dim Prefix As String = strMaxInvoice.Substring(0, strMaxInvoice.Length - iNumLength + 1)

        Dim zeros As String = ""
        Dim newBillNum As String
        ' A non-numeric tail leaves NewNumber at 0. Otherwise the tail plus one is rounded to an
        ' Integer, so "INV-0042" gives 43.
        If IsNumeric(LastNumber) Then NewNumber = CInt(CDbl(LastNumber) + 1)


        ' Leading zeros restore the original tail width of iNumLength - 1 digits. For "0042", 43
        ' gets "00" and becomes "INV-0043". If the new number is wider, as when "0999" becomes
        ' 1000, the loop does not run and no digits are cut.
        For x = 1 To iNumLength - NewNumber.ToString.Length - 1
            zeros &= "0"
        Next

        newBillNum = Prefix & zeros & NewNumber.ToString
        ' With IncReq False, the method only reports the stored number and writes nothing.
        If IncReq = True Then
            ' When the candidate is taken, it is stored first. Each recursive call then returns
            ' the stored value and advances the store. As a result, the loop walks the candidate
            ' forward one stored number at a time until a free one comes back.
            If fp_checkInvoiceNumberInUse(newBillNum) Then 'check if the updated number is avail
                ls_sql = "UPDATE invoice_defaults SET invoice_number='" & newBillNum & "'"
                oSnative.ExecuteScalar(ls_sql)
                ' Example: stored INV-0042 with INV-0043 taken. The first recursive call returns
                ' INV-0043, still taken. The second returns INV-0044, which is free, so the loop
                ' ends with newBillNum INV-0044.
                Do While fp_checkInvoiceNumberInUse(newBillNum)
                    newBillNum = invoiceNumber_increment(True)
                Loop
            End If
            ' The same forward walk is repeated for the alternate number column on whatever
            ' candidate the first loop left.
            If fp_checkAltInvoiceNumberInUse(newBillNum) Then
                ls_sql = "UPDATE invoice_defaults SET invoice_number='" & newBillNum & "'"
                oSnative.ExecuteScalar(ls_sql)
                Do While fp_checkAltInvoiceNumberInUse(newBillNum)
                    newBillNum = invoiceNumber_increment(True)
                Loop
            End If

            ' The final candidate is stored unconditionally, overwriting any further value that
            ' the recursive calls stored.
            ls_sql = "UPDATE invoice_defaults SET invoice_number='" & newBillNum & "'"
            oSnative.ExecuteScalar(ls_sql)
        End If
        Return strMaxInvoice
    End Function


    ''' <summary>
    ''' Given sOldNum, it stores sOldNum and returns it only when sOldNum's numeric tail is exactly
    ''' one below the stored tail. Otherwise it returns "" and writes nothing. Given "", it stores
    ''' and returns the stored number plus one, padded to the same width. No return type is
    ''' declared, so callers receive an Object.
    ''' </summary>
    Public Shared Function invoiceNumber_decrement(ByVal sOldNum As String)
        Dim oSnative As New SQLNative
        strSQL = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        Dim strMaxInvoice As String = CStr(oSnative.ExecuteScalar(strSQL))
        If strMaxInvoice = Nothing Then strMaxInvoice = "TEMP - " & CStr(New Random().Next())
        Dim pieces() As String
        If strMaxInvoice <> "" Then
            If strMaxInvoice.Contains("-") Then
                pieces = strMaxInvoice.Split(New Char() {"-"})
            ElseIf strMaxInvoice.Contains(" ") Then
                pieces = strMaxInvoice.Split(New Char() {" "})
            ElseIf strMaxInvoice.Contains(".") Then
                pieces = strMaxInvoice.Split(New Char() {"."})
            Else
                ' An empty separator array splits on whitespace. Because spaces were already
                ' handled above, this leaves one piece holding the whole number.
                pieces = strMaxInvoice.Split(New Char())
            End If
        End If
        ' LastNumber is the stored number's tail, used only in the comparison on the sOldNum path.
        Dim LastNumber As String = pieces(pieces.Length - 1)
        If sOldNum <> "" Then
            If sOldNum.Contains("-") Then
                pieces = sOldNum.Split(New Char() {"-"})
            ElseIf sOldNum.Contains(" ") Then
                pieces = sOldNum.Split(New Char() {" "})
            ElseIf sOldNum.Contains(".") Then
                pieces = sOldNum.Split(New Char() {"."})
            Else
                pieces = sOldNum.Split(New Char())
            End If

            ' Example: stored INV-0044 and sOldNum INV-0043 give 43 = 44 - 1, so INV-0043 is
            ' stored again. A non-numeric tail makes CDbl throw, and nothing in this method
            ' catches it.
            If CDbl(pieces(pieces.Length - 1)) = CDbl(LastNumber) - 1 Then
                strMaxInvoice = sOldNum
            Else
                Return ""
            End If
        Else
            sOldNum = strMaxInvoice

            Dim Delimiters() As String = {"-", " ", "."}
            Dim SplitDelimiter As String = ""
            Dim maxIdx As Integer
            Dim iDelimCount, iDelimIdx As Integer
            For iDelimIdx = 0 To Delimiters.Length - 1
                SplitDelimiter = Delimiters(iDelimIdx)
                ' Regex.Escape makes each delimiter match literally, so with no hyphen, space or
                ' period the count stays 0 and maxIdx is 0.
                Dim regX As New Regex(Regex.Escape(SplitDelimiter))
                iDelimCount = regX.Matches(sOldNum).Count
                If iDelimCount > 0 Then
                    Exit For
                End If
            Next
            If iDelimCount > 0 Then
                maxIdx = sOldNum.LastIndexOf(SplitDelimiter)
            Else
                maxIdx = 0
            End If

            ' Example: INV-0042 gives LastNumber2 "0042", iNewNumLength 5 and Prefix2 "INV-", so
            ' the result is INV-0043 after padding.
            Dim LastNumber2 As String = sOldNum.Substring(maxIdx + 1)
            Dim iNewNumLength As Integer = sOldNum.Length - maxIdx
            Dim Prefix2 As String = sOldNum.Substring(0, sOldNum.Length - iNewNumLength + 1)

            LastNumber = CStr(CDbl(LastNumber2) + 1)
            Dim zeros As String = ""

            For x = 1 To iNewNumLength - LastNumber.ToString.Length - 1
                zeros &= "0"
            Next

            strMaxInvoice = Prefix2 & zeros & LastNumber.ToString
        End If

        ' Both paths end by writing the cleaned result to invoice_defaults and returning it.
        strSQL = "UPDATE invoice_defaults SET invoice_number='" & gf_CleanString(strMaxInvoice) & "'"
        oSnative.ExecuteSql(strSQL, False)
        Return strMaxInvoice
    End Function

    '' << Add load expense current invoice functioality >> ''
    Private Shared Function finalizeSlips(ByVal pInvID As String) As Boolean
        ' Marks every slip of the session's client that is linked to pInvID as billed by setting
        ' both the full and the small completion image. It returns True even when no rows match,
        ' and False if the command throws.
        Try
            Dim ls_sql As String = "UPDATE time_expense SET completion_image = '../AO_Images/slip_billed.png', clc_completion_image = '../AO_Images/slip_billed_sm.png' WHERE ol_client_id = @ol_client_id " &
                "AND invoice_id = @invoice_id"
            Using cmdSQL As New SqlCommand(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                cmdSQL.Parameters.AddWithValue("@ol_client_id", HttpContext.Current.Session("gs_ol_client"))
                cmdSQL.Parameters.AddWithValue("@invoice_id", pInvID)
                cmdSQL.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears the invoiced fee and percent columns on every phase of the project, then on the
    ''' project row itself. It returns True only when both updates run without an exception. If the
    ''' second update throws after the first succeeded, the phases stay cleared.
    ''' </summary>
    Private Shared Function clearProjectInvoicedAmounts(ByVal iProjectID As String) As Boolean
        Dim sSql As String
        Dim lo_sNative As New SQLNative
        Try
            sSql = "UPDATE project_phase SET clc_invoice_bill_fees = NULL, clc_invoice_bill_percent = NULL, " &
                "invoice_bill_fees = NULL, invoice_bill_percent = NULL WHERE project_id = '" & gf_CleanString(iProjectID) & "'"
            lo_sNative.ExecuteSql(sSql, False)

            sSql = "UPDATE project SET invoice_bill_fees = NULL, invoice_bill_percent = NULL, clc_inv_t_bill_fees = NULL, clc_inv_t_bill_prcnt = NULL WHERE project_id = '" & gf_CleanString(iProjectID) & "'"
            lo_sNative.ExecuteSql(sSql, False)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared by the check methods. Runs a parameterized scalar query on the session connection,
    ''' which must already be open. It returns the first column of the first row, Nothing when no
    ''' rows come back, or DBNull for a null value. Exceptions are left to the callers' Catch
    ''' blocks. The Using block disposes only the command, not the shared connection.
    ''' </summary>
    Private Shared Function fp_ExecuteScalarParams(ByVal pSql As String, ByVal ParamArray pParams() As SqlParameter) As Object
        Using cmdSQL As New SqlCommand(pSql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmdSQL.Parameters.AddRange(pParams)
            Return cmdSQL.ExecuteScalar()
        End Using
    End Function

#End Region

End Class

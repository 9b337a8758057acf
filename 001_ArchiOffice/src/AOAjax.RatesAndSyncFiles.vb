Imports ArchiOffice
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Web.Script.Serialization
Imports System.Collections
Imports System.Text
Imports System.Net.Mail

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, IRequiresSessionState

#Region "Private subs & functions"
    ''' <summary>
    ''' Dispatches on the upper-cased RateType, so the match ignores case: "project" and "PROJECT"
    ''' both pick the Project branch. MemberRole, projectTaxDetail, SlipTaxDetail and ProjectPhase
    ''' write their own output and leave with Exit Sub. UserCost, Project, JobCode, Accountcode and
    ''' PhaseComplete only fill databillrate, which the code after the Select serializes once. A
    ''' RateType that matches no case writes a default billrate.
    ''' </summary>
    Private Sub lf_getRateTax(context As HttpContext)
        Dim ratetype As String
        Dim userid As Guid
        ratetype = context.Request.QueryString("RateType")
        Dim databillrate As New billrate
        Dim js As JavaScriptSerializer = New JavaScriptSerializer()
        ' Nothing is written, not even the content type, unless userID is non-empty. A userID that
        ' is not a GUID makes the Guid constructor throw here, and this method has no handler
        ' around it.
        If context.Request.QueryString("userID").ToString <> String.Empty Then
            userid = New Guid(context.Request.QueryString("userID").ToString)
            context.Response.ContentType = "application/json"
            Select Case ratetype.ToUpper
                Case "MemberRole".ToUpper
                    Dim dtmemberates As DataTable
                    ' Returns at most one row. The join matches the user's member_role text
                    ' against the value-list description, so the id returned is the vl_values_id
                    ' of that description.
                    dtmemberates = TypeHelper.gf_GetDataTable("SELECT top(1) vl_values_id as member_role From project_member pm inner join value_lists_values vlv on pm.member_role=vlv.description " & _
                                                      "  WHERE vl_id=4 and user_id='" & userid.ToString & "'")
                    ' A Nothing table skips the rename but is still handed to the JSON converter.
                    If Not dtmemberates Is Nothing Then
                        dtmemberates.TableName = "memberRole"
                    End If
                    Dim json As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dtmemberates)
                    ' Each key/value pair is serialized and written on its own. A dictionary with
                    ' several entries therefore gives back-to-back JSON texts, not one object.
                    For Each conv As KeyValuePair(Of String, Object) In json
                        context.Response.Write(js.Serialize(conv))
                    Next
                    Exit Sub

                Case "projectTaxDetail".ToUpper
                    Dim projid As Guid
                    ' The key is read as "ProjetID", the same spelling the other branches use.
                    ' When it is absent nothing is written, and Exit Sub still runs, so the final
                    ' billrate serialization is skipped too.
                    If Not context.Request.QueryString("ProjetID") Is Nothing AndAlso Not String.IsNullOrEmpty(context.Request.QueryString("ProjetID")) Then
                        projid = New Guid(context.Request.QueryString("ProjetID"))
                        Dim dtprojtaxdetail As DataTable
                        dtprojtaxdetail = TypeHelper.gf_GetDataTable("select * from project_bill where project_id='" & projid.ToString & "'")
                        If Not dtprojtaxdetail Is Nothing Then
                            dtprojtaxdetail.TableName = "ProjectTaxDetail"
                        End If
                        Dim json As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dtprojtaxdetail)
                        For Each conv As KeyValuePair(Of String, Object) In json
                            context.Response.Write(js.Serialize(conv))
                        Next
                    End If
                    Exit Sub
                ' Builds a Time_Expense for TEDetail.ApplyTax to fill in. A project id takes
                ' priority over a job code id when both are given.
                Case "SlipTaxDetail".ToUpper
                    Dim projid As Guid
                    Dim objte As New Time_Expense
                    Try
                        If Not context.Request.QueryString("ProjetID") Is Nothing AndAlso Not String.IsNullOrEmpty(context.Request.QueryString("ProjetID")) Then
                            projid = New Guid(context.Request.QueryString("ProjetID"))
                            objte.project_id = projid
                        ElseIf Not context.Request.QueryString("job_code_id") Is Nothing AndAlso Not String.IsNullOrEmpty(context.Request.QueryString("job_code_id")) Then
                            ' The job code id is kept as the slip's job_code_id. Its owning
                            ' project comes from project_job_code. If no row is found, project_id
                            ' keeps its default value.
                            projid = New Guid(context.Request.QueryString("job_code_id"))
                            Dim dtGetProjId As DataTable = TypeHelper.gf_GetDataTable("select top(1) project_id from project_job_code where project_job_code_id='" & projid.ToString & "'")
                            If Not dtGetProjId Is Nothing AndAlso dtGetProjId.Rows.Count > 0 Then
                                Dim strProjId As String = dtGetProjId(0)("project_id").ToString()
                                Guid.TryParse(strProjId, objte.project_id)
                            End If
                            objte.job_code_id = projid
                        End If
                        ' Any value other than "true", including a missing isTime, gives slip type
                        ' 2.
                        If context.Request.QueryString("isTime") = "true" Then
                            objte.slip_type_id = 1
                        Else
                            objte.slip_type_id = 2
                        End If

                        TEDetail.ApplyTax(objte)
                    Catch ex As Exception
                        objte = New Time_Expense
                    End Try
                    context.Response.Write(js.Serialize(objte))
                    Exit Sub
                ' Only costrate and ratetype are set here. The rest of billrate keeps its defaults
                ' for the final serialization.
                Case "UserCost".ToUpper
                    databillrate.costrate = pref_User_functions.gf_GetCostRate(userid)
                    databillrate.ratetype = "usercostrate"
                ' ProjetID is required: New Guid throws when it is missing or malformed. The
                ' membership row is read by position (0 is the bill rate, 1 the role, 2 the role
                ' id). A DBNull role or role id becomes "". With no row, billrate is written with
                ' no ratetype.
                Case "Project".ToUpper
                    Dim project_id As String
                    project_id = context.Request.QueryString("ProjetID")
                    Dim pid As Guid
                    pid = New Guid(project_id)
                    Dim dtMembershipId As DataTable
                    dtMembershipId = Project_member.gf_GetMemberDetail(userid, pid)
                    If Not dtMembershipId Is Nothing AndAlso dtMembershipId.Rows.Count > 0 Then
                        databillrate.billRate = dtMembershipId(0)(0)
                        databillrate.role = If(dtMembershipId(0)(1) Is DBNull.Value, "", dtMembershipId(0)(1))
                        databillrate.roleid = If(dtMembershipId(0)(2) Is DBNull.Value, "", dtMembershipId(0)(2).ToString)
                        databillrate.ratetype = "member"
                    End If
                Case "JobCode".ToUpper
                    Dim pid As Guid
                    ' Throws when job_code_id is missing or is not a GUID.
                    pid = New Guid(context.Request.QueryString("job_code_id"))
                    databillrate.billRate = project_job_code.gf_GetBillRate(pid)
                    databillrate.ratetype = "jobcode"
                Case "ProjectPhase".ToUpper
                    Dim phaseid As Guid
                    phaseid = New Guid(context.Request.QueryString("phaseid"))
                    Dim sliptypeid As Short
                    ' Short.Parse throws when sliptypeid is missing or not numeric.
                    sliptypeid = Short.Parse(context.Request.QueryString("sliptypeid"))
                    Dim dtHoursRemaing As DataTable
                    dtHoursRemaing = Time_Expense.gf_GetHoursRemaining(phaseid, sliptypeid)
                    ' If hours-remaining rows exist, they are written through the JSON converter.
                    ' Otherwise a single pair keyed "Remaining" is written, so the client always
                    ' receives a value.
                    If Not dtHoursRemaing Is Nothing AndAlso dtHoursRemaing.Rows.Count > 0 Then
                        Dim json As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dtHoursRemaing)
                        For Each conv As KeyValuePair(Of String, Object) In json
                            context.Response.Write(js.Serialize(conv))
                        Next
                    Else
                        Dim dcJason As New Dictionary(Of String, String)
                        ' The dictionary holds Strings, so the Integer 0 is stored and serialized
                        ' as the string "0".
                        dcJason.Add("Remaining", 0)
                        For Each item As KeyValuePair(Of String, String) In dcJason
                            context.Response.Write(js.Serialize(item))
                        Next
                    End If
                    Exit Sub
                Case "Accountcode".ToUpper
                    Dim accntCodeid As Guid
                    ' An account_id that does not parse leaves the response empty, because Exit
                    ' Sub skips the final write.
                    If Not Guid.TryParse(context.Request.QueryString("account_id"), accntCodeid) Then
                        Exit Sub
                    End If

                    Dim dtAccntCode As DataTable
                    dtAccntCode = account_code.gf_GetAccountCodeBillRate(accntCodeid)
                    If Not dtAccntCode Is Nothing AndAlso dtAccntCode.Rows.Count > 0 Then
                        databillrate.billRate = dtAccntCode(0)("default_amount")
                        databillrate.costrate = dtAccntCode(0)("cost_rate")
                        databillrate.quantity = dtAccntCode(0)("default_quantity")
                        ' Each flag is True only when the column is non-null and non-zero: 1 gives
                        ' True, while 0 or DBNull gives False. The DBNull test comes first, and
                        ' AndAlso stops before the comparison, so a null is never compared.
                        If dtAccntCode(0)("emp_reimbursable") IsNot DBNull.Value AndAlso dtAccntCode(0)("emp_reimbursable") <> 0 Then
                            databillrate.emp_reinb = True
                        Else
                            databillrate.emp_reinb = False
                        End If
                        If dtAccntCode(0)("mark_up") IsNot DBNull.Value AndAlso dtAccntCode(0)("mark_up") <> 0 Then
                            databillrate.mark_up = True
                        Else
                            databillrate.mark_up = False
                        End If
                        databillrate.ratetype = "accountcode"
                    End If
                Case "PhaseComplete".ToUpper
                    Dim projectid, phaseId As Guid
                    ' Both ids must parse as GUIDs, or nothing is written. The project id is
                    ' passed as the raw query text, but the phase id as canonical Guid text.
                    If Not Guid.TryParse(context.Request.QueryString("Project_ID"), projectid) Then
                        Exit Sub
                    End If
                    If Not Guid.TryParse(context.Request.QueryString("phase_ID"), phaseId) Then
                        Exit Sub
                    End If
                    ' The percent-complete value travels in the billRate field, and ratetype marks
                    ' it as such.
                    databillrate.billRate = Time_Expense.gf_GetPhasePercentComplete(context.Request.QueryString("Project_ID"), phaseId.ToString())
                    databillrate.ratetype = "PhaseComplete"
            End Select
            ' Reached only by the branches that did not leave with Exit Sub.
            Dim js1 As String = js.Serialize(databillrate)
            context.Response.Write(js1)
        End If

    End Sub

    ''' <summary>
    ''' Reads tax settings from tax.Get_Tax for the source given by pFrom, and copies the two labels
    ''' from the first row. TaxType then picks the rate columns: flat_rate fills taxRate1; two_rates
    ''' fills both rates; slip_specific sets isSlipSpecific and fills taxRate1 from the time or
    ''' expense column depending on isTime. An unknown TaxType leaves the rates at their defaults,
    ''' while the labels are still set.
    ''' </summary>
    Private Sub ff_GetTaxPref(ByVal context As HttpContext, ByVal pFrom As Short)
        Dim dt As New DataTable
        Dim PrefTax As New stPrefTax
        Dim js As New JavaScriptSerializer()
        Try
            'check default tax settings from preference

            dt = tax.Get_Tax(pFrom, "")

            ' With no settings row, a default stPrefTax is still serialized and written.
            If dt IsNot Nothing AndAlso dt.Rows.Count <> 0 Then

                PrefTax.taxLabel1 = dt.Rows(0)("tax_label1")
                PrefTax.taxLabel2 = dt.Rows(0)("tax_label2")

                If context.Request.QueryString("TaxType") = "flat_rate" Then
                    PrefTax.taxRate1 = dt.Rows(0)("flat_rate_percent")

                ElseIf context.Request.QueryString("TaxType") = "two_rates" Then
                    PrefTax.taxRate1 = dt.Rows(0)("rate1_percent")
                    PrefTax.taxRate2 = dt.Rows(0)("rate2_percent")

                ElseIf context.Request.QueryString("TaxType") = "slip_specific" Then
                    PrefTax.isSlipSpecific = True
                    If context.Request.QueryString("isTime") = "true" Then
                        PrefTax.taxRate1 = dt.Rows(0)("time_slip_rate_percent")
                    Else
                        PrefTax.taxRate1 = dt.Rows(0)("expense_slip_rate_percent")
                    End If

                End If

            End If

            Dim jsString As String = js.Serialize(PrefTax)

            context.Response.Write(jsString)
        Catch ex As System.Exception
            ' On any error, such as a missing column or an unconvertible value, no serialized
            ' object is written.
            context.Response.Write(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Project-level tax comes from project_bill for the GUID text held in Session("pid"). A
    ''' missing or non-GUID value makes Guid.Parse throw into the catch below. Labels come from the
    ''' tax table, with "PST" and "GST" used when that table has no row.
    ''' </summary>
    Private Sub ff_GetTaxPBill(ByVal context As HttpContext, ByVal pFrom As Short)
        Dim dt As New DataTable
        Dim dtTax As New DataTable
        Dim PrefTax As New stPrefTax
        Dim js As New JavaScriptSerializer()
        Try
            'check default tax settings from project Bill
            dt = project_bill.gf_GetProjectTaxDetail(System.Guid.Parse(context.Session("pid")))
            If dt IsNot Nothing AndAlso dt.Rows.Count <> 0 Then
                dtTax = tax.Get_Tax(tax.TaxFrom.TaxTable, "")
                If dtTax IsNot Nothing AndAlso dtTax.Rows.Count > 0 Then
                    PrefTax.taxLabel1 = dtTax.Rows(0)("tax_label1")
                    PrefTax.taxLabel2 = dtTax.Rows(0)("tax_label2")
                Else
                    PrefTax.taxLabel1 = "PST"
                    PrefTax.taxLabel2 = "GST"
                End If
                If context.Request.QueryString("TaxType") = "flat_rate" Then
                    ' Appending "" turns a DBNull rate into an empty string before the assignment.
                    PrefTax.taxRate1 = dt.Rows(0)("tax_rate1") & ""

                ElseIf context.Request.QueryString("TaxType") = "two_rates" Then
                    PrefTax.taxRate1 = dt.Rows(0)("tax_rate1")
                    PrefTax.taxRate2 = dt.Rows(0)("tax_rate2")

                ElseIf context.Request.QueryString("TaxType") = "slip_specific" Then
                    ' Unlike the preference version, slip_specific here fills both rates (time in
                    ' taxRate1, expense in taxRate2) and leaves isSlipSpecific unset.
                    PrefTax.taxRate1 = dt.Rows(0)("tax_rate_time")
                    PrefTax.taxRate2 = dt.Rows(0)("tax_rate_exp")

                End If

            End If

            Dim jsString As String = js.Serialize(PrefTax)

            context.Response.Write(jsString)
        Catch ex As System.Exception
            context.Response.Write(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Stamps the current server time into the last-sync column matching pType, for the user id
    ''' held in the session. It returns True on success. On any exception it logs through
    ''' fp_LogSyncError and returns Nothing.
    ''' </summary>
    Private Function fp_UpdateLastSyncDate(ByRef pType As String)
        Try
            Dim lobjSQLNative As New SQLNative
            Dim sbFields As New StringBuilder

            ' With any pType other than these three, the SET list starts with a comma, so the
            ' statement fails and the error is logged.
            If pType = "Contacts" Then
                lobjSQLNative.AddParameter("@last_sync_contacts", SqlDbType.DateTime, System.DateTime.Now)
                sbFields.Append("last_sync_contacts = @last_sync_contacts")
            ElseIf pType = "Events" Then
                lobjSQLNative.AddParameter("@last_sync_events", SqlDbType.DateTime, System.DateTime.Now)
                sbFields.Append("last_sync_events = @last_sync_events")
            ElseIf pType = "Emails" Then
                lobjSQLNative.AddParameter("@last_sync_emails", SqlDbType.DateTime, System.DateTime.Now)
                sbFields.Append("last_sync_emails = @last_sync_emails")
            End If

            lobjSQLNative.AddParameter("@user_id", SqlDbType.UniqueIdentifier, Guid.Parse(HttpContext.Current.Session("gs_user_id")))
            ' Setting user_id to its own value changes nothing. It only follows the one real
            ' assignment in the SET list.
            sbFields.Append(", user_id = @user_id")

            Dim strSql = String.Format("Update user_sync_options Set {0} Where user_id = @user_id", sbFields.ToString)
            lobjSQLNative.ExecuteSql(strSql, True)

            Return True
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_UpdateLastSyncDate", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Lists the session user's deleted items of one type for one sync app. The caller chooses
    ''' which sync-id column is returned as SyncID. The result goes to fp_MakeMERFileString, so its
    ''' columns arrive in this order: SyncID, ItemType, DeleteDate, DeleteTime, ItemPath.
    ''' </summary>
    Private Function fp_PrepDeletedItemsMERFileString(ByRef pType As String, ByRef pContactSyncID As String, ByRef pEventSyncID As String, ByRef pEmailSyncID As String, ByRef pContextSyncApp As String) As String
        Dim lstrSQL As String
        Dim ldtDeletedItems As DataTable
        Dim llngX As Integer
        Dim lbolIsEntourage As Boolean              '*** Determines what table/field to use as the source

        Try
            '*** Determine Source App for human contacts
            If pContextSyncApp.ToUpper = "ENTOURAGE" Then
                ' Only "ENTOURAGE", in any case, selects the Entourage column. Every other value
                ' uses the Apple filter.
                lbolIsEntourage = True
            End If

            ' %syncid% is replaced further down with the caller's column name. If pType matches
            ' none of the three types, the token is left in place, the query fails, and the error
            ' is logged; the method then returns Nothing.
            lstrSQL = " SELECT SDI.%syncid% AS SyncID, SDI.item_type AS ItemType," & _
          "SDI.delete_date AS DeleteDate, SDI.delete_time AS DeleteTime, " & _
          "SDI.PATH AS ItemPath " & _
          "FROM [sync_deleted_items] SDI WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Trim.Replace("'", "''") & "' "

            If lbolIsEntourage Then
                lstrSQL = lstrSQL & "AND [sync_id_entourage] IS NOT NULL "
            Else
                lstrSQL = lstrSQL & "AND [sync_id_apple] IS NOT NULL "
            End If

            If pType = "Events" Then
                lstrSQL = lstrSQL & " AND SDI.item_type = 'Event' "
            ElseIf pType = "Contacts" Then
                lstrSQL = lstrSQL & " AND SDI.item_type = 'Contact' "
            ElseIf pType = "Emails" Then
                lstrSQL = lstrSQL & " AND SDI.item_type = 'Email' "
                ' Email rows must also carry a path, because their stored path is kept below.
                lstrSQL = lstrSQL & "AND NOT SDI.PATH IS NULL "
            End If

            lstrSQL = lstrSQL & ";"

            If pType = "Events" Then
                lstrSQL = lstrSQL.Replace("%syncid%", pEventSyncID)
            ElseIf pType = "Contacts" Then
                lstrSQL = lstrSQL.Replace("%syncid%", pContactSyncID)
            ElseIf pType = "Emails" Then
                lstrSQL = lstrSQL.Replace("%syncid%", pEmailSyncID)
            End If

            ldtDeletedItems = TypeHelper.gf_GetDataTable(lstrSQL)
            ' Column 1 is ItemType and column 4 is ItemPath, by their order in the SELECT. Every
            ' non-Email row has its path overwritten with gs_ProductMode, while Email rows keep
            ' the path stored in the table.
            If Not ldtDeletedItems Is Nothing AndAlso ldtDeletedItems.Rows.Count > 0 Then
                For llngX = 0 To ldtDeletedItems.Rows.Count - 1
                    ' Appending "" turns a DBNull item type into "" so the comparison does not
                    ' throw.
                    If Not ldtDeletedItems(llngX)(1) & "" = "Email" Then
                        ldtDeletedItems(llngX)(4) = mdlGlobalDeclarations.gs_ProductMode
                    End If
                Next
            End If

            Return fp_MakeMERFileString(ldtDeletedItems)

        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_PrepDeletedItemsMERFileString", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Deletes the session user's sync_deleted_items rows of the given type. Returns True, or
    ''' Nothing after logging an error.
    ''' </summary>
    Private Function fp_Delete_DeletedItems(ByRef pType As String, ByRef pContextSyncApp As String)
        Dim lstrSQL As String
        Dim lbolIsEntourage As Boolean

        Try

            '*** Determine Source App for human contacts
            If pContextSyncApp.ToUpper = "ENTOURAGE" Then
                lbolIsEntourage = True
            End If

            ' lstrSQL starts as Nothing, and & treats Nothing as "", so the statement begins
            ' cleanly.
            lstrSQL = lstrSQL & "DELETE FROM sync_deleted_items  WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Trim.Replace("'", "''") & "' "

            If pType = "Events" Then
                lstrSQL = lstrSQL & " AND item_type = 'Event' "
            ElseIf pType = "Contacts" Then
                lstrSQL = lstrSQL & " AND item_type = 'Contact' "
            ElseIf pType = "Emails" Then
                lstrSQL = lstrSQL & " AND item_type = 'Email' "
            End If

            If lbolIsEntourage Then
                ' Rows with no sync id for any app are removed by either app's call. For example,
                ' an Entourage call removes rows that have an Entourage id and rows that have none
                ' of the three ids, but keeps rows that have only an Apple id.
                lstrSQL = lstrSQL & "AND ([sync_id_entourage] IS NOT NULL OR ([sync_id_entourage] IS NULL AND [sync_id_apple] IS NULL AND [sync_id_outlook] IS NULL)) "
            Else
                lstrSQL = lstrSQL & "AND ([sync_id_apple] IS NOT NULL OR ([sync_id_entourage] IS NULL AND [sync_id_apple] IS NULL AND [sync_id_outlook] IS NULL)) "
            End If

            lstrSQL = lstrSQL & ";"

            TypeHelper.gf_GetDataTable(lstrSQL)
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lstrSQL)
            Return True
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_Delete_DeletedItems", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Builds the MER text: a header line of comma-separated column names, then each row as
    ''' comma-separated values in double quotes, with records joined by "|^|". For columns A,B and
    ''' one row (1, DBNull) this gives A,B|^|"1","". A Nothing table gives "".
    ''' </summary>
    Private Function fp_MakeMERFileString(ByRef pdt As DataTable)
        Dim lstrHeaderBuild As String

        Try
            lstrHeaderBuild = ""

            If pdt Is Nothing = False Then
                For Each dc As DataColumn In pdt.Columns
                    lstrHeaderBuild = lstrHeaderBuild & dc.ColumnName & ","
                Next

                ' Drops the trailing comma left by the loop: "A,B," becomes "A,B".
                lstrHeaderBuild = lstrHeaderBuild.Remove(lstrHeaderBuild.LastIndexOf(","))

                If pdt.Rows.Count > 0 Then
                    lstrHeaderBuild = lstrHeaderBuild & "|^|"
                    For llngX As Integer = 0 To pdt.Rows.Count - 1
                        For Each dc As DataColumn In pdt.Columns
                            lstrHeaderBuild = lstrHeaderBuild & """" & If(pdt.Rows(llngX)(dc.ColumnName) Is DBNull.Value, "", pdt.Rows(llngX)(dc.ColumnName).ToString) & ""","
                        Next
                        lstrHeaderBuild = lstrHeaderBuild.Remove(lstrHeaderBuild.LastIndexOf(","))
                        lstrHeaderBuild = lstrHeaderBuild & "|^|"
                    Next
                    ' Removes the "|^|" added after the last row, so the text never ends with a
                    ' separator.
                    lstrHeaderBuild = lstrHeaderBuild.Remove(lstrHeaderBuild.LastIndexOf("|^|"))
                End If
            End If

            Return lstrHeaderBuild
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_MakeMERFileString", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Reverses the MER format into an ArrayList with the header at index 0 and each record line
    ''' after it, left unparsed. A string holding only a header, or nothing at all, returns Nothing.
    ''' </summary>
    Private Function fp_ReadMERFile(ByRef pFile As String) As ArrayList
        Try
            Dim lstrRow() As String
            Dim llngX As Integer
            Dim lstrLine As String
            Dim lalMERFileContents As ArrayList

            ' pFile is ByRef, so the caller's string changes as well. A single Replace pass can
            ' leave some doubled separators, but RemoveEmptyEntries discards the empty pieces they
            ' produce. For example, "H|^||^|R1" becomes "H|^|R1" and splits into "H" and "R1".
            pFile = pFile.Replace("|^||^|", "|^|")
            lstrRow = pFile.Split(New String() {"|^|"}, StringSplitOptions.RemoveEmptyEntries)

            ' Two or more pieces are needed, meaning a header plus at least one record.
            If lstrRow.Length > 1 Then
                lalMERFileContents = New ArrayList

                lalMERFileContents.Add(lstrRow(0))

                For llngX = 1 To lstrRow.Length - 1
                    lstrLine = lstrRow(llngX)
                    lalMERFileContents.Add(lstrLine)
                Next

                Return lalMERFileContents
            End If
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_ReadMERFile", "", "", "")
        End Try
    End Function

#End Region

End Class

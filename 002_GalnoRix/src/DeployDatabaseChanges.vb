' Brings the database schema and seed data up to the running assembly's build number.
' ApplySchemaPatches reads the build part of the executing file's version and compares it with
' ol_client.minor_version. It then runs, in ascending order, each patch block whose threshold is
' above the stored value, and calls fp_UpdateAppVersion after each block so the stored value
' advances one block at a time. Report patches refill the report table from a local Access file
' through LoadMasterDBSettings and then rebuild report security rows. The remaining private
' helpers repair invoice line-item hierarchies by walking project_phase parent_id chains, or
' create indexes; ApplySchemaPatches does not call them. Every database call goes through the
' session's "cnGlobal" connection, except LoadMasterDBSettings, which opens its own connections,
' so all of this needs a live HttpContext with that session value.
Imports System.Web

Public Class DeployDatabaseChanges
    ''' <summary>
    ''' Shared fields hold the last version read by ApplySchemaPatches and are overwritten on every
    ''' call; only li_newBuild feeds a decision.
    ''' </summary>
    Private Shared ls_CurrentAppVersion As String = String.Empty
    Private Shared li_newMajor As Integer = 0
    Private Shared li_newMinor As Integer = 0
    Private Shared li_newBuild As Integer = 0
    Private Shared li_newRevision As Integer = 0
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Compare the current database version against the exe file build number.
    ''' If they differ, apply every schema patch newer than the database version.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' -------------------------------------------------------------------------------------------
    Public Shared Function ApplySchemaPatches() As Boolean
        ' The Return False at the top and the Catch both return False, so a False result does not
        ' by itself show whether patches ran.
        Dim ls_SQL As String

        ' Test for new Build number from Application level
        ls_CurrentAppVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        li_newMajor = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart()
        li_newMinor = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart()
        li_newBuild = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart()
        li_newRevision = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FilePrivatePart()
        ls_SQL = String.Empty

        Try
            'Get Current Build
            Dim li_currentBuild As Integer = CInt(mdlData.gf_ExecuteQueryScalar("SELECT minor_version FROM ol_client;", HttpContext.Current.Session("cnGlobal"), "Integer"))
            ' Only exact equality skips the work. With a stored 59 and an exe build of 62, the
            ' values differ but no block's threshold is above 59, so nothing runs and the same
            ' comparison repeats on every call.
            If li_currentBuild = li_newBuild Then
                Return False
            Else
                ' Each block is gated only by the stored value. Starting from 25, the 31, 34, 45
                ' and 59 blocks run in that order; thresholds above the exe build still run.
                If li_currentBuild < 10 Then
                    ls_SQL = "ALTER TABLE project_phase ADD start_date DATETIME NULL"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ls_SQL = "ALTER TABLE project_phase ADD end_date DATETIME NULL"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ' The threshold is written right after its block finishes. If a later block
                    ' throws, the stored value points at the last finished block and the next call
                    ' starts from the failed one. No transaction wraps a block here.
                    fp_UpdateAppVersion(10)
                End If
                If li_currentBuild < 25 Then
                    ls_SQL = "ALTER TABLE report ADD mreports_param12 nvarchar(100) null"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    fp_UpdateAppVersion(25)
                End If
                If li_currentBuild < 31 Then
                    ' Removes system reports unless IsCustom is 1 or 3; a NULL IsCustom counts as
                    ' 0 and is deleted. The Access copy then refills the report table.
                    ls_SQL = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    LoadMasterDBSettings("report")
                    ' Clears user security rows whose report disappeared in the reload, and also
                    ' every row for the fixed report id, so those rows are recreated below.
                    ls_SQL = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id = '00000122-0000-0000-0000-000000000000'; "
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ' User security rows with no ol_client_id are dropped, whatever report they
                    ' point at.
                    ls_SQL = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; "
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ' Same cleanup for group security, including the fixed report id, so the count
                    ' below starts from the state after this delete.
                    ls_SQL = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id = '00000122-0000-0000-0000-000000000000'; "
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)


                    ls_SQL = "SELECT COUNT(*) FROM security_group_report WHERE report_id = '00000122-0000-0000-0000-000000000000';"
                    ' A zero count means the group rows for the fixed report id must be recreated.
                    Dim li_count As Integer = CInt(mdlData.gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal")))

                    ' Holds the fixed report's row only if the reload brought it into the report
                    ' table. If it is empty, the inner loops below run zero times and nothing is
                    ' inserted.
                    Dim dt As DataRowCollection = mdlData.gf_GetDataRows("SELECT report_id FROM report where report_id = '00000122-0000-0000-0000-000000000000' ORDER BY report_id ;")
                    Dim ls_reportid = String.Empty

                    If li_count = 0 Then
                        Dim ds As DataRowCollection = mdlData.gf_GetDataRows("SELECT security_group_id FROM security_group;")

                        ' Inserts one row per security group per row in dt. For example, 3 groups
                        ' and 1 report row give 3 inserts.
                        For tableCount As Integer = 0 To ds.Count - 1

                            For rowCount As Integer = 0 To dt.Count - 1
                                If Not dt Is Nothing Then
                                    If dt.Count > 0 Then
                                        ' A NULL or empty report_id falls back to the all-zero
                                        ' GUID string.
                                        If dt.Item(rowCount)("report_id") IsNot DBNull.Value AndAlso dt.Item(rowCount)("report_id").ToString <> "" Then
                                            ls_reportid = dt.Item(rowCount)("report_id").ToString
                                        Else
                                            ls_reportid = Guid.Empty.ToString()
                                        End If
                                    End If
                                End If

                                ' Each row gets a fresh GUID key, is_allowed 1 and ol_client_id 1.
                                ls_SQL = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) "
                                ls_SQL &= " VALUES ('" & Guid.NewGuid().ToString() & "',"
                                ls_SQL &= "'" & ls_reportid & "',"
                                ls_SQL &= "'" & ds.Item(tableCount)("security_group_id").ToString & "',"
                                ls_SQL &= "1,"
                                ls_SQL &= "1);"

                                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                            Next

                        Next


                    End If

                    ' Repeats the recreate step for per-user rows, which the earlier delete also
                    ' cleared for this report id.
                    ls_SQL = "SELECT COUNT(*) FROM user_security_report WHERE report_id = '00000122-0000-0000-0000-000000000000';"
                    li_count = CInt(mdlData.gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal")))

                    If li_count = 0 Then
                        Dim ls_userid As String = String.Empty
                        Dim UTdt As DataRowCollection = mdlData.gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;")

                        ' One row per user per report row. A user with a NULL or empty user_id is
                        ' replaced by the session's "gs_user_id".
                        For rowCount As Integer = 0 To UTdt.Count - 1
                            If UTdt.Item(rowCount)("user_id") IsNot DBNull.Value AndAlso UTdt.Item(rowCount)("user_id").ToString <> "" Then
                                ls_userid = UTdt(rowCount)("user_id").ToString
                            Else
                                ls_userid = HttpContext.Current.Session("gs_user_id").ToString
                            End If

                            For rowCount1 As Integer = 0 To dt.Count - 1
                                If Not dt Is Nothing Then
                                    If dt.Count > 0 Then
                                        If dt.Item(rowCount1)("report_id") IsNot DBNull.Value AndAlso dt.Item(rowCount1)("report_id").ToString <> "" Then
                                            ls_reportid = dt.Item(rowCount1)("report_id").ToString
                                        Else
                                            ls_reportid = Guid.Empty.ToString()
                                        End If
                                    End If
                                End If

                                ' Per-user rows are written with is_allowed 1, ol_client_id 1 and
                                ' is_custom NULL.
                                ls_SQL = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) "
                                ls_SQL &= " VALUES ('" & Guid.NewGuid().ToString() & "',"
                                ls_SQL &= "'" & ls_reportid & "',"
                                ls_SQL &= "'" & ls_userid & "',"
                                ls_SQL &= "1,"
                                ls_SQL &= "1,"
                                ls_SQL &= "NULL);"

                                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                            Next

                        Next

                    End If

                    fp_UpdateAppVersion(31)
                End If
                If li_currentBuild < 34 Then
                    ls_SQL = "ALTER TABLE transaction_table ADD reference_no nvarchar(20) null"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    fp_UpdateAppVersion(34)
                End If
                If li_currentBuild < 45 Then
                    ' Adds four nullable VARCHAR(500) path columns to ol_client, one statement
                    ' each.
                    ls_SQL = "ALTER TABLE ol_client ADD report_header_Path VARCHAR(500) NULL;"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ls_SQL = "ALTER TABLE ol_client ADD report_footer_Path VARCHAR(500) NULL;"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ls_SQL = "ALTER TABLE ol_client ADD invoice_header_Path VARCHAR(500) NULL;"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    ls_SQL = "ALTER TABLE ol_client ADD invoice_footer_Path VARCHAR(500) NULL;"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    fp_UpdateAppVersion(45)
                End If
                If li_currentBuild < 59 Then
                    ' Repeats the report refresh from the 31 block without rebuilding security
                    ' rows.
                    ls_SQL = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                    LoadMasterDBSettings("report")
                    fp_UpdateAppVersion(59)
                End If
            End If
        Catch ex As Exception
            ' Any exception from a query or from LoadMasterDBSettings ends the run here, leaving
            ' minor_version at the last finished block.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Selects invoice line items flagged to show on the invoice whose project phase has a parent.
    ''' </summary>
    Private Shared Function fp_MarkBillFlagForParents() As Object
        Dim qry As String
        Dim dt As New DataTable
        qry = "select invoice_lineitem_id, phase_name, il.flag_show_on_invoice, invoice_id, parent_id from invoice_lineitems IL INNER JOIN project_phase PP ON IL.project_phase_id = PP.project_phase_id WHERE parent_id IS NOT NULL  AND il.flag_show_on_invoice = 1"
        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), qry)
    End Function

    Private Shared Function fp_CheckMissingParents() As Object
        Dim ls_SQL As String
        Dim dt As New DataTable
        ' Takes every line item on invoices whose is_legacy_invoice is NULL and whose phase has a
        ' parent. IL.* supplies invoice_id and project_id for each row.
        ls_SQL = "Select parent_id, IL.* from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id IN(select INVOICE_ID from invoice IL where is_legacy_invoice IS NULL) AND parent_id IS NOT NULL"
        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)

        ' Several children can share a parent. fp_InsertMissingParent counts first, so later
        ' visits to the same parent and invoice find the row already there.
        For Each row As DataRow In dt.Rows
            'Missing parent invoice line Items
            fp_InsertMissingParent(row("parent_id").ToString(), row("invoice_id").ToString(), row("project_id").ToString())
        Next
    End Function

    ''' <summary>
    ''' Recursively creates a line item for a parent phase on an invoice when it has none, then
    ''' climbs to that phase's own parent.
    ''' </summary>
    Private Shared Function fp_InsertMissingParent(pPhaseId As String, pInvId As String, pProject_id As String) As Object
        Dim dt As New DataTable
        Dim qry As String
        Dim Result As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand

        qry = "SELECT count(invoice_lineitem_id) FROM invoice_lineitems WHERE project_phase_id = '" & pPhaseId & "' AND invoice_id = '" & pInvId & "'"
        ' The scalar is compared with the string "0" through VB's late-bound conversion; any
        ' nonzero count stops the climb at this level.
        Dim count = mdlData.gf_ExecuteQueryScalar(qry, HttpContext.Current.Session("cnGlobal"))

        If count = "0" Then
            ' Sums are NULL-safe. The percentages are averages weighted by clc_budget_fees_fixed.
            ' Budgets of 100 at 50 and 300 at 10 give (5000+3000)/400 = 20. A zero total budget
            ' yields 0 instead of dividing.
            qry = "Select ISNULL(SUM(ISNULL(amount, 0)), 0) AS amount, ISNULL(SUM(ISNULL(IL.clc_budget_fees_fixed,0)), 0) AS clc_budget_fees_fixed, ISNULL(SUM(ISNULL(IL.invoice_bill_fees,0)), 0) AS invoice_bill_fees, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_remaining,0)), 0) AS clc_invoiced_fees_remaining, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)), 0) AS clc_invoiced_fees_fixed," & _
                      "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.invoice_bill_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS invoice_bill_percent, " & _
                      "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_budget_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_budget_percent, " & _
                      "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_actual_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_actual_percent, " & _
                      "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_invoiced_percent from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id = '" & pInvId & "' AND parent_id = '" & pInvId & "'"


            cmd.CommandText = qry
            cmd.Connection = HttpContext.Current.Session("cnGlobal")

            ' The command runs on the session connection and returns a reader over the aggregate
            ' row.
            Result = cmd.ExecuteReader()

            ' An aggregate query without GROUP BY returns one row even when nothing matches, so
            ' this is true whenever the query succeeds; the sums are then zeros.
            If Result.HasRows Then
                Result.Read()
                ' The new row gets a fresh GUID, ol_client_id 1, and node_expanded_for_billing and
                ' flag_show_on_invoice both set to 1. Other values are the aggregate columns
                ' concatenated as text.
                qry = "INSERT INTO invoice_lineitems(invoice_lineitem_id, project_id, invoice_id, ol_client_id, project_phase_id, amount, clc_budget_percent, clc_budget_fees_fixed, clc_actual_percent, clc_invoiced_percent, clc_invoiced_fees_fixed, invoice_bill_percent, invoice_bill_fees, clc_invoiced_fees_remaining, node_expanded_for_billing, flag_show_on_invoice) VALUES (" _
                & "" & "'" & System.Guid.NewGuid.ToString & "', '" & pProject_id & "', '" & pInvId & "', 1, '" & pPhaseId & "', " & Result.Item("amount") & "," & Result.Item("clc_budget_percent") & ", " & Result.Item("clc_budget_fees_fixed") & ", " & Result.Item("clc_actual_percent") & ", " & "" & "," & Result.Item("clc_invoiced_percent") & "," & Result.Item("clc_invoiced_fees_fixed") & ", " & Result.Item("invoice_bill_percent") & ", " & Result.Item("invoice_bill_fees") & ", " & "" & Result.Item("clc_invoiced_fees_remaining") & ", 1, 1)"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), qry)

                'Check if there are any parents
                Result.Close()

                ' Reuses the same command object after the reader is closed. A top-level phase has
                ' a NULL parent_id, which becomes "" and ends the recursion.
                qry = "Select parent_id from project_phase PP WHERE project_phase_id = '" & pPhaseId & "'"
                cmd.CommandText = qry
                qry = cmd.ExecuteScalar.ToString
                If qry <> "" Then
                    fp_InsertMissingParent(qry, pInvId, pProject_id)
                End If
            End If


        End If

    End Function

    ''' <summary>
    ''' Reconciles amounts at three depths below phaseid, deepest first: great-grandchildren, then
    ''' grandchildren, then children. Each query collapses one whole level into a single row holding
    ''' the summed amount and MAX of each id column.
    ''' </summary>
    Private Shared Function fp_CorrectAmount(phaseid As String) As Boolean
        Dim sql As String

        ' The LEFT JOIN keeps phases with no line items; their NULL amounts drop out of SUM, and
        ' ISNULL turns an all-NULL sum into 0.
        sql = "Select ISNULL(SUM(amount),0)  as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, " & _
        " max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id " & _
        " from project_phase pp " & _
        " left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id " & _
        " where pp.project_phase_id in(" & _
        " SELECT project_phase_id from project_phase WHERE " & _
        "parent_id IN ( SELECT project_phase_id from project_phase WHERE " & _
        "parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "') ))  ;"
        Dim dt As DataTable = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)
        ' The aggregate always yields one row. When the level is empty, its parent_id is NULL, and
        ' fp_InsertData ignores such a row.
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                fp_InsertData(dt.Rows(0))
            End If
        End If

        sql = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id," & _
        " max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id " & _
        " from project_phase pp " & _
        " left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id " & _
        " where pp.project_phase_id in( " & _
        " SELECT project_phase_id from project_phase WHERE " & _
        "parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')) ;"
        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                fp_InsertData(dt.Rows(0))
            End If
        End If

        ' At this depth every phase's parent_id equals phaseid, so the comparison in fp_InsertData
        ' is against phaseid's own line items.
        sql = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, " & _
        " max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id " & _
        " from project_phase pp " & _
        " left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id " & _
        " where pp.project_phase_id in( " & _
        " SELECT project_phase_id from project_phase WHERE " & _
        "parent_id ='" & phaseid & "')  ;"

        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                fp_InsertData(dt.Rows(0))
            End If
        End If

    End Function

    Private Shared Sub fp_InsertData(pRow As DataRow)
        ' Concatenating with "" turns DBNull into an empty string, so rows without a parent are
        ' skipped.
        If pRow("parent_id") & "" <> "" Then
            Dim sql As String
            Dim dt As DataTable
            ' Totals the line items already recorded against the parent phase. project_phase_id
            ' comes back NULL when the parent has none.
            sql = "SELECT ISNULL(SUM(amount),0) amount, " & _
                            "max(convert(varchar(100),project_phase_id)) AS project_phase_id, " & _
                            "max(convert(varchar(100),project_id)) AS  project_id, " & _
                            "max(convert(varchar(100),invoice_id)) AS invoice_id " & _
                            "FROM invoice_lineitems " & _
                            "WHERE project_phase_id = '" & pRow("parent_id") & "';"
            dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Children 500 against parent 300 add a 200 row on the parent; children 300
                    ' against parent 500 add 200 on the child-level phase; equal totals add
                    ' nothing. The comparison uses late-bound objects.
                    If pRow("amount") > dt.Rows(0)("amount") Then
                        If dt.Rows(0)("project_phase_id") & "" = "" Then
                            ' The parent has no line items yet, so the missing-parent path keys
                            ' the new row on pRow's parent_id.
                            fp_Insert_InvLineItem(pRow, Math.Abs(dt.Rows(0)("amount") - pRow("amount")), True)
                        Else

                            ' dt.Rows(0) carries the parent's project_phase_id and project_id, so
                            ' the row is added at the parent level.
                            fp_Insert_InvLineItem(dt.Rows(0), Math.Abs(pRow("amount") - dt.Rows(0)("amount")))
                        End If

                    ElseIf pRow("amount") < dt.Rows(0)("amount") Then
                        fp_Insert_InvLineItem(pRow, Math.Abs(dt.Rows(0)("amount") - pRow("amount")))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a difference row with ol_client_id 2 and flag_show_on_invoice 0, and puts pDiff into
    ''' both amount and clc_invoiced_fees_fixed. invoice_id is not set.
    ''' </summary>
    Private Shared Sub fp_Insert_InvLineItem(pRow As DataRow, pDiff As Decimal, Optional isMissingParent As Boolean = False)
        Dim sql As String = ""

        ' pRow here is a child-level row, so the parent is reached through its parent_id column;
        ' Exit Sub keeps the second insert from also running.
        If isMissingParent Then
            sql = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)" & _
                 "VALUES('" & System.Guid.NewGuid.ToString & "','" & pRow("project_id").ToString & "',2,'" & pRow("parent_id").ToString & "','" & pDiff & "','" & pDiff & "', 0);"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            Exit Sub
        End If

        ' pRow's project_phase_id is the phase that receives the difference row.
        sql = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)" & _
             "VALUES('" & System.Guid.NewGuid.ToString & "','" & pRow("project_id").ToString & "',2,'" & pRow("project_phase_id").ToString & "','" & pDiff & "','" & pDiff & "', 0);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

    End Sub

    ''' <summary>
    ''' Builds colon-joined display names down the phase tree, for example parent "Design" with
    ''' child "Draft" giving "Design:Draft".
    ''' </summary>
    Private Shared Function fp_UpdateChildren(pParentId As String) As Object
        Dim sql As String
        Dim dt As New DataTable
        Try
            ' The children still lacking a display name are read before the update, because
            ' afterwards the filter would match none of them. Only these children are recursed
            ' into.
            sql = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id ='" & pParentId & "'"
            dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)

            ' Every direct child is renamed, including those that already had a name. If the
            ' parent's display name is NULL, SQL Server's default concatenation makes the child's
            ' NULL too.
            sql = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name " & _
                    "FROM project_phase PP1 INNER JOIN project_phase PP2 ON pp1.parent_id=pp2.project_phase_id " & _
                    "WHERE pp1.parent_id ='" & pParentId & "'"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    fp_UpdateChildren(row("project_phase_id").ToString)
                Next
            End If


        Catch ex As Exception

        End Try
    End Function


    Private Shared Sub fp_CreateIndex()
        Dim msString As String = ""
        ' Each IF NOT EXISTS checks the index name in sysindexes, so running the method again
        ' creates nothing twice.
        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_Project_modifydate')"
        msString = msString & " CREATE INDEX pk_Project_modifydate " & _
                                "ON Project(modify_date);"

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_Project_modifydate')"
        msString = msString & " CREATE INDEX pk_Project_modifydate " & _
                                "ON Project(modify_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_Project_createdate')"
        msString = msString & " CREATE INDEX pk_Project_createdate " & _
                                "ON Project(create_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeexpense_createdate')"
        msString = msString & " CREATE INDEX pk_timeexpense_createdate " & _
                                "ON Project(create_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeExpense_starttime')"
        msString = msString & " CREATE INDEX pk_timeExpense_starttime " & _
                                "ON time_expense(start_time);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeExpense_endtime')"
        msString = msString & " CREATE INDEX pk_timeExpense_endtime " & _
                                "ON time_expense(end_time);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeExpense_approveddate')"
        msString = msString & " CREATE INDEX pk_timeExpense_approveddate " & _
                                "ON time_expense(approved_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeExpense_startdatetime')"
        msString = msString & " CREATE INDEX pk_timeExpense_startdatetime " & _
                                "ON time_expense(start_datetime);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeExpense_enddatetime')"
        msString = msString & " CREATE INDEX pk_timeExpense_enddatetime " & _
                                "ON time_expense(end_datetime);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
           "WHERE name = 'pk_timeExpense_slipdate')"
        msString = msString & " CREATE INDEX pk_timeExpense_slipdate " & _
                                "ON time_expense(slip_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

        msString = "IF NOT EXISTS (SELECT name FROM sysindexes " & _
          "WHERE name = 'pk_Invoice_invoice_date')"
        msString = msString & " CREATE INDEX pk_Invoice_invoice_date " & _
                                "ON Invoice(invoice_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msString)

    End Sub

    Private Shared Sub fp_UpdateAppVersion(pUpdateBuild As Integer)
        ' This function stores the given build number as the database version

        Dim lsSQL As String = String.Empty
        Dim lsId As String = String.Empty
        ' The id is read first so the update touches only the row whose id the scalar query
        ' returns.
        lsId = mdlData.gf_ExecuteQueryScalar("SELECT id FROM ol_client;", HttpContext.Current.Session("cnGlobal"))

        ' Build string and update the database
        lsSQL = "UPDATE ol_client "
        lsSQL &= "SET " & "minor_version" & " = " & pUpdateBuild & ""
        lsSQL &= " WHERE id = '" & lsId & "';"

        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

    End Sub

    ''' <summary>
    ''' Copies the rows of sTableName from the local Access file into the SQL Server table of the
    ''' same name. It uses a separate connection built from SQLNative, not the session connection.
    ''' </summary>
    Private Shared Sub LoadMasterDBSettings(ByRef sTableName As String, Optional whereClause As String = "")
        ' This loads the application admin settings from the MasterDB.cdb.
        ' These settings are the system tables and admin reports table.

        Dim ocnAccess As SqlClient.SqlConnection = Nothing
        Dim ocmdAccess As SqlClient.SqlCommand = Nothing
        Dim ocnTimeLock As OleDb.OleDbConnection = Nothing
        Dim ocmdBuilder As SqlClient.SqlCommandBuilder = Nothing
        Dim odsData As DataSet = Nothing
        Dim odadData As SqlClient.SqlDataAdapter = Nothing
        Dim msSQL As String

        Try
            ocnAccess = New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            ocmdAccess = New SqlClient.SqlCommand
            ocmdAccess.Connection = ocnAccess
            ' A session value "AOCommandTimeOut", when present, overrides the command timeout.
            If (HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing) Then
                ocmdAccess.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
            End If
            ocnAccess.Open()

            ' The path is resolved against the directory of the current request, so the Setting
            ' folder must sit beside the page that runs the patch.
            Dim csPath As String = HttpContext.Current.Server.MapPath(".") & "\Setting\MasterDB.cdb"
            Dim strCon As String = ""

            strCon = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & csPath & ""
            ocnTimeLock = New OleDb.OleDbConnection(strCon)
            ocnTimeLock.Open()

            msSQL = ""
            ' whereClause is appended as is and must begin with WHERE when given. An empty value
            ' copies the whole table.
            msSQL = "SELECT * FROM " & sTableName & " " & whereClause & ";"

            Dim odtTimeLock As DataTable = mdlData.gf_GetDataTableOLEDB(msSQL, ocnTimeLock)

            msSQL = ""

            ' select the table layout without any records
            msSQL = "SELECT * FROM " & sTableName & " WHERE 1=2;"

            ' Create a dataset
            odsData = New DataSet

            odadData = New SqlClient.SqlDataAdapter(msSQL, ocnAccess)

            ocmdBuilder = New SqlClient.SqlCommandBuilder(odadData)

            ' Populate the dataset
            odadData.Fill(odsData, sTableName)

            ' Import data into MSSQL
            For x As Integer = 0 To odtTimeLock.Rows.Count - 1

                Dim values As Object()
                values = odtTimeLock.Rows(x).ItemArray
                ' Values are matched by position, so the Access table's columns must match the SQL
                ' Server table's in order and type, and there can't be more of them.
                odsData.Tables(sTableName).Rows.Add(values)
                values = Nothing
            Next

            'Save the DataSet back to the Table
            Try
                ' The adapter inserts the added rows one at a time. Rows sent before a failing one
                ' stay inserted, and the failure is swallowed.
                odadData.Update(odsData, sTableName)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Errors from opening connections or reading the Access file reach ApplySchemaPatches,
            ' whose Catch returns False.
            Throw ex

        Finally
            ' Cleanup runs on success or failure, and each object is checked for Nothing because a
            ' failure can come before it was created.
            If Not (ocnTimeLock Is Nothing) Then
                ocnTimeLock.Close()
                ocnTimeLock.Dispose()
            End If
            If Not (ocmdAccess Is Nothing) Then
                ocmdAccess.Dispose()
            End If
            If Not ocmdBuilder Is Nothing Then
                ocmdBuilder.Dispose()
            End If
            If Not odsData Is Nothing Then
                odsData.Dispose()
            End If
            If Not odadData Is Nothing Then
                odadData.Dispose()
            End If
            If Not ocnAccess Is Nothing Then
                ocnAccess.Close()
                ocnAccess.Dispose()
            End If
        End Try
    End Sub
End Class

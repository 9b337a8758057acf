' Brings one client database up to the build number of the running assembly by running numbered
' patch blocks in ascending order. ApplySchemaPatches reads the stored minor_version from
' ol_client and compares it with the assembly's file build part. It then runs each block whose
' threshold is above the stored value, and records that threshold through fp_UpdateAppVersion once
' the block finishes. Nearly all database work goes through the SqlConnection kept in session key
' "cnGlobal". LoadMasterDBSettings opens its own SQL Server and OLE DB connections to copy master
' rows from a local file, and the invoice, phase-name and index helpers reuse the session
' connection.
Option Explicit On
Imports System.Web


Public Class DeployDatabaseChanges
    ''' <summary>
    ''' Version parts of the executing assembly's file, overwritten at the start of every
    ''' ApplySchemaPatches call. Because they are Shared, all sessions in the process see the same
    ''' values, and li_newBuild is the one compared with the stored version.
    ''' </summary>
    Private Shared ls_CurrentAppVersion As String = String.Empty
    Private Shared li_newMajor As Integer = 0
    Private Shared li_newMinor As Integer = 0
    Private Shared li_newBuild As Integer = 0
    Private Shared li_newRevision As Integer = 0

    ''' <summary>
    ''' Returns False when the stored version already equals the build, or when any step throws, and
    ''' True after the block chain completes, even if no block ran (for example, stored 60 against
    ''' build 56 outside HOST mode). For example, stored 24 against build 56 runs blocks 25, 26, 35,
    ''' 36, 48, 49, 55 and 56 in that order and leaves 56 stored.
    ''' </summary>
    Public Shared Function ApplySchemaPatches() As Boolean
        ls_CurrentAppVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        li_newMajor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart
        li_newMinor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart
        ' FileBuildPart is the third dotted field of the file version. That field, not the full
        ' version string, is what gets compared with ol_client.minor_version.
        li_newBuild = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart
        li_newRevision = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FilePrivatePart

        Dim ls_sql As String = String.Empty
        Dim ll_CurrentMinorVer As Integer = 0

        Try


            ' The raw database value goes into session key "minor_version" before the HOST
            ' adjustment below, so the session keeps the stored number even when the local copy is
            ' overridden.
            ll_CurrentMinorVer = mdlData.gf_ExecuteQueryScalar("SELECT minor_version FROM ol_client;", HttpContext.Current.Session("cnGlobal"), "Integer")
            HttpContext.Current.Session("minor_version") = ll_CurrentMinorVer
            ' Without a "Mode" session value no override applies and the stored number is used as
            ' read.
            If (Not HttpContext.Current.Session("Mode") Is Nothing) Then
                ' In HOST mode, a stored version above 48 with a build of 48 is treated as
                ' current, so no block below runs.
                If HttpContext.Current.Session("Mode") = "HOST" AndAlso ll_CurrentMinorVer > 48 And li_newBuild = 48 Then
                    ll_CurrentMinorVer = li_newBuild
                End If
            End If
            ' Worked case: stored 48 with build 48 returns False at once. In HOST mode, stored 52
            ' with build 48 is first set to 48 and also returns False, so nothing is patched.
            If ll_CurrentMinorVer = li_newBuild Then
                Return False
            End If

            ' Each block is guarded by "stored < N" and ends by writing N. The version is written
            ' only after all of a block's statements, so a block that throws midway is attempted
            ' in full again on the next call, while earlier completed blocks are skipped. New
            ' blocks must keep ascending N and end with fp_UpdateAppVersion(N).
            If ll_CurrentMinorVer < 11 Then
                ' Cleanup report.notes which should have never been added to the drawing table.
                ls_sql = "ALTER TABLE drawing DROP COLUMN notes;"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                fp_UpdateAppVersion(11)
            End If

            If ll_CurrentMinorVer < 13 Then
                ' add two new columns to project_bill
                ls_sql = "ALTER TABLE project_bill ADD flag_show_additional INT"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "ALTER TABLE project_bill ADD flag_show_basic INT;"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                fp_UpdateAppVersion(13)
            End If

            If ll_CurrentMinorVer < 14 Then

                ' Delete faulty Reports
                ls_sql = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                ' LoadMasterDBSettings adds the master rows as new rows, so the matching system
                ' reports are removed first. Rows with IsCustom 1 or 3 are kept; a NULL IsCustom
                ' counts as 0 and is deleted.
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                ' Update base tables
                LoadMasterDBSettings("report")

                ' Create Firm Monthly Invoice & WIP reports
                ExecuteReportSQLAfterUpdate()
                'Remove report
                ls_sql = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id = '00000124-0000-0000-0000-000000000000'; "
                ' Clears user report permissions that point at reports no longer present after the
                ' reload, plus every row for the fixed report id, so the loops below rebuild that
                ' id's rows from scratch.
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; "
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ' The same clean-up applied to group-level report permissions.
                ls_sql = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id = '00000124-0000-0000-0000-000000000000'; "
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                'AddSecurityGroupForNewReports
                ls_sql = "SELECT COUNT(*) FROM security_group_report WHERE report_id = '00000124-0000-0000-0000-000000000000';"
                ' The delete above removed this id's group rows, so the count is expected to be
                ' zero and the group inserts run; a non-zero count skips them so no duplicate rows
                ' are added.
                Dim li_Count As Integer = mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
                ' Holds the rows for the single fixed report id. This result is reused by the user
                ' loop below, so it must be read before both loops.
                Dim idt_report As System.Data.DataRowCollection = mdlData.gf_GetDataRows("SELECT report_id FROM report where report_id = '00000124-0000-0000-0000-000000000000' ORDER BY report_id ;")
                Dim ls_RptID As String = String.Empty
                If li_Count = 0 Then
                    Dim idt_sg As System.Data.DataRowCollection = mdlData.gf_GetDataRows("SELECT * FROM security_group;")
                    For i As Integer = 0 To idt_sg.Count - 1
                        ' When idt_report is Nothing the upper bound is 0 - 1 = -1, so the inner
                        ' loop runs zero times and no row is inserted for that group; an empty
                        ' result behaves the same way.
                        For j As Integer = 0 To If(idt_report Is Nothing, 0, idt_report.Count) - 1
                            If Not idt_report Is Nothing AndAlso idt_report.Count > 0 Then
                                If Not idt_report(j)("report_id") Is DBNull.Value AndAlso idt_report(j)("report_id").ToString() <> "" Then
                                    ls_RptID = idt_report(j)("report_id").ToString()
                                Else
                                    ' A NULL or empty report_id falls back to the all-zero Guid
                                    ' text instead of an empty string, so the insert still has a
                                    ' well-formed value.
                                    ls_RptID = System.Guid.Empty.ToString()
                                End If
                            End If
                            ls_sql = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) "
                            ls_sql = ls_sql & " VALUES ('" & System.Guid.NewGuid().ToString() & "',"
                            ls_sql = ls_sql & "'" & ls_RptID & "',"
                            ls_sql = ls_sql & "'" & idt_sg(i)("security_group_id").ToString() & "',"
                            ' Only the two listed group ids get is_allowed 0 for the report; every
                            ' other group gets 1, and ol_client_id is always written as 1.
                            ' Example: 3 groups and 1 report row give 3 inserts, one per group.
                            If idt_sg(i)("security_group_id").ToString() = "00000002-0000-0000-0000-000000000000" OrElse idt_sg(i)("security_group_id").ToString() = "00000003-0000-0000-0000-000000000000" Then
                                ls_sql += "0,"
                            Else
                                ls_sql += "1,"
                            End If
                            ls_sql += "1);"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                        Next
                    Next
                End If

                'AddUserSecurityGroupForNewReports
                ls_sql = "SELECT COUNT(*) FROM user_security_report WHERE report_id = '00000124-0000-0000-0000-000000000000';"
                Dim li_User_Count As Integer = mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
                ' As with the group rows, inserts happen only when the fixed id has no user
                ' permission rows left after the delete.
                If li_User_Count = 0 Then
                    Dim ls_UserGuid As String = String.Empty
                    Dim idt_User As System.Data.DataRowCollection = mdlData.gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;")
                    For i As Integer = 0 To idt_User.Count - 1
                        If Not idt_User(i)("user_id") Is DBNull.Value AndAlso idt_User(i)("user_id").ToString() <> "" Then
                            ls_UserGuid = idt_User(i)("user_id").ToString()
                        Else
                            ' A user row with a NULL or empty user_id is recorded under the
                            ' logged-in session user from "gs_user_id" instead.
                            ls_UserGuid = HttpContext.Current.Session("gs_user_id").ToString()
                        End If

                        ' Each user and report pair gets two rows: an allowed user_security_report
                        ' row with ol_client_id 1 and NULL is_custom, and a report_filters row
                        ' whose output is 'PDF'. Example: 5 users and 1 report row give 10
                        ' inserts.
                        For j As Integer = 0 To If(idt_report Is Nothing, 0, idt_report.Count) - 1
                            If Not idt_report Is Nothing AndAlso idt_report.Count > 0 Then
                                If Not idt_report(j)("report_id") Is DBNull.Value AndAlso idt_report(j)("report_id").ToString() <> "" Then
                                    ls_RptID = idt_report(j)("report_id").ToString()
                                Else
                                    ls_RptID = System.Guid.Empty.ToString()
                                End If
                            End If
                            ls_sql = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) "
                            ls_sql = ls_sql & " VALUES ('" & System.Guid.NewGuid().ToString() & "',"
                            ls_sql = ls_sql & "'" & ls_RptID & "',"
                            ls_sql = ls_sql & "'" & ls_UserGuid & "',"
                            ls_sql += "1,"
                            ls_sql += "1,"
                            ls_sql += "NULL);"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                            ls_sql = "INSERT INTO report_filters (report_filters_id, report_id, user_id, report_output) "
                            ls_sql = ls_sql & " VALUES ('" & System.Guid.NewGuid().ToString() & "',"
                            ls_sql = ls_sql & "'" & ls_RptID & "',"
                            ls_sql = ls_sql & "'" & ls_UserGuid & "',"
                            ls_sql += "'PDF');"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                        Next
                    Next

                End If

                fp_UpdateAppVersion(14)
            End If

            ' Add New columns for invoicing. Task, Phase nodes.
            If ll_CurrentMinorVer < 15 Then
                ' SQL Server allows several columns in one ALTER TABLE ADD, so each statement adds
                ' both nullable columns to its table.
                ls_sql = "ALTER TABLE project_job_code ADD invoice_sort_order INT NULL, node_level INT NULL"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "ALTER TABLE project_task ADD invoice_sort_order INT NULL, node_level INT NULL"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(15)
            End If

            If ll_CurrentMinorVer < 18 Then
                'zmodify_records_in_draft_mode security privilege add.
                Dim strSQLQuery As String = "SELECT security_privilege_id FROM security_privilege WHERE code = 'zmodify_records_in_draft_mode'"
                ' The query text variable is reused to hold the lookup result. An empty result or
                ' "0" means no privilege has this code, so the add happens once and a rerun of the
                ' block does not duplicate it.
                strSQLQuery = mdlData.gf_ExecuteQueryScalar(strSQLQuery, HttpContext.Current.Session("cnGlobal"))
                If strSQLQuery = "" OrElse strSQLQuery = "0" Then
                    ' fp_AddSecurityIntegrity turns the TimeExpense module into the category name
                    ' "Time & Expense" before looking up its id.
                    fp_AddSecurityIntegrity("Modify Records in Draft Mode", "zmodify_records_in_draft_mode", Security.SecModules.TimeExpense)
                End If
                fp_UpdateAppVersion(18)
            End If

            ' Version 1.3.0.24 - Slip => Time/Expense makeover
            If ll_CurrentMinorVer < 24 Then
                ' The first two updates replace "Slip" only in the privileges whose ids are
                ' listed. The three unfiltered updates after them then touch every row, but change
                ' only names that still contain the searched phrase.
                ls_sql = "UPDATE security_privilege SET name = REPLACE(name, 'Slip', 'Time/Expense') WHERE security_privilege_id IN "
                ls_sql = ls_sql & "('0000003D-0000-0000-0000-000000000000','0000003E-0000-0000-0000-000000000000','0000009E-0000-0000-0000-000000000000','0000009F-0000-0000-0000-000000000000',"
                ls_sql = ls_sql & "'000000A0-0000-0000-0000-000000000000','86CFF76D-B801-4B9A-95D1-084F206919C2','00000092-0000-0000-0000-000000000000','00000038-0000-0000-0000-000000000000',"
                ls_sql = ls_sql & "'00000036-0000-0000-0000-000000000000','00000035-0000-0000-0000-000000000000','00000033-0000-0000-0000-000000000000')"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "UPDATE security_privilege SET name = REPLACE(name, 'Slip', 'T/E') WHERE security_privilege_id IN ('CBB61B39-B235-475C-8A38-31F6E9A8D282','419FD886-C271-46B1-92BA-BED1AA756FB8','00000037-0000-0000-0000-000000000000');"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ' The CASE keeps a renamed value under 50 characters. "Mark Slip" is 9 characters
                ' and "Mark Time/Expense" is 17, so a 46-character name would grow to 54. That
                ' name takes 'T/E' instead and ends at 46 - 9 + 3 = 40; names without the phrase
                ' are left as they are.
                ls_sql = "UPDATE security_privilege SET name = CASE WHEN LEN(REPLACE(name, 'Mark Slip', 'Mark Time/Expense')) < 50 THEN REPLACE(name, 'Mark Slip', 'Mark Time/Expense') ELSE REPLACE(name, 'Mark Slip', 'T/E') END;"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "UPDATE security_privilege SET name = REPLACE(name, 'Edit Slip', 'Edit Time/Expense');"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "UPDATE security_privilege SET name = REPLACE(name, 'Approve Slip', 'Approve Time/Expense') ;"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(24)
            End If

            ' Version 1.3.0.25 - When changing to 0 or null tax method make tax amount=0 and tax2 = 0.
            If ll_CurrentMinorVer < 25 Then
                ' ISNULL maps a NULL tax_method to 'no_tax', so rows with no method also get tax2
                ' = 0. Only rows set to 'two_rates' keep their tax2.
                ls_sql = "UPDATE time_expense SET tax2 = 0 WHERE ISNULL(tax_method, 'no_tax') <> 'two_rates';"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(25)
            End If

            If ll_CurrentMinorVer < 26 Then
                ls_sql = "UPDATE time_expense SET tax2 = 0 WHERE ISNULL(tax_method, 'no_tax') <> 'two_rates';"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(26)
            End If

            ' Version 1.3.0.35 - report base table name fix
            If ll_CurrentMinorVer < 35 Then
                ls_sql = "UPDATE report SET base_table_name = 'time_expense' WHERE report_id = '00000024-0000-0000-0000-000000000000';"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(35)
            End If

            ' Version 1.3.0.36 - EIP - New concrete inspection report
            If ll_CurrentMinorVer < 36 Then
                ' The new column is nullable, so existing report_filters rows stay valid without a
                ' default.
                ls_sql = "ALTER TABLE report_filters ADD mreports_param13 nvarchar(100) NULL;"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(36)
            End If
            'Version 1.3.0.48 - Users, Security & Monitoring - Logins error (13403):Unable to complete logins successfully in your firm.
            If ll_CurrentMinorVer < 48 Then
                ' Server-side script that, for every user and every report, inserts a
                ' report_filters row when that pair has none. Leftover TEMPUSER or TEMPREPORT
                ' scratch tables from an earlier failed run are dropped first. Each loop takes TOP
                ' 1, works on it, then deletes it until the scratch table is empty, and TEMPREPORT
                ' is rebuilt for each user. Example: 3 users, 4 reports and 2 existing pairs give
                ' 10 inserts. The vbTab pieces only separate statements, and the other
                ' report_filters columns are left to their defaults.
                ls_sql = "IF OBJECT_ID('TEMPUSER') IS NOT NULL DROP TABLE TEMPUSER;" &
                         vbTab & "IF OBJECT_ID('TEMPREPORT') IS NOT NULL DROP TABLE TEMPREPORT; " &
                         "SELECT user_id INTO TEMPUSER FROM user_table; " &
                         "DECLARE @USERID UNIQUEIDENTIFIER DECLARE @REPORTID UNIQUEIDENTIFIER " &
                         "WHILE((SELECT COUNT(user_id)  FROM TEMPUSER)<>0) " &
                         "BEGIN " &
                         "SELECT TOP 1 @USERID= user_id FROM TEMPUSER" &
                         vbTab & "SELECT report_id INTO TEMPREPORT FROM report; " &
                         "WHILE((SELECT COUNT(report_id)  FROM TEMPREPORT)<>0) " &
                         "BEGIN " &
                         "SELECT TOP 1 @REPORTID = report_id FROM TEMPREPORT; " &
                         "IF (SELECT COUNT(user_id)  FROM report_filters WHERE report_id = @REPORTID AND user_id = @USERID) = 0  " &
                         "BEGIN " &
                         "INSERT INTO report_filters (report_filters_id , user_id, report_id) VALUES (NEWID(), @USERID,  @REPORTID) End " &
                         "DELETE FROM TEMPREPORT  WHERE report_id = @REPORTID; " &
                         "End " &
                         "DROP  TABLE TEMPREPORT " &
                         "DELETE FROM TEMPUSER  WHERE user_id = @USERID " &
                         "End " &
                         "DROP  TABLE TEMPUSER "
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(48)

            End If

            If ll_CurrentMinorVer < 49 Then
                ' Nullable, so existing event rows need no value.
                ls_sql = "ALTER TABLE event ADD IsUTC Int NULL;"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(49)
            End If

            'Refactor "Edit Draft" mode to use Kendo Grid
            If ll_CurrentMinorVer < 55 Then
                ' Creates a stored procedure that numbers the rows of @Query with ROW_NUMBER
                ' ordered by @sortBy. It returns rows from startIndex up to, but not including,
                ' startIndex + pageSize. Values below 1 are raised to 1. Example: startIndex 21
                ' and pageSize 10 give an upper bound of 31 and return rows 21 to 30.
                ls_sql = "Create PROCEDURE [dbo].[spGetPaginatedRecords] ( @startIndex INT ,@pageSize INT ,@sortBy NVARCHAR(30) ,@Query NVARCHAR(MAX) ) AS SET NOCOUNT ON DECLARE @sqlStatement NVARCHAR(max)     ,@upperBound INT IF @startIndex < 1     SET @startIndex = 1 IF @pageSize < 1     SET @pageSize = 1 SET @upperBound = @startIndex + @pageSize SET @sqlStatement = ' " &
                       "Select * from ( " &
                       "SELECT  ROW_NUMBER() OVER(ORDER BY ' + @sortBy + ') AS rowNumber, * FROM ( ' + @Query +' ) AS AOTable) As AO  WHERE  rowNumber >= " &
                       "' + CONVERT(VARCHAR(9), @startIndex) + ' AND rowNumber <  " &
                       "' + CONVERT(VARCHAR(9), @upperBound) exec (@sqlStatement) "
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                fp_UpdateAppVersion(55)
            End If

            ' Version 1.3.0.56 - UI - DataGrid (Not Kendo) needed for Reports
            If ll_CurrentMinorVer < 56 Then
                ' Delete faulty Reports
                ls_sql = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                ' Same delete, reload and SPExeCommand rerun sequence as block 14, without the
                ' security row rebuild.
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                ' Update base tables
                LoadMasterDBSettings("report")

                ' Create Firm Monthly Invoice & WIP reports
                ExecuteReportSQLAfterUpdate()

                fp_UpdateAppVersion(56)
            End If

            ' Reached only when every applicable block finished and recorded its version.
            Return True
        Catch ex As Exception
            ' Any exception ends the run quietly. Versions recorded by blocks that completed
            ' before the failure stay in ol_client, so the next call resumes from there.
            Return False
        End Try
    End Function
    Private Shared Function fp_MarkBillFlagForParents()
        Dim dt As New DataTable
        Dim strquerry As String = "select invoice_lineitem_id, phase_name, il.flag_show_on_invoice, invoice_id, parent_id from invoice_lineitems IL INNER JOIN project_phase PP ON IL.project_phase_id = PP.project_phase_id WHERE parent_id IS NOT NULL  AND il.flag_show_on_invoice = 1"

        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strquerry)

    End Function
    ''' <summary>
    ''' Calls fp_InsertMissingParent once per line item on an invoice with NULL is_legacy_invoice
    ''' whose phase has a parent. Several children of one parent cause several calls, but the
    ''' existence check in fp_InsertMissingParent lets only the first one insert.
    ''' </summary>
    Private Shared Function fp_CheckMissingParents()
        Dim dt As New DataTable
        Dim strquerry As String = "Select parent_id, IL.* from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id IN(select INVOICE_ID from invoice IL where is_legacy_invoice IS NULL) AND parent_id IS NOT NULL"

        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strquerry)

        For Each dr As DataRow In dt.Rows
            fp_InsertMissingParent(dr("parent_id").ToString(), dr("invoice_id").ToString(), dr("project_id").ToString())
        Next

    End Function
    ''' <summary>
    ''' Creates the invoice line for a parent phase when that invoice has none, built from its child
    ''' phases' lines, then walks up to the grandparent and repeats. Percentages are weighted by
    ''' clc_budget_fees_fixed. Example: children with budget fees 100 and 300 and bill percents 50
    ''' and 10 give (50*100 + 10*300) / 400 = 20. clc_invoiced_percent is a plain fee ratio, and a
    ''' zero budget total yields 0 instead of dividing by zero.
    ''' </summary>
    Private Shared Function fp_InsertMissingParent(ByVal pPhaseId As String, ByVal pInvId As String, ByVal pProject_id As String)
        Dim dt As New DataTable
        Dim strQuery As String
        Dim reader As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand

        strQuery = "SELECT count(invoice_lineitem_id) FROM invoice_lineitems WHERE project_phase_id = '" & pPhaseId & "' AND invoice_id = '" & pInvId & "'"
        ' The parent line is built only when the invoice has no line for pPhaseId, so repeated
        ' calls for the same parent and invoice insert at most once.
        If mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal")) = "0" Then

            strQuery = "Select ISNULL(SUM(ISNULL(amount, 0)), 0) AS amount, ISNULL(SUM(ISNULL(IL.clc_budget_fees_fixed,0)), 0) AS clc_budget_fees_fixed, ISNULL(SUM(ISNULL(IL.invoice_bill_fees,0)), 0) AS invoice_bill_fees, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_remaining,0)), 0) AS clc_invoiced_fees_remaining, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)), 0) AS clc_invoiced_fees_fixed," & _
                     "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN " & _
                     "SUM(ISNULL(IL.invoice_bill_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) " & _
                     "ELSE 0 END AS invoice_bill_percent, " & _
                     "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN " & _
                     "SUM(ISNULL(IL.clc_budget_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) " & _
                     "ELSE 0 END AS clc_budget_percent, " & _
                     "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN " & _
                     "SUM(ISNULL(IL.clc_actual_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) " & _
                     "ELSE 0 END AS clc_actual_percent, " & _
                     "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN " & _
                     "SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) " & _
                     "ELSE 0 END AS clc_invoiced_percent " & _
                     "from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE " & _
                       "invoice_id = '" & pInvId & "' AND parent_id = '" & pPhaseId & "'"

            cmd.CommandText = strQuery
            cmd.Connection = HttpContext.Current.Session("cnGlobal")
            reader = cmd.ExecuteReader

            ' An aggregate SELECT without GROUP BY returns one row even when no child lines match,
            ' so this branch runs and zeros are inserted in that case.
            If reader.HasRows Then

                reader.Read()
                ' The new parent line gets ol_client_id 1, is expanded for billing and is shown on
                ' the invoice.
                strQuery = "INSERT INTO invoice_lineitems(invoice_lineitem_id, project_id, invoice_id, ol_client_id, project_phase_id, amount, clc_budget_percent, clc_budget_fees_fixed, clc_actual_percent, clc_invoiced_percent, clc_invoiced_fees_fixed, invoice_bill_percent, invoice_bill_fees, clc_invoiced_fees_remaining, node_expanded_for_billing, flag_show_on_invoice) " & _
                      "VALUES ('" & System.Guid.NewGuid().ToString() & "', " & _
                      "'" & pProject_id & "', " & _
                      "'" & pInvId & "', " & _
                      "1, " & _
                      "'" & pPhaseId & "', " & _
                      "" & reader("amount") & "," & _
                      reader("clc_budget_percent") & ", " & _
                      reader("clc_budget_fees_fixed") & ", " & _
                      reader("clc_actual_percent") & ", " & _
                      "" & reader("clc_invoiced_percent") & "," & _
                      reader("clc_invoiced_fees_fixed") & ", " & _
                      reader("invoice_bill_percent") & ", " & _
                      reader("invoice_bill_fees") & ", " & _
                      "" & reader("clc_invoiced_fees_remaining") & ", 1, 1)"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)
                ' The reader must be closed before cmd runs ExecuteScalar on the same connection.
                reader.Close()

                strQuery = "Select parent_id from project_phase PP WHERE project_phase_id = '" & pPhaseId & "'"
                cmd.CommandText = strQuery
                ' A NULL parent_id comes back as DBNull, whose ToString is empty, which ends the
                ' upward recursion at the top-level phase.
                strQuery = cmd.ExecuteScalar().ToString

                If strQuery <> "" Then
                    fp_InsertMissingParent(strQuery, pInvId, pProject_id)
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Runs three roll-ups from the deepest level upward: phases three levels below phaseid, then
    ''' two levels, then the direct children. Each query folds its level into one row of summed
    ''' amount and MAX ids, which fp_InsertData compares with the parent's line total. The left join
    ''' counts phases without line items, and a level with no amounts sums to 0.
    ''' </summary>
    Private Shared Function fp_CorrectAmount(ByVal phaseid As String) As Boolean


        Dim strQuery As String = "Select ISNULL(SUM(amount),0)  as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id,  max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp  left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in( SELECT project_phase_id from project_phase WHERE parent_id IN ( SELECT project_phase_id from project_phase WHERE parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "') ))  ;"

        Dim dt As DataTable = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strQuery)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                fp_InsertData(dt.Rows(0))
            End If
        End If

        strQuery = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp  left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in(  SELECT project_phase_id from project_phase WHERE parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')) ;"

        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strQuery)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                fp_InsertData(dt.Rows(0))
            End If
        End If

        strQuery = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id,  max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp  left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in(  SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')  ;"

        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strQuery)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                fp_InsertData(dt.Rows(0))
            End If
        End If

    End Function
    ''' <summary>
    ''' Compares a level's summed amount with the summed lines of its parent phase and inserts one
    ''' balancing line for the difference; equal totals insert nothing. Example: children total 500
    ''' against parent lines of 300 inserts 200 on the parent. Children total 200 against 350
    ''' inserts 150 on the child phase named in pRow. Concatenating with "" turns DBNull into an
    ''' empty string.
    ''' </summary>
    Private Shared Sub fp_InsertData(pRow As DataRow)
        If pRow("parent_id") & "" <> "" Then
            Dim strQuery2 As String = "SELECT ISNULL(SUM(amount),0) amount, max(convert(varchar(100),project_phase_id)) AS project_phase_id, max(convert(varchar(100),project_id)) AS  project_id, max(convert(varchar(100),invoice_id)) AS invoice_id FROM invoice_lineitems WHERE project_phase_id = '" & pRow("parent_id") & "';"
            Dim parentdt As DataTable = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strQuery2)
            If Not parentdt Is Nothing Then
                If parentdt.Rows.Count > 0 Then
                    If pRow("amount") > parentdt.Rows(0)("amount") Then
                        ' When the parent has no line items its MAX(project_phase_id) is NULL, so
                        ' the difference is written against pRow's parent_id through the
                        ' missing-parent path.
                        If parentdt.Rows(0)("project_phase_id") & "" = "" Then
                            fp_Insert_InvLineItem(pRow, Math.Abs(parentdt.Rows(0)("amount") - pRow("amount")), True)
                        Else
                            fp_Insert_InvLineItem(parentdt.Rows(0), Math.Abs(pRow("amount") - parentdt.Rows(0)("amount")))
                        End If

                    ElseIf pRow("amount") < parentdt.Rows(0)("amount") Then
                        fp_Insert_InvLineItem(pRow, Math.Abs(parentdt.Rows(0)("amount") - pRow("amount")))
                    End If

                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' isMissingParent only chooses which phase the line is written for, the row's parent_id or its
    ''' project_phase_id. Both paths write pDiff as amount and clc_invoiced_fees_fixed, set
    ''' ol_client_id to 2, and hide the line on the invoice with flag 0.
    ''' </summary>
    Private Shared Sub fp_Insert_InvLineItem(pRow As DataRow, pDiff As Decimal, Optional isMissingParent As Boolean = False)
        Dim strQuery As String = ""

        If isMissingParent Then
            strQuery = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)VALUES('" & System.Guid.NewGuid().ToString() & "','" & pRow("project_id").ToString() & "',2,'" & pRow("parent_id").ToString() & "','" & pDiff & "','" & pDiff & "', 0);"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)
        Else
            strQuery = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)VALUES('" & System.Guid.NewGuid().ToString() & "','" & pRow("project_id").ToString() & "',2,'" & pRow("project_phase_id").ToString() & "','" & pDiff & "','" & pDiff & "', 0);"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)
        End If

    End Sub
    ''' <summary>
    ''' Sets each child's clc_display_phasename to the parent's display name, a colon, and the
    ''' child's phase_name. Example: parent "Design" with child "Schematic" gives
    ''' "Design:Schematic". Under SQL Server's default NULL handling, a NULL parent display name
    ''' leaves the child NULL. Any exception stops the walk silently.
    ''' </summary>
    Private Shared Function fp_UpdateChildren(ByVal pParentId As String)
        Dim strQuery As String
        Dim dt As New DataTable
        Try

            strQuery = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id ='" & pParentId & "'"
            ' The children still lacking a display name are read before the update, because the
            ' update fills them in. Only those children are recursed into afterwards.
            dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strQuery)

            strQuery = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name FROM project_phase PP1 INNER JOIN project_phase PP2 ON pp1.parent_id=pp2.project_phase_id WHERE pp1.parent_id ='" & pParentId & "'"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    fp_UpdateChildren(row("project_phase_id").ToString())
                Next

            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Each index is created only when sysindexes has no index of that name, so the method can run
    ''' again without error.
    ''' </summary>
    Private Shared Sub fp_CreateIndex()
        Dim strSQL As String = ""
        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_modifydate')"
        strSQL += " CREATE INDEX pk_Project_modifydate ON Project(modify_date);"
        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_modifydate')"
        strSQL += " CREATE INDEX pk_Project_modifydate ON Project(modify_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_createdate')"
        strSQL += " CREATE INDEX pk_Project_createdate ON Project(create_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeexpense_createdate')"
        strSQL += " CREATE INDEX pk_timeexpense_createdate ON time_expense(create_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_starttime')"
        strSQL += " CREATE INDEX pk_timeExpense_starttime ON time_expense(start_time);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_endtime')"
        strSQL += " CREATE INDEX pk_timeExpense_endtime ON time_expense(end_time);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_approveddate')"
        strSQL += " CREATE INDEX pk_timeExpense_approveddate ON time_expense(approved_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_startdatetime')"
        strSQL += " CREATE INDEX pk_timeExpense_startdatetime ON time_expense(start_datetime);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_enddatetime')"
        strSQL += " CREATE INDEX pk_timeExpense_enddatetime ON time_expense(end_datetime);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_slipdate')"
        strSQL += " CREATE INDEX pk_timeExpense_slipdate ON time_expense(slip_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

        strSQL = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Invoice_invoice_date')"
        strSQL += " CREATE INDEX pk_Invoice_invoice_date ON Invoice(invoice_date);"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
    End Sub
    ''' <summary>
    ''' Writes the given threshold into minor_version for the ol_client row whose id the unfiltered
    ''' scalar query returns. ApplySchemaPatches reads minor_version from the same table on its next
    ''' call.
    ''' </summary>
    Private Shared Sub fp_UpdateAppVersion(ByVal pUpdateBuild As Integer)
        Dim ls_sql As String = String.Empty
        Dim ls_client_id As String = String.Empty

        ls_client_id = mdlData.gf_ExecuteQueryScalar("SELECT id FROM ol_client;", HttpContext.Current.Session("cnGlobal"))

        ls_sql = "UPDATE ol_client "
        ls_sql = ls_sql & "SET minor_version = " & pUpdateBuild
        ls_sql = ls_sql & " WHERE id = '" & ls_client_id & "';"
        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
    End Sub
    ''' <summary>
    ''' Copies every row of sTableName from the local master file, optionally filtered by
    ''' whereClause, into the SQL Server table of the same name. whereClause is appended directly
    ''' after the table name, so it must carry its own WHERE. The copy uses its own connection from
    ''' SQLNative, not the session connection.
    ''' </summary>
    Private Shared Sub LoadMasterDBSettings(ByRef sTableName As String, Optional whereClause As String = "")
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim sqlCommand As SqlClient.SqlCommand = Nothing
        Dim oleDbConnection As OleDb.OleDbConnection = Nothing
        Dim sqlCb As SqlClient.SqlCommandBuilder = Nothing
        Dim ds As DataSet = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Try

            sqlConnection = New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            sqlCommand = New SqlClient.SqlCommand()
            sqlCommand.Connection = sqlConnection
            If HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing Then sqlCommand.CommandTimeout = CInt(HttpContext.Current.Session("AOCommandTimeOut"))
            sqlConnection.Open()

            ' MapPath(".") resolves against the directory of the current request, so the master
            ' file is expected in a Setting folder under the calling page's directory.
            Dim sDBPath As String = HttpContext.Current.Server.MapPath(".") + "\Setting\MasterDB.cdb"
            Dim sOLEDBString As String = ""
            sOLEDBString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sDBPath & ""

            oleDbConnection = New OleDb.OleDbConnection(sOLEDBString)
            oleDbConnection.Open()

            Dim sSql As String = ""

            sSql = "SELECT * FROM " & sTableName & " " & whereClause & ";"
            Dim dt As DataTable = mdlData.gf_GetDataTableOLEDB(sSql, oleDbConnection)

            sSql = "SELECT * FROM " & sTableName & " WHERE 1=2;"

            ds = New DataSet()
            da = New SqlClient.SqlDataAdapter(sSql, sqlConnection)
            sqlCb = New SqlClient.SqlCommandBuilder(da)
            ' "WHERE 1=2" matches no row, so Fill brings back only the SQL Server column layout,
            ' which SqlCommandBuilder uses to generate the INSERT.
            da.Fill(ds, sTableName)

            For i = 0 To dt.Rows.Count - 1
                Dim dr = dt.Rows(i).ItemArray
                ' Values are placed by position from ItemArray, so the master table's columns must
                ' be in the same order as the SQL Server table's. Each added row is in Added
                ' state, so Update issues only inserts.
                ds.Tables(sTableName).Rows.Add(dr)
            Next

            Try
                ' Errors from the write are passed on. Rows go out one command at a time, so rows
                ' sent before a failing one stay, and the caller does not record its version.
                da.Update(ds, sTableName)
            Catch ex As Exception
                Throw
            End Try
        Catch ex As Exception
            Throw ex
        Finally
            ' Both connections and the adapter objects are released here whether the copy
            ' succeeded or threw.
            If oleDbConnection IsNot Nothing Then

                oleDbConnection.Close()
                oleDbConnection.Dispose()
            End If
            If sqlCommand IsNot Nothing Then
                sqlCommand.Dispose()
            End If
            If sqlCb IsNot Nothing Then
                sqlCb.Dispose()
            End If
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            If da IsNot Nothing Then
                da.Dispose()
            End If
            If sqlConnection IsNot Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs the stored SPExeCommand text of every non-custom report that has one. GO is a batch
    ''' separator for client tools, not T-SQL, so the text is split on the literal, case-sensitive
    ''' "GO" and the first two pieces are sent as separate batches. Example: "DROP ... GO CREATE
    ''' ..." runs the drop, then the create. Text with fewer than two non-empty pieces throws, and
    ''' that ends the patch run.
    ''' </summary>
    Private Shared Sub ExecuteReportSQLAfterUpdate()
        Try

            Dim strQuery As String = ""

            strQuery = "SELECT report_id, SPExeCommand  FROM report WHERE SPExeCommand IS NOT NULL AND ISNULL(IsCustom,0) NOT IN (1, 3);"
            Dim lcn_Global As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            Dim dt As DataTable = mdlData.gf_GetDataTable2(lcn_Global, strQuery)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                For j As Integer = 0 To dt.Rows.Count - 1
                    strQuery = dt.Rows(j)("SPExeCommand").ToString().Split(New String() {"GO"}, StringSplitOptions.RemoveEmptyEntries)(0).ToString()
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)
                    strQuery = dt.Rows(j)("SPExeCommand").ToString().Split(New String() {"GO"}, StringSplitOptions.RemoveEmptyEntries)(1).ToString()
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)
                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Adds one privilege under the category matching pCategoryName, then grants it through one
    ''' security_group_privilege row per group and one user_security_privilege row per user.
    ''' Example: 4 groups and 10 users give 1 + 4 + 10 = 15 inserts. The inserts have no column
    ''' list, so values must follow each table's column order.
    ''' </summary>
    Private Shared Sub fp_AddSecurityIntegrity(ByVal pName As String, ByVal pCode As String, pCategoryName As Security.SecModules)
        Dim strSQL As String

        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter("SELECT security_group_id FROM [security_group]", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        Dim dt As New DataTable

        Dim iCategoryId As String

        Dim iSecPrivId As String
        Dim cCategoryName As String

        cCategoryName = pCategoryName.ToString
        ' Three module names are mapped to their stored category names; any other module is looked
        ' up under its enum name.
        If cCategoryName = "TimeExpense" Then
            cCategoryName = "Time & Expense"
        ElseIf cCategoryName = "BillingPayments" Then
            cCategoryName = "Billing & Payments"
        ElseIf cCategoryName = "ProjectChecklists" Then
            cCategoryName = "Project Tasks"
        End If

        strSQL = "SELECT security_privilege_category_id FROM security_privilege_category WHERE name = '" & cCategoryName & "';"
        iCategoryId = mdlData.gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))


        ' Add Security Privilege
        adp.Fill(dt)
        cmd.Connection = HttpContext.Current.Session("cnGlobal")
        iSecPrivId = System.Guid.NewGuid().ToString()
        strSQL = "INSERT INTO security_privilege VALUES ('" & iSecPrivId & "', '" & iCategoryId & "', '" & pName & "', '" & pCode & "');"
        cmd.CommandText = strSQL
        cmd.ExecuteNonQuery()

        ' Add Security Group Privilege
        For Each irow As DataRow In dt.Rows
            strSQL = "INSERT INTO security_group_privilege VALUES ('" & System.Guid.NewGuid().ToString() & "', '" & irow("security_group_id").ToString() & "', '" & iSecPrivId & "', '1', 1);"
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()
        Next

        ' add User Security Privilege
        dt = New DataTable
        ' The adapter's select command is reused with new text, and a fresh DataTable keeps the
        ' user rows apart from the group rows already processed.
        adp.SelectCommand.CommandText = "SELECT user_id FROM user_table"
        adp.Fill(dt)
        For Each iRow As DataRow In dt.Rows
            strSQL = "INSERT INTO user_security_privilege VALUES ('" & System.Guid.NewGuid().ToString() & "', '" & iSecPrivId & "', 1, '" & iRow("user_id").ToString() & "', 1, null);"
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()
        Next
    End Sub


End Class

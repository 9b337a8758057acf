' Loads a user's privilege rows into session state once and answers permission questions from that
' cached table. The constructor runs the privilege query and stores the resulting DataTable as
' Session("dtSec"). It then derives two Boolean flags and rebuilds any positional arrays already
' held in the session, so it must run before either lookup function, because both read dtSec.
' gf_GetOneSecurity tests one category and code, while gf_getSecurity flattens one or more
' categories into a string array that callers index by position, so the enums' member order and
' the query's ORDER BY together fix what each slot means. gf_GetReportsSecurity queries report
' permissions on its own and caches nothing.
#Region "Imports"

Imports System.Web

#End Region

Public Class Security

    Private ContactSec As String
    Private projectSec As String
    Private systemSec As String
    Private documentSec As String
    Private calendarSec As String
    Private noteSec As String
    Private projectChecklistSec As String
    Private billPaymentsSec As String
    Private reportSec As String
    Private teSec As String
    Private rfiSec As String
    Private submittalSec As String
    Private drawingSec As String
    Private chartSec As String

    ''' <summary>
    ''' Each row pairs a privilege code with its category name, and ISNULL turns a missing
    ''' is_allowed into 0 so later conversions never meet DBNull. Sorting by category and then code
    ''' fixes the row order that gf_getSecurity turns into slot positions. The ##userId## token is
    ''' filled in by plain text replacement, not by a parameter.
    ''' </summary>
    Public Const fsGetSecuritySQL As String = "SELECT  SP.code,SPC.name, ISNULL(is_allowed, 0) as is_allowed  FROM user_security_privilege USP INNER JOIN security_privilege SP ON  USP.security_privilege_id = SP.security_privilege_id INNER JOIN  security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id WHERE user_id = '##userId##' ORDER BY SPC.name, SP.code ASC"

    ''' <summary>
    ''' Needs a live HttpContext whose session holds the connection under "cnGlobal". Each single
    ''' quote in userId is doubled before it is spliced into the SQL literal, so a'b becomes a''b.
    ''' </summary>
    Public Sub New(ByVal userId As String)
        Dim sSQL As String
        sSQL = fsGetSecuritySQL.Replace("##userId##", Replace(userId, "'", "''"))
        ' dtSec has to be stored before the lookups below, because gf_GetOneSecurity and
        ' gf_getSecurity read it from the session instead of taking it as an argument.
        HttpContext.Current.Session("dtSec") = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        'Special Cases
        HttpContext.Current.Session("SecAccessBilling") = gf_GetOneSecurity(SecModules.BillingPayments, BillingPaymentPrivilege.access_billing.ToString())
        ' These two flags are recomputed on every construction, and a privilege with no row gives
        ' False.
        HttpContext.Current.Session("SecAccessAccounting") = gf_GetOneSecurity(SecModules.System, SystemPrivilege.accounting.ToString())
        'Update Arrays
        If Not HttpContext.Current.Session("SecContact") Is Nothing Then HttpContext.Current.Session("SecContact") = gf_getSecurity(SecModules.Contacts)
        ' Only arrays that already exist in the session are rebuilt from the new dtSec, and a key
        ' that was never set stays unset here.
        If Not HttpContext.Current.Session("ProjectSec") Is Nothing Then HttpContext.Current.Session("ProjectSec") = gf_getSecurity(SecModules.Projects)
        If Not HttpContext.Current.Session("CalenderSec") Is Nothing Then HttpContext.Current.Session("CalenderSec") = gf_getSecurity(SecModules.Calendar)

    End Sub

    ''' <summary>
    ''' Looks up one privilege by category and code in the cached dtSec and returns False when no
    ''' row matches. Only the first matching row counts.
    ''' </summary>
    Public Shared Function gf_GetOneSecurity(ByVal sModule As SecModules, ByVal sCode As String) As Boolean
        Dim drs As DataRow()
        Dim bReturn As Boolean = False
        Dim sMod As String = sModule.ToString
        ' Three enum names differ from the stored category names, so they are mapped first. Every
        ' other member's ToString is used unchanged as the category name.
        If sMod = "TimeExpense" Then
            sMod = "Time & Expense"
        ElseIf sMod = "BillingPayments" Then
            sMod = "Billing & Payments"
        ElseIf sMod = "ProjectChecklists" Then
            sMod = "Project Tasks"
        End If
        ' sCode has its quotes doubled for the DataTable filter syntax, while sMod comes only from
        ' the enum or the fixed names above.
        drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "' AND code = '" & Replace(sCode, "'", "''") & "'")
        ' Whether the column arrives as a number or a Boolean, the product is zero exactly when
        ' permission is denied, and assigning it to a Boolean turns any nonzero value into True.
        ' For example, 1 gives -1 and so True, and 0 stays 0 and so False.
        If drs.Length > 0 Then bReturn = drs(0).Item("is_allowed") * -1
        Return bReturn
    End Function
    ''' <summary>
    ''' Builds a positional array of is_allowed values for a module. Each slot's meaning comes from
    ''' the order in which blocks are appended and from the code order of rows within each block. A
    ''' single counter i runs across all blocks, so a category with fewer rows than expected moves
    ''' every later slot down. The Contacts, Time &amp; Expense, Projects, Billing &amp; Payments
    ''' and Calendar branches return a fixed-size array with unfilled slots left Nothing, while
    ''' Notes and the remaining modules return Nothing when the category has no rows.
    ''' </summary>
    Public Shared Function gf_getSecurity(ByVal sModule As SecModules) As String()
        Dim drs As DataRow()
        Dim i As Integer = 0
        Dim sReturn As String() = Nothing
        Dim sMod As String = sModule.ToString
        If sMod = "TimeExpense" Then
            sMod = "Time & Expense"
        ElseIf sMod = "BillingPayments" Then
            sMod = "Billing & Payments"
        ElseIf sMod = "ProjectChecklists" Then
            sMod = "Project Tasks"
        End If
        If sMod = "Contacts" Then
            ' There are 50 slots, filled as Contacts 0-4, Documents 5-6, Notes 7-12, Drawings
            ' 13-18, Submittals 19-24, RFIs 25-30, Calendar 31-35, Projects 36-37 and Billing &
            ' Payments 38-49 when every listed code has one row, since 5+2+6+6+6+6+5+2+12 = 50.
            ' Any row past slot 49 throws IndexOutOfRangeException.
            sReturn = New String(49) {}
            ' The slot order depends on Select handing back rows in the code order that the
            ' query's ORDER BY produced.
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If
            '******** Add Documents ********
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Documents.ToString & "' AND (code = '" & DocumentsPrivilege.delete.ToString & "' OR code = '" & DocumentsPrivilege.show.ToString & "')")
            ' From Documents only delete and show are taken, in that code order, giving two slots.
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Note ********
            Dim sB As String = "code = '" & NotePrivilege.create.ToString & "' OR code = '"
            ' This filter leaves out the assign, edit and edit_all codes. Its six slots therefore
            ' hold create, delete, delete_all, show, view and view_all in code order, and
            ' NotePrivilege values do not index them.
            sB &= NotePrivilege.delete.ToString & "' OR code = '"
            sB &= NotePrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & NotePrivilege.view.ToString & "' OR "
            sB &= "code = '" & NotePrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & NotePrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Notes.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Drawing ********
            sB = "code = '" & DrawingPrivilege.create.ToString & "' OR code = '"
            ' This block takes the same six codes as the Notes block, and so does each Submittals
            ' and RFI block after it, adding six slots each.
            sB &= DrawingPrivilege.delete.ToString & "' OR code = '"
            sB &= DrawingPrivilege.delete_all.ToString & "' OR "
            sB &= " code = '" & DrawingPrivilege.view.ToString & "' OR "
            sB &= "code = '" & DrawingPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & DrawingPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Drawings.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Submittals ********
            sB = "code = '" & SubmittalPrivilege.create.ToString & "' OR code = '"
            sB &= SubmittalPrivilege.delete.ToString & "' OR code = '"
            sB &= SubmittalPrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & SubmittalPrivilege.view.ToString & "' OR "
            sB &= "code = '" & SubmittalPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & SubmittalPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Submittals.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add RFI ********
            sB = "code = '" & RFIPrivilege.create.ToString & "' OR code = '"
            sB &= RFIPrivilege.delete.ToString & "' OR code = '"
            sB &= RFIPrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & RFIPrivilege.view.ToString & "' OR "
            sB &= "code = '" & RFIPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & RFIPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.RFIs.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Calendar ********
            sB = "code = '" & CalendarPrivilege.delete.ToString & "' OR code = '"
            ' CalendarPrivilege has no create member, so the Calendar block adds five slots
            ' instead of six.
            sB &= CalendarPrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & CalendarPrivilege.view.ToString & "' OR "
            sB &= "code = '" & CalendarPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & CalendarPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Calendar.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Projects ********
            sB = "code = '" & ProjectPrivilege.create.ToString & "' OR code = '" & ProjectPrivilege.delete.ToString & "'"
            ' Only the Projects create and delete codes are added, as two slots after the Calendar
            ' block.
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Projects.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Billing & Payments ********
            sB = "code = '" & BillingPaymentPrivilege.access_billing.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.create_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.create_nonapproved.ToString & "' OR "
            sB &= "code = '" & BillingPaymentPrivilege.create_transaction.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.delete_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.delete_transaction.ToString & "' OR "
            sB &= "code = '" & BillingPaymentPrivilege.edit_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.edit_transaction.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.print_invoice.ToString & "' OR "
            sB &= "code = '" & BillingPaymentPrivilege.print_transaction.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.view_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.view_transaction.ToString & "'"
            ' The category is written out literally because SecModules.BillingPayments.ToString
            ' gives the enum name, not the stored name. All twelve BillingPaymentPrivilege codes
            ' are listed, so this block covers the whole category.
            drs = HttpContext.Current.Session("dtSec").Select("name = 'Billing & Payments' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If
            'Time & Expense
        ElseIf sMod = "Time & Expense" Then
            ' There are 29 slots, and TimeExpensePrivilege has 20 members, so with one row per
            ' member slots 20-28 stay Nothing.
            sReturn = New String(28) {}
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    ' Unlike every other branch, each entry carries its code as "code;is_allowed",
                    ' so a caller can match an entry by its code text instead of by its index.
                    sReturn(i) = drs(ki).Item("code")
                    sReturn(i) += ";" & drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If
        ElseIf sMod = "Projects" Then
            ' There are 111 slots, filled as Projects 0-29, Documents 30-34, Notes 35-40, Drawings
            ' 41-46, Submittals 47-52, RFIs 53-58, Calendar 59-63, Project Tasks 64-68, Billing &
            ' Payments 69-80, Charts 81 and Time & Expense 82-101 when each category has one row
            ' per listed code. Slots 102-110 stay Nothing.
            sReturn = New String(110) {}
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If
            '******** Add Documents ********
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Documents.ToString & "'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Note ********
            Dim sB As String = "code = '" & NotePrivilege.create.ToString & "' OR code = '"
            sB &= NotePrivilege.delete.ToString & "' OR code = '"
            sB &= NotePrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & NotePrivilege.view.ToString & "' OR "
            sB &= "code = '" & NotePrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & NotePrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Notes.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Drawings ********
            sB = "code = '" & DrawingPrivilege.create.ToString & "' OR code = '"
            sB &= DrawingPrivilege.delete.ToString & "' OR code = '"
            sB &= DrawingPrivilege.delete_all.ToString & "' OR "
            sB &= " code = '" & DrawingPrivilege.view.ToString & "' OR "
            sB &= "code = '" & DrawingPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & DrawingPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Drawings.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Submittals ********
            sB = "code = '" & SubmittalPrivilege.create.ToString & "' OR code = '"
            sB &= SubmittalPrivilege.delete.ToString & "' OR code = '"
            sB &= SubmittalPrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & SubmittalPrivilege.view.ToString & "' OR "
            sB &= "code = '" & SubmittalPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & SubmittalPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Submittals.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add RFI ********
            sB = "code = '" & RFIPrivilege.create.ToString & "' OR code = '"
            sB &= RFIPrivilege.delete.ToString & "' OR code = '"
            sB &= RFIPrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & RFIPrivilege.view.ToString & "' OR "
            sB &= "code = '" & RFIPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & RFIPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.RFIs.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Calendar ********
            sB = "code = '" & CalendarPrivilege.delete.ToString & "' OR code = '"
            sB &= CalendarPrivilege.delete_all.ToString & "' OR "
            sB &= "code = '" & CalendarPrivilege.view.ToString & "' OR "
            sB &= "code = '" & CalendarPrivilege.view_all.ToString & "' OR "
            sB &= "code = '" & CalendarPrivilege.show.ToString & "'"
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Calendar.ToString & "' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Project Checklist ********
            sB = "code = '" & ProjectChecklistPrivilege.delete.ToString & "' OR code = '"
            sB &= ProjectChecklistPrivilege.complete.ToString & "' OR "
            sB &= "code = '" & ProjectChecklistPrivilege.create.ToString & "' OR code = '"
            sB &= ProjectChecklistPrivilege.edit.ToString & "' OR code = '" & ProjectChecklistPrivilege.edit_team.ToString & "'"
            ' Rows come back in code order, complete, create, delete, edit, edit_team, whatever
            ' order the filter names them in.
            drs = HttpContext.Current.Session("dtSec").Select("name = 'Project Tasks' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Billing & Payments ********
            sB = "code = '" & BillingPaymentPrivilege.access_billing.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.create_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.create_nonapproved.ToString & "' OR "
            sB &= "code = '" & BillingPaymentPrivilege.create_transaction.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.delete_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.delete_transaction.ToString & "' OR "
            sB &= "code = '" & BillingPaymentPrivilege.edit_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.edit_transaction.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.print_invoice.ToString & "' OR "
            sB &= "code = '" & BillingPaymentPrivilege.print_transaction.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.view_invoice.ToString & "' OR code = '"
            sB &= BillingPaymentPrivilege.view_transaction.ToString & "'"
            ' With the layout traced above, delete_invoice lands in slot 69 + 4 = 73, which is the
            ' value of SecModules.Invoice.
            drs = HttpContext.Current.Session("dtSec").Select("name = 'Billing & Payments' AND (" & sB & ")")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Chart ********
            sB = "code = '" & ChartPrivilege.edit_charts.ToString & "'"
            ' Only edit_charts is taken, and it fills a single slot.
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & SecModules.Charts.ToString & "' AND " & sB & "")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

            '******** Add Time & Expense ********
            drs = HttpContext.Current.Session("dtSec").Select("name = 'Time & Expense'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If

        ElseIf sMod = "Billing & Payments" Then
            ' There are 13 slots for the twelve BillingPaymentPrivilege codes, so the last slot
            ' stays Nothing when every code has a row. A BillingPaymentPrivilege value indexes its
            ' own slot here.
            sReturn = New String(12) {}
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If
        ElseIf sMod = "Notes" Then
            ' One slot per NotePrivilege member in code order (0 to 11), then the slots named by
            ' the SecModules note members (15 to 21), each a copy of its privilege's slot.
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                ' The array is sized by DeleteAssignedDoc (21), giving slots 0-21, and slots 12-14
                ' stay Nothing when there are twelve rows.
                sReturn = New String(SecModules.DeleteAssignedDoc) {}
                For ki As Integer = 0 To drs.Length - 1
                    ' ki is used as the index here, so a row's slot equals its NotePrivilege value
                    ' only when the user has a row for every note code.
                    sReturn(ki) = drs(ki).Item("is_allowed")
                Next
                sReturn(SecModules.AssignNoteContact) = sReturn(NotePrivilege.assign_contacts)
                sReturn(SecModules.AssignNoteDoc) = sReturn(NotePrivilege.assign_docs)
                sReturn(SecModules.DeleteNote) = sReturn(NotePrivilege.delete)
                sReturn(SecModules.DeleteAllNote) = sReturn(NotePrivilege.delete_all)
                ' For example, slot SecModules.EditNote (19) receives slot NotePrivilege.edit (7).
                sReturn(SecModules.EditNote) = sReturn(NotePrivilege.edit)
                sReturn(SecModules.DeleteNoteContact) = sReturn(NotePrivilege.delete_contacts)
                sReturn(SecModules.DeleteAssignedDoc) = sReturn(NotePrivilege.delete_docs)
            End If
        ElseIf sMod = "Calendar" Then
            ' Ten slots match the ten CalendarPrivilege members, so a CalendarPrivilege value
            ' indexes its own slot when every code has a row.
            sReturn = New String(9) {}
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(i) = drs(ki).Item("is_allowed")
                    i = i + 1
                Next
            End If
        Else
            drs = HttpContext.Current.Session("dtSec").Select("name = '" & sMod & "'")
            If drs.Length > 0 Then
                ' The array is sized exactly to the row count, so three System rows give slots
                ' 0-2. With no rows sReturn stays Nothing.
                ReDim sReturn(drs.Length - 1)
                For ki As Integer = 0 To drs.Length - 1
                    sReturn(ki) = drs(ki).Item("is_allowed")
                Next
            End If
        End If
        Return sReturn
    End Function
    ''' <summary>
    ''' Reads report permissions from the database on every call instead of from dtSec and returns
    ''' is_allowed values in report_id order. A slot's meaning is therefore its rank among that
    ''' user's report rows, not the report_id itself. Returns Nothing when no rows match.
    ''' </summary>
    Public Shared Function gf_GetReportsSecurity(ByVal userId As String) As String()
        Dim dt As DataTable
        ' The inner join to user_table drops any row whose user has no user_table row, and only
        ' rows with ol_client_id 1 are read.
        Const Sql As String = "SELECT  R.report_id, R.code, USR.is_allowed  FROM user_security_report USR INNER JOIN report R ON USR.report_id = R.report_id INNER JOIN user_table U ON USR.user_id = U.user_id WHERE USR.user_id = '##userId##' AND USR.ol_client_id = 1 ORDER BY USR.report_id ASC"
        Dim Sql2 = Sql.Replace("##userId##", Replace(userId, "'", "''"))
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), Sql2)
        Dim sReturn As String() = Nothing
        If dt.Rows.Count > 0 Then
            ReDim sReturn(dt.Rows.Count - 1)
            For k As Integer = 0 To dt.Rows.Count - 1
                sReturn(k) = dt.Rows(k).Item("is_allowed")
            Next
        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' The first fifteen members, with values 0 to 14, name categories. Only TimeExpense,
    ''' BillingPayments and ProjectChecklists need mapping to their stored names.
    ''' </summary>
    Public Enum SecModules
        [System]
        Contacts
        Documents
        Calendar
        Notes
        Projects
        ProjectChecklists
        BillingPayments
        Reports
        TimeExpense
        RFIs
        Submittals
        Drawings
        Charts
        Preferances
        ' The members below are not categories: each is the slot of one privilege in the array
        ' that gf_getSecurity returns, Invoice in the Projects array (delete_invoice) and the
        ' others in the Notes array, which repeats those privileges after its code-ordered slots.
        ' Their values stay clear of the categories' values, so ToString still gives category names.
        AssignNoteContact = 15
        AssignNoteDoc
        DeleteNote
        DeleteAllNote
        EditNote
        DeleteNoteContact
        DeleteAssignedDoc
        Invoice = 73
    End Enum
    ''' <summary>
    ''' Members are listed in ascending code order to match the query's ORDER BY, so a member's
    ''' value is its slot in the Billing &amp; Payments array and its offset inside any full Billing
    ''' &amp; Payments block.
    ''' </summary>
    Public Enum BillingPaymentPrivilege
        access_billing
        create_invoice
        create_nonapproved
        create_transaction
        delete_invoice
        delete_transaction
        edit_invoice
        edit_transaction
        print_invoice
        print_transaction
        view_invoice
        view_transaction
    End Enum
    ''' <summary>
    ''' The ten members are in code order and line up with the ten slots of the Calendar branch.
    ''' </summary>
    Public Enum CalendarPrivilege
        assign_users
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum ContactPrivilege
        access_invoices
        access_transactions
        delete
        delete_all
        lock
    End Enum
    ''' <summary>
    ''' delete and show have values 0 and 4 here but take Contacts slots 5 and 6, so these values
    ''' index only a full Documents block, such as Projects slots 30-34.
    ''' </summary>
    Public Enum DocumentsPrivilege
        delete
        link_files
        restricted
        secure
        show
    End Enum
    Public Enum DrawingPrivilege
        assign_contacts
        assign_docs
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    ''' <summary>
    ''' The Notes branch of gf_getSecurity indexes by these values, so inserting or reordering a
    ''' member, or adding a new note code in the database, changes which slot each member reads.
    ''' </summary>
    Public Enum NotePrivilege
        assign_contacts
        assign_docs
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    ''' <summary>
    ''' Being in code order, these five codes fill Projects slots 64-68 as complete, create, delete,
    ''' edit and edit_team.
    ''' </summary>
    Public Enum ProjectChecklistPrivilege
        complete
        create
        delete
        edit
        edit_team
    End Enum
    Public Enum RFIPrivilege
        assign_contacts
        assign_docs
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum ReportPrivilege
        edit
        export
        save
        share
        view_shared
    End Enum
    ''' <summary>
    ''' accounting feeds Session("SecAccessAccounting") through gf_GetOneSecurity, which matches by
    ''' code text, so its position here does not matter for that lookup.
    ''' </summary>
    Public Enum SystemPrivilege
        accounting
        preferences
        support
    End Enum
    ''' <summary>
    ''' The thirty members are in code order and fill Projects slots 0-29, so a ProjectPrivilege
    ''' value indexes its slot there when every code has a row.
    ''' </summary>
    Public Enum ProjectPrivilege
        access_billing
        access_billing_budget
        access_billing_invoices
        access_billing_option
        access_billing_transaction
        access_general_quickview
        assign_users
        create
        create_folder
        create_job_code
        create_phase
        create_task
        delete
        delete_job_code
        delete_phase
        delete_task
        duplicate
        edit_details
        edit_job_code
        edit_job_code_rate
        edit_phase
        edit_project_number
        edit_task
        edit_team
        edit_team_rate
        publish
        reassign_contact
        view_charts
        view_notes
        view_rate
    End Enum
    ''' <summary>
    ''' The twenty members are in code order. They fill Projects slots 82-101, and in the Time &amp;
    ''' Expense branch each entry also carries its code text.
    ''' </summary>
    Public Enum TimeExpensePrivilege
        change_phase_code
        delete
        delete_all
        delete_list
        edit_all
        edit_charge
        edit_cost
        edit_rate
        edit_tax
        edit_team
        mark_apply_markup
        mark_approved
        mark_billed
        mark_paid_out
        mark_reimbursable
        mark_unbilled
        no_change
        view_all
        view_hours_all
        view_values
    End Enum
    Public Enum SubmittalPrivilege
        assign_contacts
        assign_docs
        change_status
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        delete_status
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum ChartPrivilege
        edit_charts
        use_charts
    End Enum
End Class

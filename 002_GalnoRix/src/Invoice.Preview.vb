' Produces invoice previews for the web session. For one invoice, it either streams a stored
' legacy file or chooses a report template and output format and loads the report. For a batch, it
' groups the selected invoices by template and renders each group once, in its own browser window.
' Both methods take the connection from Session("cnGlobal") and rely on client and mode keys. They
' leave keys such as "ViewOption", "CalledFrom" and "InvoicePDF" in the session for the report
' viewer page. Invoice numbers are built into SQL text with each single quote doubled.
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Partial Public Class Invoice

#Region "Enum"
    ''' <summary>
    ''' Numeric codes for a deleted (0) or finalized (1) invoice action.
    ''' </summary>
    Enum Action
        Deleted = 0
        Finalized = 1
    End Enum

#End Region

#Region "Fields"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns False only when no invoice_options row exists for the invoice. It returns True after
    ''' a legacy file is sent or after the report is loaded. pIsEmail forces the EMAIL view option,
    ''' and pEmailString is passed through to Load_report.
    ''' </summary>
    Public Shared Function gf_PreviewInvoice(ByVal pInvNo As String, Optional ByVal pIsEmail As Boolean = False, Optional ByVal pEmailString As String = "") As Boolean
        Dim rpt As New report
        Dim l_string_sql As String
        Dim l_ds_View_temp As New DataTable
        Dim l_string_temp As String
        Dim pgShow As New System.Web.UI.Page
        Dim draftDir As String
        Dim IsDetailDraft, IsDraft As Boolean
        ' The current handler replaces the Page created in the declaration. The conversion is
        ' implicit, so the request must be handled by a Page for this assignment to succeed.
        pgShow = HttpContext.Current.Handler

        ' These keys are written before any lookup, so the viewer sees the invoice number even
        ' when the method returns early.
        With HttpContext.Current
            .Session("Temp_InvNum") = pInvNo
            .Session("IR_InvNum") = pInvNo
            .Session("ViewOption") = "VIEWER"
            .Session("CalledFrom") = "Invoices"
        End With

        'grab from invoice table first
        l_string_sql = "select invoice_filename, is_legacy_invoice, project_number,flag_finalized,flag_draft from invoice WHERE "
        ' Doubling quotes keeps an apostrophe inside the literal: an invoice number O'1 becomes
        ' 'O''1'.
        l_string_sql += "invoice_number='" & Replace(pInvNo, "'", "''") & "'"
        l_ds_View_temp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), l_string_sql)

        'invoice history sets the invoice_filename field if the invoice is too old to be generated.
        If Not l_ds_View_temp Is Nothing AndAlso l_ds_View_temp.Rows.Count <> 0 AndAlso l_ds_View_temp.Rows(0)("is_legacy_invoice").ToString = "1" Then
            'we found the filename on the invoice table
            'let's get the drafts/finalized directory
            Dim linvoice_filename As String = l_ds_View_temp.Rows(0)("invoice_filename").ToString
            ' The subfolder comes from the flags. When both are "1", Drafts wins because it is
            ' checked second. When neither is set, draftDir stays Nothing and is treated as empty
            ' in the concatenation below.
            If l_ds_View_temp.Rows(0)("flag_finalized").ToString = "1" Then
                draftDir = "\Finalized\" & l_ds_View_temp.Rows(0)("project_number").ToString & "\"
            End If

            If l_ds_View_temp.Rows(0)("flag_draft").ToString = "1" Then
                draftDir = "\Drafts\"
            End If

            ' Only the first invoice_defaults row is used for the storage roots.
            l_string_sql = "SELECT invoices_path_pc, invoices_path_mac FROM invoice_defaults"
            l_ds_View_temp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), l_string_sql)

            If Not l_ds_View_temp Is Nothing AndAlso l_ds_View_temp.Rows.Count > 0 Then
                'let's check the pc path first
                Dim subDir As String = draftDir
                ' The PC path is root, subfolder and file name joined directly. For example, root
                ' "D:\Inv", finalized project "P1" and file "a.pdf" give
                ' "D:\Inv\Finalized\P1\a.pdf".
                draftDir = l_ds_View_temp.Rows(0)("invoices_path_pc").ToString & subDir & linvoice_filename

                If draftDir <> "" Then
                    ' A file found on the PC path is used, and the Mac path is not tried.
                    If New FileInfo(draftDir).Exists Then
                        linvoice_filename = draftDir
                    Else
                        'file not choosing pc path, look for mac path instead
                        draftDir = l_ds_View_temp.Rows(0)("invoices_path_mac").ToString.Replace("/", "\") & If(String.IsNullOrEmpty(subDir), "\", subDir) & linvoice_filename
                        ' The Mac root has its slashes turned into backslashes. A lone backslash
                        ' is added when there is no subfolder, so "/Vol/inv" with "a.pdf" becomes
                        ' "\Vol\inv\a.pdf".
                        If New FileInfo(draftDir).Exists Then
                            linvoice_filename = draftDir
                        Else
                            ' Clearing the name makes the check below skip the download, so
                            ' control falls through to generating the report.
                            linvoice_filename = ""
                        End If
                    End If
                End If

                If linvoice_filename <> "" Then
                    ' The stored file is sent through the current page, and the function returns
                    ' before any view option or report path is set.
                    Document.gf_DownloadFile(pgShow, linvoice_filename, "")
                    gf_PreviewInvoice = True
                    Exit Function
                End If
            End If
        End If

        'invoice_filename was null or we can't find the file, let's generate the pdf using the latest finalized information
        'To resolve the issue charges are getting added in the draft when end client files an additional invoice for a project.

        l_string_sql = "select PB.invoice_output, file_name, is_invoice, flag_include_statement, P.project_number, P.project_id, " &
                   "ALT.alt_file_name, ALT.alt_is_invoice from " &
                   "invoice_options PB LEFT JOIN pref_document_template PDT " &
                   "ON PB.invoice_report=PDT.pref_document_template_id INNER JOIN project P ON PB.project_id=P.project_id " &
                   "LEFT JOIN (SELECT TOP 1 [file_name] As alt_file_name, is_invoice As alt_is_invoice FROM pref_document_template WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND (is_invoice = 1 OR is_invoice = 2) AND ISNULL([is_system_folder],0) <> 1) ALT ON 1 = 1 " &
                   "where PB.project_id=(select top(1) project_id from invoice where invoice_number='" & Replace(pInvNo, "'", "''") & "') AND PB.invoice_id = " &
                   "(SELECT invoice_id FROM invoice WHERE invoice_number = '" & Replace(pInvNo, "'", "''") & "')"

        ' The row holds the invoice's options, its template through a LEFT JOIN (file_name and
        ' is_invoice may be empty), and a fallback template (alt_*) joined on 1 = 1. That fallback
        ' is one non-system type 1 or 2 template for the client, picked by TOP 1.
        l_ds_View_temp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_string_sql)

        ' Without an options row there is nothing to render, so the caller gets False.
        If l_ds_View_temp Is Nothing OrElse l_ds_View_temp.Rows.Count = 0 Then
            gf_PreviewInvoice = False
            Exit Function
        End If

        'Write this to check for Null fields
        'This happens when the control is first initialized and values not yet selected.
        If l_ds_View_temp.Rows(0)("invoice_output").ToString = "" Then
            ' With no output chosen yet, the first non-system template with is_invoice = 1 for the
            ' client becomes the project's default.
            l_string_sql = "SELECT TOP 1 pref_document_template_id FROM pref_document_template WHERE ol_client_id = " &
                            HttpContext.Current.Session("gs_ol_client") & " AND (is_invoice = 1) AND ISNULL([is_system_folder],0) <> 1"

            l_string_temp = gf_ExecuteQueryScalar(l_string_sql, (HttpContext.Current.Session("cnGlobal")))

            'Update project_bill set invoice_report with the default template.
            If l_string_temp <> "" Then
                ' The default is saved to project_bill. The row already read is not reloaded, so
                ' this call still uses the values fetched above.
                l_string_sql = "UPDATE project_bill SET invoice_report = '" & l_string_temp & "' WHERE project_id = '" &
                    l_ds_View_temp.Rows(0).Item("project_id").ToString() & "'"

                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), l_string_sql)
            End If
        End If

        'Output type.  0 for PDF, 1 for RTF.  If empty, default to 1.
        l_string_temp = l_ds_View_temp.Rows(0)("invoice_output").ToString
        ' "0" maps to PDF and "1" to RTF; any other number maps to VIEWER. Empty or non-numeric
        ' text leaves sViewOption as the report object already had it.
        If IsNumeric(l_string_temp) Then
            If l_string_temp = "0" Then
                rpt.sViewOption = "PDF"
                HttpContext.Current.Session("ViewOption") = "PDF"
            Else
                If l_string_temp = "1" Then
                    rpt.sViewOption = "RTF"
                    HttpContext.Current.Session("ViewOption") = "RTF"
                Else
                    rpt.sViewOption = "VIEWER"
                    HttpContext.Current.Session("ViewOption") = "VIEWER"
                End If
            End If
        End If
        ' Added  To set the Download Report as PDF Format since the report viewer opens if the option is set to Crystal
        If rpt.sViewOption = "VIEWER" OrElse rpt.sViewOption = "" Then
            ' VIEWER or an empty option ends as PDF, so an invoice_output of "5" is finally shown
            ' as PDF.
            rpt.sViewOption = "PDF"
            HttpContext.Current.Session("ViewOption") = "PDF"
        End If

        If pIsEmail = True Then
            ' Email is applied last and overrides every format chosen above.
            rpt.sViewOption = "EMAIL"
            HttpContext.Current.Session("ViewOption") = "EMAIL"
        End If

        ' is_invoice "2" marks a custom template. This value stays in l_string_temp and decides
        ' the folder in the path branches below.
        l_string_temp = l_ds_View_temp.Rows(0)("is_invoice").ToString
        ' get the custom reports from the custom report folder
        HttpContext.Current.Session("isCustomInvoice") = False
        HttpContext.Current.Session("isCustomReport") = "False"
        ' These paths are always replaced by the branch after the draft lookup. The lasting effect
        ' here is the isCustomInvoice flag in HOST mode.
        If l_string_temp = "2" Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                HttpContext.Current.Session("isCustomInvoice") = True
                ' In HOST mode custom templates live under the upload root, per database:
                ' UPLOADPATH + DBID + "\Custom Reports\" + name + ".rpc".
                rpt.ReportPath = HttpContext.Current.Session("UPLOADPATH") + HttpContext.Current.Session("DBID") + "\" + "Custom Reports\" & l_ds_View_temp.Rows(0)("file_name").ToString & ".rpc"
            Else
                rpt.ReportPath = "..\ReportCenter\Reports\Custom\" & l_ds_View_temp.Rows(0)("file_name").ToString & ".rpc"
            End If
        Else
            'Check for file extension:
            Try
                ' Contains is used, not EndsWith, so the extension may appear anywhere in the
                ' name. ".RTF" is tested before ".RPC".
                Dim _strFile As String = l_ds_View_temp.Rows(0)("file_name").ToString.ToUpper()
                'Let's check if the file name ends with ".RTF" or ".RPC". (As of 5/30/2008 these ARE the only two valid extensions.)
                Dim _intFileExtType As Integer = 0          '0 = none, 1 = .RTF, 2 = .RPC
                If (_strFile.Contains(".RTF")) Then
                    _intFileExtType = 1
                ElseIf (_strFile.Contains(".RPC")) Then
                    _intFileExtType = 2
                End If

                ' The stored name and the in-memory row both lose the extension, so ".rpc" is
                ' appended only once later. For example, "Inv.rtf" becomes "INV". The names are
                ' left uppercased.
                If _intFileExtType <> 0 Then
                    Dim _strFileName As String = l_ds_View_temp.Rows(0)("file_name").ToString.ToUpper()
                    Dim _strFileExt As String = ""

                    If _intFileExtType = 1 Then
                        _strFileExt = ".RTF"
                    ElseIf _intFileExtType = 2 Then
                        _strFileExt = ".RPC"
                    End If

                    'Now Update the table to remove any extension from the file name (double extensions may have been added.)
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "update pref_document_template set file_name=REPLACE(upper(file_name),'" & _strFileExt & "','') where UPPER(file_name) ='" & Replace(_strFileName, "'", "''") & "'")

                    'Finally, let's replace the file name with the extension removed.
                    l_ds_View_temp.Rows(0)("file_name") = _strFileName.Replace(_strFileExt, "")

                End If
            Catch ex As Exception
                'Oh well, we tried.  Just don't remove any extension and do nothing.
            End Try
        End If

        Dim Ds_view As DataTable = New DataTable
        l_string_sql = "select ISNULL(flag_draft,0) AS flag_draft, ISNULL(flag_DetailedDraft,0) AS flag_DetailedDraft from invoice WHERE " _
                                & "invoice_number='" & Replace(pInvNo, "'", "''") & "'"
        ' The flags are wrapped in ISNULL, so each comes back as 0 or 1.
        Ds_view = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), l_string_sql)
        If Not Ds_view Is Nothing AndAlso Ds_view.Rows.Count <> 0 Then
            ' The strings "1" and "0" convert to True and False. When no row is found, both flags
            ' stay False.
            IsDraft = Ds_view.Rows(0)("flag_draft").ToString
            IsDetailDraft = Ds_view.Rows(0)("flag_DetailedDraft").ToString
        End If
        ' The detailed layout is used only for an invoice that is both a draft and a detailed
        ' draft, and only when its template is named INVOICE TYPE A or B, compared
        ' case-insensitively.
        If IsDraft = True And IsDetailDraft = True And (l_ds_View_temp.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE A" Or l_ds_View_temp.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE B") Then
            If l_ds_View_temp.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE A" Then
                rpt.ReportPath = "..\ReportCenter\Reports\Invoice Type A Detailed.rpc"
            ElseIf l_ds_View_temp.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE B" Then
                rpt.ReportPath = "..\ReportCenter\Reports\Invoice Type B Detailed.rpc"
            End If
        ElseIf HttpContext.Current.Session("Mode") = "HOST" Then 'Multidb changes

            ' l_string_temp still holds is_invoice from the line "l_string_temp = ...is_invoice"
            ' above. An empty file_name means the LEFT JOIN found no template, so the first
            ' non-system invoice template (alt_file_name) is used instead, from the folder of its
            ' own type (alt_is_invoice).
            If l_ds_View_temp.Rows(0)("file_name").ToString = String.Empty Then
                ' The fallback template's own type decides between the custom upload folder and
                ' the standard folder.
                If l_ds_View_temp.Rows(0)("alt_is_invoice").ToString = "2" Then
                    rpt.ReportPath = HttpContext.Current.Session("UPLOADPATH") + HttpContext.Current.Session("DBID") + "\" + "Custom Reports\" & l_ds_View_temp.Rows(0)("alt_file_name").ToString & ".rpc"
                Else
                    rpt.ReportPath = "..\ReportCenter\Reports\" & l_ds_View_temp.Rows(0)("alt_file_name").ToString & ".rpc"
                End If
            Else
                ' A type "2" template is read from the database's custom folder. Every other type
                ' comes from the shared Reports folder.
                If l_string_temp = "2" Then
                    rpt.ReportPath = HttpContext.Current.Session("UPLOADPATH") + HttpContext.Current.Session("DBID") + "\" + "Custom Reports\" & l_ds_View_temp.Rows(0)("file_name").ToString & ".rpc"
                Else
                    rpt.ReportPath = "..\ReportCenter\Reports\" & l_ds_View_temp.Rows(0)("file_name").ToString & ".rpc"
                End If
            End If
        Else

            ' Outside HOST mode, custom templates sit in the relative Custom subfolder instead of
            ' the upload root.
            If l_ds_View_temp.Rows(0)("file_name").ToString = String.Empty Then
                If l_ds_View_temp.Rows(0)("alt_is_invoice").ToString = "2" Then
                    rpt.ReportPath = "..\ReportCenter\Reports\Custom\" & l_ds_View_temp.Rows(0)("alt_file_name").ToString & ".rpc"
                Else
                    rpt.ReportPath = "..\ReportCenter\Reports\" & l_ds_View_temp.Rows(0)("alt_file_name").ToString & ".rpc"
                End If
            Else
                If l_string_temp = "2" Then
                    rpt.ReportPath = "..\ReportCenter\Reports\Custom\" & l_ds_View_temp.Rows(0)("file_name").ToString & ".rpc"
                Else

                    rpt.ReportPath = "..\ReportCenter\Reports\" & l_ds_View_temp.Rows(0)("file_name").ToString & ".rpc"
                End If
            End If

        End If
        HttpContext.Current.Session("CalledFrom") = "Invoices"

        ' Loads the report with no record filter, passing the email string. The rendered document
        ' is then kept under Session("InvoicePDF").
        rpt.Load_report(Nothing, 0, Nothing, Nothing, False, Nothing, True, "", "", pEmailString, "")

        HttpContext.Current.Session("InvoicePDF") = rpt.RptDoc_view_report

        'Now Lets add the Invoice Statement if needed
        l_string_temp = l_ds_View_temp.Rows(0).Item("flag_include_statement") & ""
        ' Appending "" turns a DBNull flag into "", so only a stored "1" adds the statement.
        If l_string_temp = "1" Then
            Dim prefname As String = "Invoice Statement"
            ' The integer 0 is stored as the string "0".
            Dim lsOutputFormat As String = 0
            ' This selection formula picks the project's other invoices. For project "P1" and
            ' invoice "I9" it reads {Report_DataTable.PROJNO}="P1" And {Report_DataTable.INVNO} <>
            ' "I9".
            Dim lsMilestoneFilter As String = "{Report_DataTable.PROJNO}=" & Chr(34) & l_ds_View_temp.Rows(0).Item("project_number").ToString & Chr(34) & " And {Report_DataTable.INVNO} <> " & Chr(34) & pInvNo & Chr(34)
            ' The statement report is looked up under the session key "ReportDocument_Invoice
            ' Statement".
            Dim l_string_cnt As String = "ReportDocument_" & prefname
            pgShow = New System.Web.UI.Page
            pgShow = HttpContext.Current.Handler

            'Create the report
            If report.PrintReport(prefname, lsOutputFormat, lsMilestoneFilter, Nothing, Nothing, Nothing, False, "", "") = String.Empty Then

                HttpContext.Current.Session("CalledFrom") = "Invoices"
                'New modified code to display in the current browser window
                HttpContext.Current.Session("ViewOption") = rpt.sViewOption
                ' The viewer URL and its parameters are stored only when the statement document
                ' exists in the session. A caller can then open it in a separate window.
                If HttpContext.Current.Session(l_string_cnt) IsNot Nothing Then
                    Dim reportParams As String = "CalledFrom=REPORTS^"
                    reportParams += "ViewOption=PDF"

                    Dim reportSession = "../ReportCenter/ReportCenter/ReportView.aspx?SessionName=" & HttpUtility.UrlEncode(l_string_cnt) & "*Test2*status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1*width=1000"
                    HttpContext.Current.Session("isInvoiceStatement") = reportSession
                    HttpContext.Current.Session("isInvoiceStatementSession") = reportParams


                End If
            End If
        End If
        ' True is returned even when the statement was not produced.
        Return True
    End Function

    ' Purpose :   Prints the Bulk Invoices to the client machine in PDF format
    Public Shared Function gf_BulkPreviewInvoice(ByVal pInvNo() As String) As Boolean
        ' Renders a set of invoices as PDFs, one report per template, and registers one
        ' window-opening script per rendered group. It returns False when either query finds no
        ' rows.
        Dim rpt As New report
        Dim l_string_sql As String
        Dim l_ds_View_temp As DataTable = New DataTable
        Dim l_string_cnt As String = Nothing
        Dim l_deteaildraft As Boolean = False
        Dim count As Integer
        Dim pgShow As New System.Web.UI.Page

        ' Every window script is registered on this page, so the current handler must be a Page.
        pgShow = HttpContext.Current.Handler
        With HttpContext.Current
            .Session("CalledFrom") = "Invoices"
            ' BULKINVOICE tells the viewer that the batch keys InvoicePDF1, InvoicePDF2 and so on
            ' are in use.
            .Session("BULKINVOICE") = "True"
        End With
        rpt.sViewOption = "PDF"
        HttpContext.Current.Session("ViewOption") = "PDF"
        ' Builds an IN list from the non-Nothing entries: {"A1", Nothing, "B'2"} becomes
        ' 'A1','B''2'.
        For count = 0 To pInvNo.Length - 1
            If Not pInvNo(count) Is Nothing Then
                l_string_cnt = l_string_cnt & "'" & pInvNo(count).Replace("'", "''") & "',"
            End If
        Next
        ' Drops the trailing comma. At least one entry must be non-Nothing, or l_string_cnt is
        ' still Nothing at this call.
        l_string_cnt = l_string_cnt.Substring(0, l_string_cnt.Length - 1)
        Dim filterRows As DataRow()

        'Get enough data to know which invoice reports we will be viewing.
        l_string_sql = "SELECT DISTINCT IO.invoice_report, CASE WHEN I.flag_DetailedDraft = 1 AND file_name = 'INVOICE TYPE A' THEN  'INVOICE TYPE A DETAILED' ELSE CASE WHEN I.flag_DetailedDraft = 1 AND file_name = 'INVOICE TYPE B' THEN  'INVOICE TYPE B DETAILED' ELSE file_name END END AS file_name,is_invoice, 1 As RowSel from invoice_options IO " &
                       "INNER JOIN invoice I ON I.invoice_id = IO.invoice_id " &
                       "INNER JOIN pref_document_template PDT " &
                       "ON IO.invoice_report = PDT.pref_document_template_id"
        ' Lists the distinct templates used by invoice options across all invoices, not just the
        ' selected ones. A detailed-draft invoice on an A or B template is listed under its
        ' DETAILED name.
        l_ds_View_temp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_string_sql)

        If l_ds_View_temp Is Nothing OrElse l_ds_View_temp.Rows.Count = 0 Then
            gf_BulkPreviewInvoice = False
            Exit Function
        Else
            ' RowSel is the constant 1, so every template row is selected.
            filterRows = l_ds_View_temp.Select("RowSel=1")
        End If

        ' Fetches one row per selected invoice. SHOWDETAIL is set only when the invoice is both a
        ' draft and a detailed draft.
        l_string_sql = "SELECT invoice_report, flag_include_statement, invoice_number, " &
                       "CASE WHEN flag_draft = 1 AND flag_DetailedDraft = 1 THEN 'SHOWDETAIL' " &
                            "ELSE 'DONOTSHOWDETAIL' END AS SHOWDETAIL " &
                       "FROM invoice_options PB " &
                       "INNER JOIN invoice I ON PB.invoice_id = I.invoice_id " &
                       "WHERE I.invoice_number IN (" & l_string_cnt & ")"

        l_ds_View_temp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_string_sql)

        If l_ds_View_temp Is Nothing OrElse l_ds_View_temp.Rows.Count = 0 Then
            gf_BulkPreviewInvoice = False
            Exit Function
        End If

        ' Clone copies the schema without rows, so tempdt holds rows in the caller's order.
        Dim tempdt As DataTable = l_ds_View_temp.Clone


        For cnt As Integer = 0 To pInvNo.Length - 1
            If pInvNo(cnt) Is Nothing Or pInvNo(cnt) = "" Then Continue For


            ' First() needs a matching row for each non-empty number passed in. A number listed
            ' twice is imported twice.
            Dim dr As DataRow = l_ds_View_temp.Select("invoice_number = '" & pInvNo(cnt).Replace("'", "''") & "'").First()
            tempdt.ImportRow(dr)

        Next

        ' Each template row chooses its invoices. Plain A and B take only non-detailed invoices,
        ' the DETAILED names take only detailed ones, and any other template takes every invoice
        ' using it.
        For Each dr As DataRow In filterRows
            Dim filterDatatable As DataRow()
            If dr("file_name").ToString.ToUpper = "INVOICE TYPE A" Then
                filterDatatable = tempdt.Select("invoice_report = '" & dr("invoice_report").ToString() & "' AND SHOWDETAIL = 'DONOTSHOWDETAIL'")
                l_deteaildraft = False
            ElseIf dr("file_name").ToString.ToUpper = "INVOICE TYPE B" Then
                filterDatatable = tempdt.Select("invoice_report = '" & dr("invoice_report").ToString() & "' " & " AND SHOWDETAIL = 'DONOTSHOWDETAIL'")
                l_deteaildraft = False
            ElseIf dr("file_name").ToString.ToUpper = "INVOICE TYPE A DETAILED" Then
                filterDatatable = tempdt.Select("invoice_report = '" & dr("invoice_report").ToString() & "' AND SHOWDETAIL = 'SHOWDETAIL'")
                l_deteaildraft = True
            ElseIf dr("file_name").ToString.ToUpper = "INVOICE TYPE B DETAILED" Then
                filterDatatable = tempdt.Select("invoice_report = '" & dr("invoice_report").ToString() & "' AND SHOWDETAIL = 'SHOWDETAIL'")
                l_deteaildraft = True
            Else
                filterDatatable = tempdt.Select("invoice_report = '" & dr("invoice_report").ToString() & "'")
                l_deteaildraft = False
            End If


            Dim lsReportFilter As String = ""
            Dim ls As Long = 1
            Dim InvoicesImplicated As String = ""

            ' For invoices I1 and I2 the filter becomes {invoice.invoice_number}="I1" OR
            ' {invoice.invoice_number}="I2". The implicated list becomes "1_I1*1 ,2_I2*2 ,".
            For Each dr2 As DataRow In filterDatatable

                If Not lsReportFilter = String.Empty Then lsReportFilter &= " OR "
                lsReportFilter = lsReportFilter & "{invoice.invoice_number}=" & Chr(34) & dr2("invoice_number") & Chr(34)
                InvoicesImplicated += ls & "_" & dr2("invoice_number") & "*" & ls & " ,"
                ls = ls + 1

            Next

            ' Groups with no selected invoices are skipped, since the template list covers
            ' invoices outside the selection.
            If Not lsReportFilter = String.Empty Then
                ' A custom template path follows the same HOST and relative folder rules as the
                ' single-invoice preview.
                If dr("is_invoice").ToString = "2" Then
                    If HttpContext.Current.Session("Mode") = "HOST" Then

                        HttpContext.Current.Session("isCustomInvoice") = True
                        rpt.ReportPath = HttpContext.Current.Session("UPLOADPATH") + HttpContext.Current.Session("DBID") + "\" + "Custom Reports\" & dr("file_name").ToString & ".rpc"
                    Else

                        rpt.ReportPath = "..\ReportCenter\Reports\Custom\" & dr("file_name").ToString & ".rpc"
                    End If
                Else

                    rpt.ReportPath = "..\ReportCenter\Reports\" & dr("file_name").ToString & ".rpc"

                    If l_deteaildraft = True And (dr("file_name").ToString.ToUpper = "INVOICE TYPE A" Or dr("file_name").ToString.ToUpper = "INVOICE TYPE B") Then
                        If dr("file_name").ToString.ToUpper = "INVOICE TYPE A" Then
                            rpt.ReportPath = "..\ReportCenter\Reports\Invoice Type A Detailed.rpc"
                        ElseIf dr("file_name").ToString.ToUpper = "INVOICE TYPE B" Then
                            rpt.ReportPath = "..\ReportCenter\Reports\Invoice Type B Detailed.rpc"
                        End If
                    End If

                End If
                ' Removes the last comma, leaving "1_I1*1 ,2_I2*2 " in the example above.
                InvoicesImplicated = InvoicesImplicated.Substring(0, InvoicesImplicated.Length - 1)
                ' One report is loaded per template, filtered to that group's invoices.
                rpt.Load_report(lsReportFilter, 0, Nothing, Nothing, False, Nothing, True, "", "", "", InvoicesImplicated)

                ' A local declared without an initializer inside a VB loop keeps its value between
                ' passes. The counter therefore numbers the rendered groups 1, 2, 3 and so on.
                Dim intSessionCounter As Integer
                intSessionCounter += 1
                ' Each group's document gets its own key, InvoicePDF1, InvoicePDF2 and so on, so
                ' later groups do not overwrite earlier ones.
                HttpContext.Current.Session("InvoicePDF" & intSessionCounter) = rpt.RptDoc_view_report
                ' The script key and window name include the counter. A repeated key would be
                ' ignored, and a shared window name would reuse one window.
                pgShow.ClientScript.RegisterClientScriptBlock(GetType(Reports), "MyWin" & intSessionCounter,
                  "<script language=Javascript>window.open('../ReportCenter/ReportCenter/Reportview.aspx?SessionName=" & intSessionCounter.ToString & "&BULKINVOICE=TRUE','Test" & intSessionCounter.ToString & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            End If
        Next
        ' True is returned even when no group had any selected invoices.
        Return True
    End Function

#End Region

End Class

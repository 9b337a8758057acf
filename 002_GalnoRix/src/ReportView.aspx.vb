' Shows a Crystal report kept in session. It either binds the report to the viewer or sends the
' browser to a path under ../ReportExport built from the report's file name. Page_Load stops
' requests whose session ID check fails, handles a closing request by releasing one archived
' report, configures the viewer toolbar, and then branches on the session values CalledFrom and
' ViewOption. Each report shown is appended to the session ArrayList ReportObjects, and its index
' is written to lblReportIndex so that the viewer's Navigate and Refresh handlers can rebind to
' it. InitCrystalViewer loads an invoice template from disk and sets its record selection formula
' for the billing callers.
Imports System.Web
Imports System.Web.UI
Imports System.IO

Partial Public Class ReportView
    Inherits System.Web.UI.Page
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' For non-invoice callers in viewer mode, the report is looked up under the session key
        ' named by the SessionName query value. Binding it in Init gives the viewer a source
        ' before Load runs.
        If Session("CalledFrom") <> "Invoices" AndAlso Session("ViewOption") = "VIEWER" Then
            Me.CrystalReportViewer1.ReportSource = CType(Session(Request.QueryString("SessionName")), CrystalDecisions.CrystalReports.Engine.ReportDocument)
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") has to match the current SessionID. If it doesn't, the expiry message is
        ' written and Response.End stops the rest of the page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' This comparison uses a forward slash, while InitCrystalViewer tests
        ' "Billing\InvReview.aspx" and "Billing\BR.aspx" with backslashes. Only the exact strings
        ' written here select each branch.
        If Session("CalledFrom") = "Billing/InvReview.aspx" Then
            InitCrystalViewer()
        End If

        ' A request carrying IsClosing only releases the archived report at index ID and closes
        ' the window. The slot is set to Nothing rather than removed, so the indexes other pages
        ' hold in lblReportIndex still point at the same entries.
        If Not Request.QueryString("IsClosing") Is Nothing Then
            Try
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportView), "ExpWinScript", "<script language=Javascript> window.close();</script>")
                Dim ls_ReportIndex As String = Request("ID")
                Dim ReportObject As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                Dim _newArray As New ArrayList
                _newArray = CType(Session("ReportObjects"), ArrayList)
                ReportObject = _newArray(CType(ls_ReportIndex, Integer))
                If Not (ReportObject Is Nothing) Then
                    ReportObject.Close()
                    ReportObject.Dispose()
                End If
                _newArray(CType(ls_ReportIndex, Integer)) = Nothing
                Session("ReportObjects") = _newArray
                CrystalReportViewer1.Dispose()


            Catch
                CrystalReportViewer1.Dispose()
            End Try
            Exit Sub
        End If

        CrystalReportViewer1.DisplayToolbar = True
        CrystalReportViewer1.HasPrintButton = True
        ' The security lookup runs once per session and is then reused. The export button is shown
        ' only when element 1 of that result is "1".
        If Session("ReportSec") Is Nothing Then
            Session("ReportSec") = ArchiOffice.Security.gf_getSecurity(ArchiOffice.Security.SecModules.Reports)
        End If

        If Session("ReportSec")(1) = "1" Then
            CrystalReportViewer1.HasExportButton = True
        Else
            CrystalReportViewer1.HasExportButton = False
        End If
        CrystalReportViewer1.HasDrillUpButton = True
        CrystalReportViewer1.HasDrilldownTabs = True
        CrystalReportViewer1.HasRefreshButton = True
        CrystalReportViewer1.HasSearchButton = True
        CrystalReportViewer1.HasGotoPageButton = True
        CrystalReportViewer1.HasPageNavigationButtons = True
        CrystalReportViewer1.HasZoomFactorList = True
        CrystalReportViewer1.DisplayStatusbar = True
        CrystalReportViewer1.EnableDrillDown = True
        CrystalReportViewer1.Zoom(100)
        CrystalReportViewer1.ToolPanelView = CrystalDecisions.Web.ToolPanelViewType.None
        If (Session("CalledFrom") = "Invoices") Then
            Dim _crReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim _queryIndex As String
            ' Only a numeric SessionName becomes the suffix of the "InvoicePDF" session key.
            ' Anything else leaves the suffix empty, so the key is plain "InvoicePDF".
            If Not (Request.QueryString("SessionName") Is Nothing) AndAlso IsNumeric(Request.QueryString("SessionName")) Then
                _queryIndex = Request.QueryString("SessionName")
            Else
                _queryIndex = ""
            End If
            If Not Request.QueryString("BULKINVOICE") Is Nothing Then
                Session("BULKINVOICE") = "True"
            Else
                Session("BULKINVOICE") = Nothing
            End If
            Dim _invNum As String
            If Not (Session("IR_InvNum") Is Nothing) Then
                ' The angle brackets are stripped from the invoice number before it becomes part
                ' of a file name.
                _invNum = (HttpContext.Current.Session("IR_InvNum").ToString()).Replace("<", "")
                _invNum = _invNum.Replace(">", "")
            End If
            Dim _orderNum As String = gf_ExecuteQueryScalar("SELECT [Project_Number] FROM [Project] WHERE [Project_ID] = (SELECT TOP 1 project_ID FROM invoice WHERE invoice_number='" & Replace(CStr(HttpContext.Current.Session("IR_InvNum")), "'", "''") & "')", HttpContext.Current.Session("cnGlobal"))
            ' The project number is prefixed only outside viewer mode. For example, order "P100"
            ' and invoice "42" give "P100_Inv42". A Nothing result counts as empty in the VB
            ' string comparison, so the prefix is skipped.
            If Not IsNothing(_orderNum) And _orderNum <> "" And Session("ViewOption") <> "VIEWER" Then
                _invNum = _orderNum & "_Inv" & _invNum
            End If
            Select Case Session("ViewOption")
                Case "PDF"
                    Response.Clear()
                    Response.ContentType = "Application/pdf"
                    ' For PDF and RTF, the method below ends in Response.Redirect to the export
                    ' path.
                    fp_sanitizeReportInvoiceViewerPaths(_invNum, _queryIndex)
                Case "RTF"
                    Response.Clear()
                    Response.ContentType = "Application/rtf"
                    fp_sanitizeReportInvoiceViewerPaths(_invNum, _queryIndex)

                Case Else
                    ' If the invoice document is no longer in session, fp_ReLinkReport rebinds
                    ' from the archive using the index in lblReportIndex.
                    _crReportDocument = Session("InvoicePDF" & _queryIndex)
                    If (_crReportDocument Is Nothing) Then
                        fp_ReLinkReport()
                    Else
                        Me.CrystalReportViewer1.ReportSource = CType(HttpContext.Current.Session("InvoicePDF" & _queryIndex), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                        ' Copying the document to currentReport lets the lost-connection check and
                        ' the first-load archive step below pick it up.
                        Session("currentReport") = Session("InvoicePDF" & _queryIndex)
                    End If
            End Select
            Session.Remove("InvoicePDF" & _queryIndex)
        Else
            Select Case Session("ViewOption")
                Case "PDF"
                    Response.Clear()
                    Response.ContentType = "Application/pdf"
                    fp_sanitizeReportInvoiceViewerPaths()
                ' Nothing is done here because Page_Init has already bound the viewer for this
                ' case.
                Case "VIEWER"

                Case "RTF"
                    Response.Clear()
                    Response.ContentType = "Application/rtf"
                    fp_sanitizeReportInvoiceViewerPaths()
                Case "EXPORT"
                    Response.Clear()
                    Response.ContentType = "Application/xls"
                    Dim s As String = ""
                    ' A local empty string is passed because the second parameter is ByRef and
                    ' needs a variable. The call then runs with the defaults for both parameters.
                    fp_sanitizeReportInvoiceViewerPaths(s)
            End Select
        End If
        If Not (Session("currentReport")) Is Nothing Then
            ' A currentReport whose ReportSource is Nothing can't be shown. The user gets an
            ' alert, the viewer is disposed, and Load stops before anything is archived.
            If CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).ReportSource Is Nothing Then
                Dim _msg As String = "This Page has lost the report connection." + "Please enable downloads in your browser\'s security settings and try again."
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportView), _
                          "InfoAlert", _
                          "<script language=Javascript> alert('" + _msg + "');</script>")
                CrystalReportViewer1.Dispose()
                Exit Sub
            End If
        End If

        If Not Page.IsPostBack Then

            ' On the first load only, the report is appended to ReportObjects, with currentReport
            ' preferred over crReportDocument. Postbacks reuse the index already stored in
            ' lblReportIndex.
            If Not Session("currentReport") Is Nothing Then
                fp_AddSessionArray("currentReport")
            ElseIf Not (Session("crReportDocument")) Is Nothing Then
                fp_AddSessionArray("crReportDocument")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the export path for the current report, closes and disposes its document, and
    ''' redirects to the path. ViewOption "EXPORT" maps to the CSV extension, and any other value is
    ''' used as the extension unchanged.
    ''' </summary>
    Private Sub fp_sanitizeReportInvoiceViewerPaths(Optional ByVal ls_InvNum As String = "", Optional ByRef iQueryString As String = "")

        Dim _exportFormat As String
        If Session("ViewOption").ToString().ToUpper() = "EXPORT" Then
            _exportFormat = "CSV"
        Else
            _exportFormat = Session("ViewOption")
        End If

        Dim _reportName As String = ""
        Dim _reportFileTitle As String = ""
        Dim _newPath As String = ""
        Dim lsCurrentReportSessName As String
        If Session("CalledFrom") = "Invoices" Then
            _reportName = Path.GetFileName(CType(Session("InvoicePDF" & iQueryString), CrystalDecisions.CrystalReports.Engine.ReportDocument).FilePath)
            ' The file name without its extension, with spaces turned into underscores, is used
            ' below to strip the report title out of the path.
            _reportFileTitle = _reportName.Remove(_reportName.LastIndexOf(".")).Replace(" ", "_")
            If Session("currentReport") IsNot Nothing Then
                lsCurrentReportSessName = "currentReport"
                ' The report is archived before its invoice document is closed further down.
                fp_AddSessionArray(lsCurrentReportSessName)

            ElseIf Session("crReportDocument") IsNot Nothing Then
                lsCurrentReportSessName = "crReportDocument"
                fp_AddSessionArray(lsCurrentReportSessName)

            End If
            If HttpContext.Current.Session("Mode") = "HOST" Then
                _newPath = "../ReportExport/" & HttpContext.Current.Session("DBID") & "/" & _reportName.Replace(".rpc", ls_InvNum & "." & _exportFormat)
            Else
                If Session("BULKINVOICE") Is Nothing Then
                    ' Only the ".rpc" part of the name is replaced. For example, "Invoice A.rpc"
                    ' with "P100_Inv42" and PDF gives "../ReportExport/Invoice A_P100_Inv42.PDF".
                    _newPath = "../ReportExport/" & _reportName.Replace(".rpc", "_" & ls_InvNum & "." & _exportFormat)
                Else
                    _newPath = "../ReportExport/" & Replace(_reportName.Replace(".rpc", "." & _exportFormat), " ", "_", 1, -1, CompareMethod.Text)
                End If
            End If

            ' For a single invoice, spaces become underscores and the title is removed without
            ' regard to case. In the example, removing "Invoice_A_" leaves
            ' "../ReportExport/P100_Inv42.PDF". The repeated calls drop further occurrences left
            ' by the first pass.
            If Session("BULKINVOICE") Is Nothing Then
                _newPath = Replace(_newPath, " ", "_", 1, -1, CompareMethod.Text)
                _newPath = Replace(_newPath, _reportFileTitle & "_", "", 1, -1, CompareMethod.Text)
                _newPath = Replace(_newPath, _reportFileTitle & "_", "", 1, -1, CompareMethod.Text)
                _newPath = Replace(_newPath, _reportFileTitle, "", 1, -1, CompareMethod.Text)
                _newPath = Replace(_newPath, _reportFileTitle, "", 1, -1, CompareMethod.Text)
            ElseIf (HttpContext.Current.Session("PAGECALLEDFROM") IsNot Nothing) Then
                _newPath = Replace(_newPath, " ", "_", 1, -1, CompareMethod.Text)
                ' For bulk runs started from a known page, the caller name and today's short date
                ' are added after the title. Any slashes in that culture-formatted date become
                ' underscores.
                _newPath = Replace(_newPath, _reportFileTitle, _reportFileTitle & "_" & HttpContext.Current.Session("PAGECALLEDFROM").ToString & "_" & DateTime.Today.ToShortDateString.Replace("/", "_"), 1, -1, CompareMethod.Text)
            End If
            CType(Session("InvoicePDF" & iQueryString), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            CType(Session("InvoicePDF" & iQueryString), CrystalDecisions.CrystalReports.Engine.ReportDocument).Dispose()
            ' Response.Redirect ends the response, so the statements that follow the call in
            ' Page_Load don't run for these modes.
            Response.Redirect(HttpUtility.UrlPathEncode(_newPath))
        Else
            _reportName = Path.GetFileName(CType(Session(Request.QueryString("SessionName")), CrystalDecisions.CrystalReports.Engine.ReportDocument).FilePath)
            If Session("currentReport") IsNot Nothing Then
                lsCurrentReportSessName = "currentReport"
                fp_AddSessionArray(lsCurrentReportSessName)

            ElseIf Session("crReportDocument") IsNot Nothing Then
                lsCurrentReportSessName = "crReportDocument"
                fp_AddSessionArray(lsCurrentReportSessName)

            End If
            If HttpContext.Current.Session("Mode") = "HOST" Then
                ' Non-invoice exports swap ".rpt" for an underscore, today's date as the current
                ' culture formats it, and the extension. Spaces and slashes then become
                ' underscores. In HOST mode the file is placed under a DBID subfolder.
                _newPath = "../ReportExport/" & HttpContext.Current.Session("DBID") & "/" & _reportName.Replace(".rpt", "_" & DateTime.Today & "." & _exportFormat).Replace(" ", "_").Replace("/", "_")
            Else
                _newPath = "../ReportExport/" & _reportName.Replace(".rpt", "_" & DateTime.Today & "." & _exportFormat).Replace(" ", "_").Replace("/", "_")
            End If

            CType(Session(Request.QueryString("SessionName")), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            CType(Session(Request.QueryString("SessionName")), CrystalDecisions.CrystalReports.Engine.ReportDocument).Dispose()
            CType(Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            Response.Redirect(HttpUtility.UrlPathEncode(_newPath))
        End If

    End Sub

    ''' <summary>
    ''' Returns False if the template can't be found or loaded, or if any later step throws. On
    ''' success it stores the document as crReportDocument for Page_Load to archive.
    ''' </summary>
    Private Function InitCrystalViewer() As Boolean
        Try
            Dim _reportName As String
            Dim crystalReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim oTable As CrystalDecisions.CrystalReports.Engine.Table
            Dim crdbTableLogOnInfos As New CrystalDecisions.Shared.TableLogOnInfos
            Dim crdbTableLogOnInfo As New CrystalDecisions.Shared.TableLogOnInfo
            Dim crConnectionInfo As New CrystalDecisions.Shared.ConnectionInfo
            If _
                        Session("CalledFrom") = "Billing\InvReview.aspx" Or Session("CalledFrom") = "Billing\BReview.aspx" Then
                ' The two billing callers copy their Report_Name into s_FileName before the
                ' template choice below.
                Session("s_FileName") = Session("Report_Name")
            End If
            _reportName = Session("s_FileName")

            Try
                ' Only the name "stipulated sum", in any case, selects that template. Every other
                ' name loads "Invoice A.rpt". If GetCorrectPath finds no file it returns an empty
                ' path, Load throws, and the function returns False.
                If Session("s_FileName").ToString.ToLower = "stipulated sum" Then
                    Session("s_FileName") = GetCorrectPath(Request.PhysicalApplicationPath, "\Stipulated Sum.rpt")
                Else
                    Session("s_FileName") = GetCorrectPath(Request.PhysicalApplicationPath, "\Invoice A.rpt")
                End If
                crystalReport.Load(Session("s_FileName"))
            Catch ex As Exception
                Return False
            End Try
            Dim EndStr As String = ""
            Use_in_proc_RAS(crystalReport, EndStr)
            Dim crreportFormula As String
            Dim crreportFormula1 As String
            If Session("CalledFrom") = "Billing/InvReview.aspx" Then
                Session("TempCalledFrom") = "Billing/InvReview.aspx"
                crreportFormula = crystalReport.RecordSelectionFormula.Trim
                ' The selection formula limits the report to the invoice number kept in IR_InvNum.
                crreportFormula1 = _
                "{invoice.invoice_number}='" & Session("IR_InvNum") & "'"
            ElseIf Session("CalledFrom") = "Billing\BR.aspx" Then
                crreportFormula = crystalReport.RecordSelectionFormula.Trim
                If Session("BR_TEDProjectID") IsNot Nothing Then
                    ' The trailing comma is trimmed from the ID list. For example, "5,7," gives
                    ' "{Project.ProjectID} IN[5,7]".
                    If Session("BR_TEDProjectID").ToString.EndsWith(",") Then
                        Session("BR_TEDProjectID") = Session("BR_TEDProjectID").ToString().Substring(0, (Session("BR_TEDProjectID").ToString.Length - 1))
                    End If
                    crreportFormula1 = "{Project.ProjectID} IN[" & Session("BR_TEDProjectID") & "]"
                End If
            Else
                crreportFormula = crystalReport.RecordSelectionFormula.ToString
            End If
            ' crreportFormula1 can still be Nothing here. VB string comparison treats Nothing as
            ' equal to "", so it counts as empty in these tests.
            If crreportFormula <> "" And crreportFormula1 <> "" Then
                If crreportFormula <> "" Then
                    crreportFormula = crreportFormula.Trim
                    If crreportFormula.StartsWith("(") = False Then
                        crreportFormula = "(" & crreportFormula & ")"
                    End If
                End If
                If crreportFormula1 <> "" Then
                    crreportFormula1 = crreportFormula1.Trim
                    If crreportFormula1.StartsWith("(") = False Then
                        crreportFormula1 = "(" & crreportFormula1 & ")"
                    End If
                End If

                ' When the template already has a formula and a caller formula was built, the
                ' template formula is replaced by the caller formula in parentheses rather than
                ' combined with it.
                crystalReport.RecordSelectionFormula = crreportFormula1
            End If
            If crreportFormula <> "" And crreportFormula1 = "" Then
                If crreportFormula <> "" Then
                    crreportFormula = crreportFormula.Trim
                    ' The parenthesis check looks only at the first character. A formula that
                    ' starts with "(" is kept as it is.
                    If crreportFormula.StartsWith("(") = False Then
                        crreportFormula = "(" & crreportFormula & ")"
                    End If
                End If
                crystalReport.RecordSelectionFormula = crreportFormula
            End If
            If crreportFormula = "" And crreportFormula1 <> "" Then
                If crreportFormula1 <> "" Then
                    crreportFormula1 = crreportFormula1.Trim
                    If crreportFormula1.StartsWith("(") = False Then
                        crreportFormula1 = "(" & crreportFormula1 & ")"
                    End If
                End If
                crystalReport.RecordSelectionFormula = crreportFormula1
            End If

            Session("crReportDocument") = crystalReport
            Me.CrystalReportViewer1.EnableViewState = True
            Me.CrystalReportViewer1.ReportSource = crystalReport
            Dim _isCS_AUNZ As Boolean = (System.Globalization.CultureInfo.CurrentCulture.Name = "en-AU") Or (System.Globalization.CultureInfo.CurrentCulture.Name = "en-NZ")

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Searches each immediate subdirectory of RootDir, not RootDir itself, for the name in
    ''' FileName, which already starts with a backslash. The first match in GetDirectories order is
    ''' returned, and an empty string means not found. For example, a subfolder "Root\Reports" gives
    ''' "Root\Reports\Invoice A.rpt".
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, _
                                ByVal FileName As String) As String
        Dim sFilePath As String = ""
        Dim sDirectory As String
        If Directory.Exists(RootDir) Then
            Dim fileExists As Boolean = False

            For Each sDirectory In Directory.GetDirectories(RootDir)
                sFilePath = sDirectory & FileName
                fileExists = File.Exists(sFilePath)
                If fileExists Then
                    Exit For
                End If
            Next

            If fileExists Then
                Return sFilePath
            Else
                Return String.Empty
            End If
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Appends the document held under session key pSession to ReportObjects and writes its index
    ''' to lblReportIndex. That index is what fp_ReLinkReport and the closing request use later.
    ''' </summary>
    Private Sub fp_AddSessionArray(ByRef pSession As String)
        Dim _CurrentArrayCount As Integer
        Dim _newArray As ArrayList
        If Not (Session("ReportObjects") Is Nothing) Then
            _newArray = Session("ReportObjects")
        Else
            _newArray = New ArrayList
        End If

        Dim _counter As Integer

        Dim _remainingItems As Integer
        For _counter = 0 To _newArray.Count - 1 Step 1
            If Not (_newArray(_counter) Is Nothing) Then
                _remainingItems += 1
            End If
        Next
        ' Trimming happens only when exactly 10 live entries are counted. In that case the five
        ' oldest live entries are released. Their slots become Nothing, so the list never shrinks.
        If _remainingItems = 10 Then
            fp_RemoveSessionArray(_newArray, 5)
        End If
        _CurrentArrayCount = _newArray.Count
        ' The new entry always goes at the end. For example, with 12 slots it lands at index 12
        ' and the label shows "12".
        _newArray.Add(CType(Session(pSession), CrystalDecisions.CrystalReports.Engine.ReportDocument))
        lblReportIndex.Text = _CurrentArrayCount

        _CurrentArrayCount += 1
        Session("ReportObjects") = _newArray

    End Sub

    ''' <summary>
    ''' Walks from index 0, oldest first, closing and disposing live entries and leaving Nothing in
    ''' their slots until pLimit entries have been freed. Empty slots don't count toward the limit.
    ''' </summary>
    Private Sub fp_RemoveSessionArray(ByRef sArray As ArrayList, ByRef pLimit As Integer)
        Dim LoopCount As Integer
        For LoopCount = 0 To sArray.Count - 1 Step 1

            If pLimit = 0 Then
                Exit Sub
            Else
                Dim ReportObject As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ReportObject = sArray(LoopCount)
                If Not (ReportObject Is Nothing) Then
                    ReportObject.Close()
                    ReportObject.Dispose()
                    sArray(LoopCount) = Nothing
                    pLimit = pLimit - 1
                End If
            End If

        Next

    End Sub
    'Re Link Report for LostConnection
    Protected Sub fp_ReLinkReport()
        Try
            ' The index comes from lblReportIndex, which fp_AddSessionArray set when the report
            ' was archived.
            Dim _reportIndex As String = lblReportIndex.Text
            Dim ReportObject As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim _newArray As New ArrayList

            'CHECK FOR SESSION, IF SESSION LOST ALERT TO USER AND RETURN
            ReportObject = CType(Session("ReportObjects"), ArrayList)(_reportIndex)
            Me.CrystalReportViewer1.ReportSource = ReportObject
            ' Only a freed or empty slot reaches this alert. A missing list or an invalid index
            ' throws instead, and the empty Catch drops that silently.
            If Me.CrystalReportViewer1.ReportSource Is Nothing Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportView), _
                        "Alert Message", "<script language=Javascript> alert('Your session was expired. Please reopen your Report/Invoice.' ); </script>")
            End If
        Catch
        End Try


    End Sub

    Protected Sub CrystalReportViewer1_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.DataBinding
    End Sub
    ''' <summary>
    ''' Navigation and refresh rebind the viewer to the archived document at the page's own index
    ''' instead of whatever the session keys hold now.
    ''' </summary>
    Private Sub CrystalReportViewer1_Navigate(ByVal source As Object, ByVal e As CrystalDecisions.Web.NavigateEventArgs) Handles CrystalReportViewer1.Navigate
        fp_ReLinkReport()
    End Sub
    Private Sub CrystalReportViewer1_ReportRefresh(ByVal source As Object, ByVal e As CrystalDecisions.Web.ViewerEventArgs) Handles CrystalReportViewer1.ReportRefresh
        fp_ReLinkReport()

    End Sub
End Class

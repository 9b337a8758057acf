Imports System.IO
Imports System.Web
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports GalnoRix.mdlGlobalFunctions
Imports GalnoRix.mdlData
Imports GalnoRix.mdlGlobalDeclarations
Imports GalnoRix.mdlGlobalProcs
Imports GalnoRix.Security

Partial Public Class report

    ''' <summary>
    ''' View handed to SetDataSource for non-invoice loads; PrintReport fills it from the query
    ''' result with the caller's row filter and sort already applied.
    ''' </summary>
    Private _dsViewReport As DataView
    ''' <summary>
    ''' Document rebuilt on every Load_report call; selection, formulas, logon and export all act on
    ''' this one object, and it is also placed in several session keys for later pages.
    ''' </summary>
    Private _rptDoc_view_report As CrystalDecisions.CrystalReports.Engine.ReportDocument
    ''' <summary>
    ''' Treated as a virtual path and mapped with Server.MapPath, except for HOST sessions loading a
    ''' custom report or invoice, where it is used as a physical file path.
    ''' </summary>
    Private _ReportPath As String
    ''' <summary>
    ''' Written as the unquoted text True or False into a SHOWDETAIL formula, so the template
    ''' receives a Boolean literal.
    ''' </summary>
    Private _Type As Boolean
    ''' <summary>
    ''' Written as a quoted string into a SHOWTOTALS formula; Nothing yields an empty string
    ''' literal.
    ''' </summary>
    Private _Totals As String
    Private _ShowHideAdditional As Boolean
    ''' <summary>
    ''' These group options each feed one formula by name (EMPLOYEEORROLE, SERVICETYPE,
    ''' PROJECTNAMEORNO, SHOWPHASE, SHOWJOBCODE, SHOWEXPENSETYPE) as quoted strings.
    ''' </summary>
    Private _EmployeeORRoleGroup As String
    Private _ServiceTypeGroup As String
    Private _ProjectNameORNumberGroup As String
    Private _PhaseGroup As String
    Private _JobCodeGroup As String
    Private _ExpenseTypeGroup As String
    ''' <summary>
    ''' Written as the unquoted text True or False into an EMPPAGEBREAK formula.
    ''' </summary>
    Private _PageBreak As Boolean
    ''' <summary>
    ''' Chooses the export branch at the end of Load_report: PDF, RTF, EXPORT (written as a .CSV
    ''' name) or EMAIL; any other value, including VIEWER, exports nothing and only leaves the
    ''' document in session.
    ''' </summary>
    Private _sViewOption As String
    ''' <summary>
    ''' Adapter, data set and command builder are recreated by each Insert_report and Update_report
    ''' call; the builder derives the INSERT or UPDATE from the adapter's SELECT.
    ''' </summary>
    Private _ds_report As DataSet
    Private _da_report As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' Nullable fields use HasValue to mean "set"; Insert_report and Update_report only write
    ''' columns whose field has a value.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    ''' <summary>
    ''' Guid fields use Guid.Empty to mean "not set"; Insert_report and Update_report skip them in
    ''' that state.
    ''' </summary>
    Private _report_id As Guid
    Private _name As String
    Private _description As String
    Private _sort_order As Nullable(Of Integer)
    Private _code As String
    Private _user_id As Guid
    Private _report_type As String
    Private _flag_default As Nullable(Of Integer)
    Private _query_select As String
    Private _query_from As String
    Private _query_where As String
    Private _query_order As String
    Private _parent_id As Guid
    Private _query_order_display As String
    Private _base_table_name As String
    Private _flag_system As Nullable(Of Integer)
    Private _output_format As String
    Private _preview_image As String
    Private _report_category_id As String
    Private _header_path As String
    Private _footer_path As String
    Private _title As String
    Private _sql_query As String
    Private _tab_id As Guid
    Private _tab_msg As String
    Private _find_array_nrelements As Nullable(Of Integer)
    Private _find_array_nrrecords As Nullable(Of Integer)
    Private _report_file_join_id As Guid
    Private _flag_public As Nullable(Of Integer)
    Private _find_array As String
    Private _find_array_dataproviders As String
    Private _shuffle As Nullable(Of Integer)
    Private _flag_active As Nullable(Of Integer)
    Private _IsCustom As Nullable(Of Integer)

    Public Property sViewOption() As String
        Get
            Return (_sViewOption)
        End Get
        Set(ByVal value As String)
            _sViewOption = value
        End Set
    End Property
    Public Property dsViewReport() As DataView
        Get
            Return (_dsViewReport)
        End Get
        Set(ByVal value As DataView)
            _dsViewReport = value
        End Set
    End Property
    Public Property Type() As Boolean
        Get
            Return (_Type)
        End Get
        Set(ByVal value As Boolean)
            _Type = value
        End Set
    End Property
    Public Property PageBreak() As Boolean
        Get
            Return (_PageBreak)
        End Get
        Set(ByVal value As Boolean)
            _PageBreak = value
        End Set
    End Property
    Public Property Totals() As String
        Get
            Return (_Totals)
        End Get
        Set(ByVal value As String)
            _Totals = value
        End Set
    End Property

    Public Property ReportPath() As String
        Get
            Return (_ReportPath)
        End Get
        Set(ByVal value As String)
            _ReportPath = value
        End Set
    End Property
    Public Property ShowHideAdditional() As Boolean
        Get
            Return (_ShowHideAdditional)
        End Get
        Set(ByVal value As Boolean)
            _ShowHideAdditional = value
        End Set
    End Property

    ''' <summary>
    ''' Load_report assigns a new document to the backing field on every call, so a document set
    ''' here beforehand is replaced as soon as a load starts.
    ''' </summary>
    Public Property RptDoc_view_report() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Get
            Return (_rptDoc_view_report)
        End Get
        Set(ByVal value As CrystalDecisions.CrystalReports.Engine.ReportDocument)
            _rptDoc_view_report = value
        End Set
    End Property

    Public Property EmployeeORRoleGroup() As String
        Get
            Return (_EmployeeORRoleGroup)
        End Get
        Set(ByVal value As String)
            _EmployeeORRoleGroup = value
        End Set
    End Property
    Public Property ServiceTypeGroup() As String
        Get
            Return (_ServiceTypeGroup)
        End Get
        Set(ByVal value As String)
            _ServiceTypeGroup = value
        End Set
    End Property
    Public Property ProjectNameORNumberGroup() As String
        Get
            Return (_ProjectNameORNumberGroup)
        End Get
        Set(ByVal value As String)
            _ProjectNameORNumberGroup = value
        End Set
    End Property
    Public Property PhaseGroup() As String
        Get
            Return (_PhaseGroup)
        End Get
        Set(ByVal value As String)
            _PhaseGroup = value
        End Set
    End Property
    Public Property JobCodeGroup() As String
        Get
            Return (_JobCodeGroup)
        End Get
        Set(ByVal value As String)
            _JobCodeGroup = value
        End Set
    End Property
    Public Property ExpenseTypeGroup() As String
        Get
            Return (_ExpenseTypeGroup)
        End Get
        Set(ByVal value As String)
            _ExpenseTypeGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the Crystal document for ReportPath and, when sViewOption asks for it, exports it.
    ''' The steps run in a fixed order: load the template, bind data (reports only), set record and
    ''' group selection, apply the database logon to main and subreport tables, adjust the paper,
    ''' fill the caller's formulas, fill the known formula names, verify, prepare the export
    ''' folders, then export. The function has no declared type, so it returns an Object: False when
    ''' the template is missing or the export step left an error (outside EMAIL), otherwise
    ''' String.Empty. ls_SelectionFormula and li_FormulaCount are ByRef and come back changed.
    ''' </summary>
    Public Function Load_report(ByRef ls_SelectionFormula As String, ByRef li_FormulaCount As Short, ByRef ls_formulaName() As String, ByRef ls_formulaValue() As String, ByRef lb_AppendFormula As Boolean, ByVal ls_GroupBy As String, Optional ByVal pIsInvoice As Boolean = False, Optional ByRef pCurrentTableName As String = "", Optional ByRef pGroupSelection As String = "", Optional ByVal emailString As String = "", Optional ByVal pInvoiceNumberSort As String = "")
        Dim ls_report_path, ls_ReportSQL, ls_ProjNo As String
        Dim ls_LabelKey, ls_verificationCode, ls_CustomLabel As String
        ' The three-part test (HOST mode plus a custom report or custom invoice flag) appears
        ' three times in this method and again in the export-path helper; all copies must agree or
        ' the path that is checked, the path that is loaded and the path used for the export name
        ' will differ.
        If HttpContext.Current.Session("Mode") = "HOST" AndAlso (HttpContext.Current.Session("isCustomReport") = True Or HttpContext.Current.Session("isCustomInvoice") = True) Then
            ls_report_path = ReportPath
            ' Only the file name has spaces turned into underscores, so My Report.rpt in a folder
            ' with spaces becomes My_Report.rpt in the same folder. This underscored path feeds
            ' the export file name; the file itself is loaded from the unchanged path further
            ' down.
            ls_report_path = Path.GetDirectoryName(ls_report_path) & "\" & Replace(Path.GetFileName(ls_report_path), " ", "_", 1, -1, 1)
        Else
            ls_report_path = HttpContext.Current.Server.MapPath(ReportPath)
            ls_report_path = Path.GetDirectoryName(ls_report_path) & "\" & Replace(Path.GetFileName(ls_report_path), " ", "_", 1, -1, 1)
        End If
        Dim trnSet As New CrystalDecisions.Shared.TableLogOnInfos
        Dim trnSetRpt As New CrystalDecisions.Shared.TableLogOnInfo
        Dim strcnt As New CrystalDecisions.Shared.ConnectionInfo
        Dim ls_CurrentFormulaName As String = ""
        ' A fresh document per call discards everything an earlier load on the same object had
        ' set.
        _rptDoc_view_report = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim myFile As System.IO.FileInfo
        If HttpContext.Current.Session("Mode") = "HOST" AndAlso (HttpContext.Current.Session("isCustomReport") = True Or HttpContext.Current.Session("isCustomInvoice") = True) Then
            myFile = New System.IO.FileInfo(ReportPath)
        Else
            myFile = New System.IO.FileInfo(HttpContext.Current.Server.MapPath(ReportPath))
        End If

        ' A missing template stops the method before any Crystal call: the user is alerted,
        ' AbortTemplateLoad is set in session for the caller to inspect, and False is returned.
        If myFile.Exists = False Then

            Alert.Show("Selected Report/Invoice Template does not exist." & vbCrLf & "Please make sure the file exists and then try again.")
            HttpContext.Current.Session("AbortTemplateLoad") = True
            Return (False)
        Else
            If HttpContext.Current.Session("Mode") = "HOST" AndAlso (HttpContext.Current.Session("isCustomReport") = True Or HttpContext.Current.Session("isCustomInvoice") = True) Then

                ' Loading uses ReportPath itself, not ls_report_path, because the underscored name
                ' need not exist on disk.
                RptDoc_view_report.Load(ReportPath)

            Else
                RptDoc_view_report.Load(HttpContext.Current.Server.MapPath(ReportPath))
            End If

        End If

        ' Invoices are not bound to dsViewReport; they read their tables through the logon info
        ' applied below and are narrowed by the record selection formula. For reports, a template
        ' without tables only raises an alert and processing carries on.
        If pIsInvoice = False Then
            _rptDoc_view_report.SetDataSource(dsViewReport)
            If _rptDoc_view_report.Database.Tables.Count = 0 Then
                Alert.Show("This Report cannot be previewed as it has no tables.")
            End If
        End If

        Dim trnSetMain As New CrystalDecisions.Shared.TableLogOnInfos
        Dim trnSetMainRpt As New CrystalDecisions.Shared.TableLogOnInfo
        Dim strcnt1 As New CrystalDecisions.Shared.ConnectionInfo

        ' Server and database come from session values set elsewhere; this one TableLogOnInfo is
        ' applied to every main table for invoices and to every subreport table for both invoices
        ' and reports.
        trnSetMainRpt.ConnectionInfo.ServerName = HttpContext.Current.Session("gs_ServerName")
        trnSetMainRpt.ConnectionInfo.DatabaseName = HttpContext.Current.Session("gs_InitialCatalog")
        If HttpContext.Current.Session("UseWinAuth") = 0 Then
            trnSetMainRpt.ConnectionInfo.UserID = "admin"
            trnSetMainRpt.ConnectionInfo.Password = "admin"
        Else
            trnSetMainRpt.ConnectionInfo.UserID = HttpContext.Current.Session("gs_saUID")
            trnSetMainRpt.ConnectionInfo.Password = HttpContext.Current.Session("gs_saPWD")
        End If
        ' These assignments run after the branch above, so the identity that reaches the tables is
        ' the session's gs_saUID and gs_saPWD whichever branch ran.
        trnSetMainRpt.ConnectionInfo.UserID = HttpContext.Current.Session("gs_saUID")
        trnSetMainRpt.ConnectionInfo.Password = HttpContext.Current.Session("gs_saPWD")
        Dim intTable As Integer
        Dim intObject As Integer
        Dim intSection As Integer
        Dim subObject As CrystalDecisions.CrystalReports.Engine.SubreportObject
        Dim subRptDoc As New CrystalDecisions.CrystalReports.Engine.ReportDocument()
        Dim subRptDocTables As CrystalDecisions.CrystalReports.Engine.Tables
        Dim ls_Letter As String
        Dim InvoiceSelection As String
        ' For invoices a caller formula takes precedence; without one, the invoice is picked by
        ' the session IR_InvNum, so an IR_InvNum of 1001 gives the formula
        ' {invoice.invoice_number}='1001'.
        If pIsInvoice = True Then
            If ls_SelectionFormula <> Nothing And ls_SelectionFormula <> String.Empty Then
                InvoiceSelection = ls_SelectionFormula
            Else
                InvoiceSelection = "{invoice.invoice_number}='" & HttpContext.Current.Session("IR_InvNum") & "'"
            End If
            _rptDoc_view_report.RecordSelectionFormula = InvoiceSelection
            ' Because invoices have no in-memory data source, each main table gets the logon info
            ' so it can query the database directly.
            For intTable = 0 To _rptDoc_view_report.Database.Tables.Count - 1
                _rptDoc_view_report.Database.Tables(intTable).ApplyLogOnInfo(trnSetMainRpt)
            Next
            ' crReportDocument and CalledFrom are set on both branches so later pages can tell an
            ' invoice load (Invoices) from a report load (Reports).
            HttpContext.Current.Session("crReportDocument") = _rptDoc_view_report
            HttpContext.Current.Session("CalledFrom") = "Invoices"
        Else
            Dim OldSelection, NewSelection As String
            OldSelection = ""
            NewSelection = ""
            ' An empty caller formula leaves the template's own selection untouched. With
            ' lb_AppendFormula the template formula is trimmed and stripped of line feeds,
            ' carriage returns and null characters, then ANDed in parentheses after the caller's:
            ' caller {t.a}=1 with template {t.b}>0 gives {t.a}=1 AND ({t.b}>0 ). The result is
            ' written back through the ByRef parameter, so the caller sees the combined text.
            If ls_SelectionFormula <> "" Then
                If (lb_AppendFormula = True) Then
                    NewSelection = ""
                    OldSelection = _rptDoc_view_report.DataDefinition.RecordSelectionFormula
                    OldSelection = Trim(OldSelection) & ""
                    If OldSelection <> " " Then
                        NewSelection = OldSelection & ""
                        NewSelection = NewSelection.Replace(vbLf, "")
                        NewSelection = NewSelection.Replace(vbCr, "")
                        NewSelection = NewSelection.Replace(vbNullChar, "")
                    End If
                    If Trim(NewSelection) <> "" And Trim(NewSelection) <> vbNullChar Then
                        If Len(ls_SelectionFormula) > 0 Then
                            ls_SelectionFormula = ls_SelectionFormula & " AND (" & NewSelection & " )"
                        Else
                            ls_SelectionFormula = NewSelection
                        End If
                    End If
                End If
                ' Assigning replaces the template's formula, so without lb_AppendFormula the
                ' designed selection is dropped in favour of the caller's.
                _rptDoc_view_report.DataDefinition.RecordSelectionFormula = ls_SelectionFormula
            End If
            HttpContext.Current.Session("crReportDocument") = _rptDoc_view_report
            HttpContext.Current.Session("CalledFrom") = "Reports"
        End If
        ' A caller group filter is ANDed onto an existing group selection, so Sum(x)>0 plus
        ' Count(y)>1 gives Sum(x)>0 AND Count(y)>1; with no existing formula it is used alone.
        If pGroupSelection <> "" Then
            If _rptDoc_view_report.DataDefinition.GroupSelectionFormula <> "" Then
                _rptDoc_view_report.DataDefinition.GroupSelectionFormula = _rptDoc_view_report.DataDefinition.GroupSelectionFormula & " AND " & pGroupSelection
            Else
                _rptDoc_view_report.DataDefinition.GroupSelectionFormula = pGroupSelection
            End If
        End If
        ' Every object of every section is inspected; each subreport found is opened and all of
        ' its tables receive the same logon info as the main report, so subreports read the same
        ' server and database.
        For intSection = 0 To _rptDoc_view_report.ReportDefinition.Sections.Count - 1
            For intObject = 0 To _rptDoc_view_report.ReportDefinition.Sections(intSection).ReportObjects.Count - 1
                Dim MySection As CrystalDecisions.CrystalReports.Engine.Section = _rptDoc_view_report.ReportDefinition.Sections(intSection)
                If (MySection.ReportObjects(intObject).Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject) Then
                    subObject = MySection.ReportObjects(intObject)
                    subRptDoc = subObject.OpenSubreport(subObject.SubreportName)
                    subRptDocTables = subRptDoc.Database.Tables
                    For intTable = 0 To subRptDoc.Database.Tables.Count - 1
                        subRptDoc.Database.Tables(intTable).ApplyLogOnInfo(trnSetMainRpt)
                    Next
                End If
            Next
        Next
        ls_Letter = "Letter"
        ' The initial Letter value is overwritten at once by the first standard_paper value from
        ' preferences_printer; only the text A4 leads to a change.
        ls_Letter = gf_ExecuteQueryScalar("SELECT TOP 1 [standard_paper] FROM [preferences_printer]", HttpContext.Current.Session("cnGlobal"))
        ' Only templates designed for Letter are converted to A4. Portrait halves the left and
        ' right margins and landscape doubles them, while top and bottom stay, so a portrait left
        ' margin of 720 becomes 360 and a landscape one becomes 1440. The On Error Resume Next
        ' inside stays active for the rest of the method once executed.
        If ls_Letter = "A4" Then
            Dim objPageMargins As PageMargins
            On Error Resume Next
            If (_rptDoc_view_report.PrintOptions.PaperSize = PaperSize.PaperLetter) Then
                _rptDoc_view_report.PrintOptions.PaperSize = PaperSize.PaperA4
                objPageMargins = New PageMargins
                If (_rptDoc_view_report.PrintOptions.PaperOrientation = PaperOrientation.Portrait) Then
                    objPageMargins.bottomMargin = _rptDoc_view_report.PrintOptions.PageMargins.bottomMargin
                    objPageMargins.leftMargin = _rptDoc_view_report.PrintOptions.PageMargins.leftMargin / 2
                    objPageMargins.rightMargin = _rptDoc_view_report.PrintOptions.PageMargins.rightMargin / 2
                    objPageMargins.topMargin = _rptDoc_view_report.PrintOptions.PageMargins.topMargin
                Else
                    objPageMargins.bottomMargin = _rptDoc_view_report.PrintOptions.PageMargins.bottomMargin
                    objPageMargins.leftMargin = _rptDoc_view_report.PrintOptions.PageMargins.leftMargin * 2
                    objPageMargins.rightMargin = _rptDoc_view_report.PrintOptions.PageMargins.rightMargin * 2
                    objPageMargins.topMargin = _rptDoc_view_report.PrintOptions.PageMargins.topMargin
                End If
                _rptDoc_view_report.PrintOptions.ApplyPageMargins(objPageMargins)
            End If
        End If
        ' Caller formulas are set by name, pairing ls_formulaName(i) with ls_formulaValue(i) for
        ' the first li_FormulaCount entries. A name missing from the template raises an error that
        ' Resume Next skips, so unknown names are ignored. Values are written verbatim, so any
        ' quoting is the caller's job; names handled by the loop below can be overwritten there.
        If li_FormulaCount > 0 Then
            For i As Integer = 0 To (li_FormulaCount - 1)
                On Error Resume Next
                _rptDoc_view_report.DataDefinition.FormulaFields.Item(ls_formulaName(i)).Text = ls_formulaValue(i)
            Next
        End If
        ' From here every runtime error is skipped and execution resumes at the next statement;
        ' the many On Error Resume Next lines below only restate this. Err.Clear before the export
        ' switch and the Err.Number test at the end mean that only errors raised by the export
        ' step affect the returned value.
        On Error Resume Next
        Dim AOCulture As AOCulture
        ' The culture object read here supplies the date format for CURRENTDATE and the currency
        ' symbol position, symbol and separators written into formulas further down.
        AOCulture = AOCulture.gf_GetAoCulture()

        ' li_FormulaCount is ByRef, so from this line on the caller's variable holds the
        ' template's total number of formulas instead of the number of values it passed.
        li_FormulaCount = CType(_rptDoc_view_report.DataDefinition.FormulaFields, CrystalDecisions.CrystalReports.Engine.FieldDefinitions).Count

        ' Each template formula is matched by its upper-cased name; names not listed below keep
        ' their designed text, and the loop sets only the formulas the template actually contains.
        For intFormula As Integer = 0 To li_FormulaCount - 1

            Dim ls_expressionValue As String
            ls_CurrentFormulaName = CType(_rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula), CrystalDecisions.CrystalReports.Engine.FieldDefinition).Name
            Select Case UCase(ls_CurrentFormulaName)
                Case "CURRENTDATE"
                    On Error Resume Next

                    ' A session ClientDate takes precedence; without one, the CLIENTDATE setting
                    ' is read with today's date as the fallback argument. Either value is
                    ' formatted with the AODate format and wrapped in double quotes so the formula
                    ' becomes a Crystal string literal.
                    If HttpContext.Current.Session("ClientDate") Is Nothing Then
                        Dim myDefaultValue As String = ""
                        Dim myKeyValue As String = "CLIENTDATE"
                        ls_ReportSQL = gf_GetSettings(myDefaultValue, myKeyValue, Date.Now.Date, "String")
                        ls_ReportSQL = AOCulture.ApplyFormat(ls_ReportSQL, AOCulture.Format.AODate)
                    Else
                        ls_ReportSQL = If(HttpContext.Current.Session("ClientDate") Is Nothing, Date.Now.Date, AOCulture.ApplyFormat(CStr(HttpContext.Current.Session("ClientDate").Date), AOCulture.Format.AODate))
                    End If

                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "SHOWDETAIL"

                    On Error Resume Next

                    ' CStr of a Boolean yields True or False, written without quotes so the
                    ' formula evaluates as a Boolean rather than as text.
                    ls_ReportSQL = CStr(_Type)

                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = ls_ReportSQL
                Case "GETFIRSTDAY"

                    On Error Resume Next
                    ' The stored start-of-week number maps 1 to Sunday through 7 to Saturday; any
                    ' other result, including an empty one, falls back to Sunday. The day name is
                    ' then written as a quoted string.
                    ls_ReportSQL = "select start_of_week_day_number from invoice_defaults"
                    ls_ReportSQL = gf_ExecuteQueryScalar(ls_ReportSQL, HttpContext.Current.Session("cnGlobal"))
                    Select Case (ls_ReportSQL)
                        Case 1
                            ls_ReportSQL = "Sunday"
                        Case 2
                            ls_ReportSQL = "Monday"
                        Case 3
                            ls_ReportSQL = "Tuesday"
                        Case 4
                            ls_ReportSQL = "Wednesday"
                        Case 5
                            ls_ReportSQL = "Thursday"
                        Case 6
                            ls_ReportSQL = "Friday"
                        Case 7
                            ls_ReportSQL = "Saturday"
                        Case Else
                            ls_ReportSQL = "Sunday"
                    End Select

                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "EMPPAGEBREAK"
                    On Error Resume Next

                    ' Same unquoted Boolean text as SHOWDETAIL, taken from PageBreak.
                    ls_ReportSQL = CStr(_PageBreak)
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = ls_ReportSQL

                Case "SHOWTOTALS"
                    On Error Resume Next
                    ' The group and totals values from here on are wrapped in quotes; a property
                    ' left as Nothing produces an empty string literal rather than an error.
                    ls_ReportSQL = _Totals
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "PROJECTSORTTYPE"
                    On Error Resume Next
                    ' ls_GroupBy arrives as Nothing from PrintReport, so reports run through that
                    ' path get an empty PROJECTSORTTYPE string.
                    ls_ReportSQL = ls_GroupBy
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "EMPLOYEEORROLE"
                    On Error Resume Next
                    ls_ReportSQL = EmployeeORRoleGroup
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "SERVICETYPE"
                    On Error Resume Next
                    ls_ReportSQL = ServiceTypeGroup
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "PROJECTNAMEORNO"
                    On Error Resume Next
                    ls_ReportSQL = ProjectNameORNumberGroup
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "SHOWPHASE"
                    On Error Resume Next
                    ls_ReportSQL = PhaseGroup
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "SHOWJOBCODE"
                    On Error Resume Next
                    ls_ReportSQL = JobCodeGroup
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "SHOWEXPENSETYPE"
                    On Error Resume Next
                    ls_ReportSQL = ExpenseTypeGroup
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "STANDARDFOOTER"
                    On Error Resume Next
                    ' The footer is a fixed sentence whose leading product word is swapped for
                    ' gs_ProductMode before it is quoted; STANDARDINVFOOTER below does the same
                    ' for invoices.
                    ls_ReportSQL = "ArchiOffice Standard Report Copyright © 2013 BRINOMEX Software, Inc."
                    ls_ReportSQL = ls_ReportSQL.Replace("ArchiOffice", gs_ProductMode)
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "STANDARDINVFOOTER"
                    On Error Resume Next
                    ls_ReportSQL = "ArchiOffice Standard Invoice Copyright © 2013 BRINOMEX Software, Inc."
                    ls_ReportSQL = ls_ReportSQL.Replace("ArchiOffice", gs_ProductMode)
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"
                Case "LBL_TAX1"
                    On Error Resume Next
                    ls_ReportSQL = "select tax_label1 from tax"
                    ' The first tax_label1 value returned by the query is quoted into the formula;
                    ' LBL_TAX2 below reads tax_label2 the same way.
                    ls_expressionValue = gf_ExecuteQueryScalar(ls_ReportSQL, HttpContext.Current.Session("cnGlobal"))
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "LBL_TAX2"
                    On Error Resume Next
                    ls_ReportSQL = "select tax_label2 from tax"
                    ls_expressionValue = gf_ExecuteQueryScalar(ls_ReportSQL, HttpContext.Current.Session("cnGlobal"))
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "SYMBOLPOSITION"
                    On Error Resume Next
                    Dim objAOCulture1 As AOCulture.CurrPosition
                    ' The currency-symbol position enum is written by its member name via
                    ' ToString, so template formulas compare against that name as text.
                    objAOCulture1 = AOCulture.AOCultSymbPos
                    ls_expressionValue = objAOCulture1.ToString
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "SYMBOLCHAR"
                    On Error Resume Next
                    ' Symbol, decimal separator and group separator all come from the NumberFormat
                    ' of AOCulture.AOCultInfo, so templates format amounts with the culture
                    ' AOCulture reports rather than fixed characters.
                    ls_expressionValue = AOCulture.AOCultInfo.NumberFormat.CurrencySymbol
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "DECIMALCHAR"
                    On Error Resume Next
                    ls_expressionValue = AOCulture.AOCultInfo.NumberFormat.CurrencyDecimalSeparator
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "SEPARATORCHAR"
                    On Error Resume Next
                    ls_expressionValue = AOCulture.AOCultInfo.NumberFormat.CurrencyGroupSeparator
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "LOGGEDUSERID"
                    On Error Resume Next
                    ' The session gs_user_id is written as quoted text for templates that need the
                    ' current user.
                    ls_expressionValue = HttpContext.Current.Session("gs_user_id")
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_expressionValue & """"
                Case "REPORTFILTERS"
                    On Error Resume Next
                    ' fp_DisplayReportFilters returns text that already closes and reopens quotes
                    ' around Chr(10), so wrapping it in quotes here yields a formula that joins
                    ' several string pieces with line breaks.
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = """" & fp_DisplayReportFilters(pCurrentTableName) & """"

                ' ========================================================================================================================================================

                Case "LBL_BILLINGSUMMARY"
                    ' Label cases share one pattern: fp_GetPrefCustomLabel looks up a custom text
                    ' and, only when it is non-empty, the formula is set to it in quotes;
                    ' otherwise the template's own wording stays. Its first argument is the
                    ' display label and the optional second is the section. The variables
                    ' ls_LabelKey and ls_verificationCode swap roles from case to case, so read
                    ' the argument order, not the names. Here the label is BillingSummary with no
                    ' section.
                    On Error Resume Next
                    ls_LabelKey = "BillingSummary"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICED"
                    On Error Resume Next
                    ls_verificationCode = "Invoiced"
                    ls_LabelKey = ""
                    ' Here ls_verificationCode holds the display label Invoiced and the empty
                    ' ls_LabelKey is passed as the section, so only the label is matched.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_TOTALS"
                    On Error Resume Next
                    ls_LabelKey = "Totals"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_TOTALINVOICED"
                    On Error Resume Next
                    ls_verificationCode = "TotalInvoiced"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_BUDGET"
                    On Error Resume Next
                    ls_LabelKey = "Budget"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICEDAMOUNT"
                    On Error Resume Next
                    ls_verificationCode = "InvoicedAmount"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_HOURS"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceSlips"
                    ls_LabelKey = "Hours"
                    ' The section narrows the lookup: display label Hours inside section
                    ' InvoiceSlips, so a Hours label stored under another section is not picked.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_FIXEDFEE"
                    On Error Resume Next
                    ls_LabelKey = "FixedFee"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_TIME&MATERIALS"
                    On Error Resume Next
                    ls_verificationCode = "Time&Materials"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_REMAINING"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceMatrix"
                    ls_LabelKey = "Remaining"
                    ' Remaining is looked up inside section InvoiceMatrix; the statement case
                    ' LBL_REMAINING_STATEMENT further down reads Remaining from a different
                    ' section.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICENO"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceHeaderA"
                    ls_LabelKey = "InvoiceNo"
                    ' InvoiceNo is read from section InvoiceHeaderA; LBL_BALANCEDUE and
                    ' LBL_BALANCEDUE_HDR_B further down read the same label BALANCEDUE from
                    ' InvoiceHeaderA and InvoiceHeaderB, so each header layout can carry its own
                    ' wording.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_REIMBURSABLEEXPENSES"
                    On Error Resume Next
                    ls_LabelKey = "ReimbursableExpenses"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_BASICSERVICES"
                    On Error Resume Next
                    ls_verificationCode = "BasicServices"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_ADDITIONALSERVICES"
                    On Error Resume Next
                    ls_LabelKey = "AdditionalServices"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PROJECTINVOICEMETHODTOTAL"
                    On Error Resume Next
                    ls_verificationCode = "Project Invoice Method Total"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICEMESSAGE"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceMessage"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    ' Invoice messages are free text and may contain double quotes, which would
                    ' end the Crystal string literal early; each one is replaced with two
                    ' apostrophes so the whole message stays one literal. No other label case does
                    ' this.
                    If ls_CustomLabel <> "" Then
                        If ls_CustomLabel.Contains("""") Then
                            ls_CustomLabel = ls_CustomLabel.Replace("""", "''")
                        End If
                        _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                    End If
                Case "LBL_PAGE"
                    On Error Resume Next
                    ls_verificationCode = "Page"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"


                Case "LBL_CONTINUED"
                    On Error Resume Next
                    ls_LabelKey = "Continued"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "LBL_INDENTADDRESSLABEL(BLANKFORNOINDENT)"
                    ' The case name keeps the parenthesised text of the formula name; the lookup
                    ' uses the same words in mixed case without the LBL_ prefix.
                    On Error Resume Next
                    ls_verificationCode = "IndentAddressLabel(Blankfornoindent)"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_DATE"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceHeaderA"
                    ls_LabelKey = "Date"
                    ' Date here comes from section InvoiceHeaderA; LBL_DATE_SLIPS further down
                    ' reads a Date label from InvoiceSlips, so the two formulas can differ.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICE"
                    On Error Resume Next
                    ls_LabelKey = "Invoice"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PROJECTNAME"
                    On Error Resume Next
                    ls_verificationCode = "ProjectName"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PROJECTNO"
                    On Error Resume Next
                    ls_LabelKey = "ProjectNo"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PLEASEREMITBY"
                    On Error Resume Next
                    ls_verificationCode = "PleaseRemitBy"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PAYMENTTERMS"
                    On Error Resume Next
                    ' The label is passed in capitals; whether it matches a stored label written
                    ' in another case depends on the database collation, since the query compares
                    ' with =.
                    ls_LabelKey = "PAYMENTTERMS"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_SHOWPROJECTBALANCE"
                    On Error Resume Next
                    ls_verificationCode = "ShowProjectBalance"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_DAYS"
                    On Error Resume Next
                    ls_LabelKey = "days"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_BILLTO"
                    On Error Resume Next
                    ls_verificationCode = "BILLTO"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PROJECTDESCRIPTION"
                    On Error Resume Next
                    ls_LabelKey = "ProjectDescription"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICENUMBER"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceHeaderB"
                    ls_LabelKey = "INVOICENUMBER"
                    ' INVOICENUMBER is read from section InvoiceHeaderB; the statement formula
                    ' LBL_INVOICENUMBER_STATEMENT uses InvoiceNumber from InvoiceOutstanding
                    ' instead.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICEDATE"
                    On Error Resume Next
                    ls_verificationCode = "INVOICEDATE"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PAYMENTDUEDATE"
                    On Error Resume Next
                    ls_LabelKey = "PAYMENTDUEDATE"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_OURPROJECTNO"
                    On Error Resume Next
                    ls_verificationCode = "OurProjectNo"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_BALANCEDUE"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceHeaderA"
                    ls_LabelKey = "BALANCEDUE"
                    ' BALANCEDUE inside InvoiceHeaderA; the matching InvoiceHeaderB label is set
                    ' by LBL_BALANCEDUE_HDR_B.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_SHOWINVOICETOTAL"
                    On Error Resume Next
                    ls_LabelKey = "ShowInvoiceTotal"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_BALANCEDUE_HDR_B"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceHeaderB"
                    ls_LabelKey = "BALANCEDUE"
                    ' Same label as LBL_BALANCEDUE but from section InvoiceHeaderB.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_%"
                    On Error Resume Next
                    ls_verificationCode = "%"
                    ls_LabelKey = ""
                    ' The display label looked up here is the single character %.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_FEESUMMARY"
                    On Error Resume Next
                    ls_LabelKey = "FeeSummary"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PREVIOUSLYINVOICED"
                    On Error Resume Next
                    ls_verificationCode = "PreviouslyInvoiced"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_CURRENTINVOICE"
                    On Error Resume Next
                    ls_LabelKey = "CurrentInvoice"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PROJECTPHASE"
                    On Error Resume Next
                    ls_LabelKey = "ProjectPhase"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_STIPULATED"
                    On Error Resume Next
                    ls_verificationCode = "Stipulated"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_%PHASECOMPLETED"
                    On Error Resume Next
                    ls_LabelKey = "%phasecompleted"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_AMOUNTBILLED"
                    On Error Resume Next
                    ls_verificationCode = "Amountbilled"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_%COMPLETECURRENTINV"
                    On Error Resume Next
                    ls_LabelKey = "%completecurrentinv"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_VALUEOFCOMPLETED"
                    On Error Resume Next
                    ls_verificationCode = "Valueofcompleted"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_AMOUNTREMAINING"
                    On Error Resume Next
                    ls_LabelKey = "Amountremaining"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_DESCRIPTION"
                    On Error Resume Next
                    ls_LabelKey = "Description"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_CONTRACTAMOUNT"
                    On Error Resume Next

                    ls_verificationCode = "ContractAmount"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"


                Case "LBL_INDENT"
                    On Error Resume Next
                    ls_LabelKey = "Indent"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PRIORAMOUNT"
                    On Error Resume Next
                    ls_verificationCode = "PriorAmount"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_CURRENTAMOUNT"
                    On Error Resume Next
                    ls_LabelKey = "CurrentAmount"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"


                Case "LBL_INVOICEAMOUNT"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceAmount"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"


                Case "LBL_PAID"
                    On Error Resume Next
                    ls_LabelKey = "Paid"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"


                Case "LBL_HRS"
                    On Error Resume Next
                    ls_LabelKey = "Hrs"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_QTY"
                    On Error Resume Next
                    ls_verificationCode = "Qty"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_RATE"
                    On Error Resume Next
                    ls_LabelKey = "Rate"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "LBL_AMOUNT"
                    On Error Resume Next
                    ls_verificationCode = "Amount"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_EXTENSION"
                    On Error Resume Next
                    ls_LabelKey = "Extension"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICESUBTOTAL"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceSubTotal"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_TOTAL"
                    On Error Resume Next
                    ls_LabelKey = "Total"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "LBL_DATE_SLIPS"
                    On Error Resume Next
                    ls_verificationCode = "InvoiceSlips"
                    ls_LabelKey = "Date"
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_EMPLOYEE"
                    On Error Resume Next
                    ls_LabelKey = "Employee"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_EMP"
                    On Error Resume Next
                    ls_verificationCode = "Emp"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PHASE"
                    On Error Resume Next
                    ls_LabelKey = "Phase"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_TYPE"
                    On Error Resume Next
                    ls_verificationCode = "Type"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_EXPENSETYPE"
                    On Error Resume Next
                    ls_LabelKey = "ExpenseType"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PROJECTROLE"
                    On Error Resume Next
                    ls_verificationCode = "ProjectRole"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_NOCHARGE"
                    On Error Resume Next
                    ls_LabelKey = "NoCharge"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_FEES"

                    On Error Resume Next
                    ls_verificationCode = "Fees"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_HOURLYFEES"
                    On Error Resume Next
                    ls_LabelKey = "HourlyFees"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_SERVICESTOTAL"
                    On Error Resume Next
                    ls_verificationCode = "ServicesTotal"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_EXPENSESTOTAL"
                    On Error Resume Next
                    ls_LabelKey = "ExpensesTotal"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_SUBTOTAL"
                    On Error Resume Next
                    ls_verificationCode = "SubTotal"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICETOTAL"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceTotal"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PREVIOUSBALANCE"
                    On Error Resume Next
                    ls_verificationCode = "PreviousBalance"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PAYMENTSRECEIVED"
                    On Error Resume Next
                    ls_LabelKey = "PaymentsReceived"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_ACCOUNTBALANCE"
                    On Error Resume Next
                    ls_verificationCode = "AccountBalance"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PAYMENTSFROMRETAINER"
                    On Error Resume Next
                    ls_LabelKey = "PaymentsFromRetainer"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PAYMENTSTORETAINER"
                    On Error Resume Next
                    ls_verificationCode = "PaymentsToRetainer"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_REFUNDAMOUNT"
                    On Error Resume Next
                    ls_LabelKey = "RefundAmount"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_RETAINERBALANCE"
                    On Error Resume Next
                    ls_verificationCode = "RetainerBalance"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_ADJUSTMENT"
                    On Error Resume Next
                    ls_LabelKey = "Adjustment"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_CREDITPAYMENT"
                    On Error Resume Next
                    ls_verificationCode = "CreditPayment"
                    ls_LabelKey = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INTEREST"
                    On Error Resume Next
                    ls_LabelKey = "Interest"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then
                        ' When the custom text contains <<PaymentTerms>>, every occurrence is
                        ' replaced with the description of the payment terms of the session
                        ' invoice, with apostrophes in the invoice number doubled for the SQL
                        ' literal. A label Interest after <<PaymentTerms>> with terms Net 30
                        ' becomes Interest after Net 30; the result is then quoted like the other
                        ' labels.
                        If ls_CustomLabel.Contains("<<PaymentTerms>>") Then
                            ' Replace the payment terms placeholder with the invoice's payment terms
                            Dim paymentTermsQuery As String = "SELECT [description], *  FROM [invoice] I " & _
                                    " INNER JOIN [value_lists_values] vlv ON I.payment_terms=vlv.vl_values_id WHERE I.invoice_number= '" & Replace(CStr(HttpContext.Current.Session("IR_InvNum")), "'", "''") & "'"
                            Dim paymentTermsValue As String = gf_ExecuteQueryScalar(paymentTermsQuery, HttpContext.Current.Session("cnGlobal"))

                            ls_CustomLabel = ls_CustomLabel.Replace("<<PaymentTerms>>", paymentTermsValue)

                        End If
                        _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                    End If
                Case "LBL_REFUNDFROMRETAINER"
                    On Error Resume Next
                    ls_LabelKey = "RefundfromRetainer"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_/HR"
                    On Error Resume Next
                    ls_LabelKey = "/hr"
                    ls_verificationCode = ""
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_LabelKey, ls_verificationCode)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                ' ========================================================================================================================================================

                Case "LBL_INVOICEOUTSTANDING_STATEMENT"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceOutstanding"
                    ls_verificationCode = "OutstandingInvoices"
                    ' Statement labels all use section InvoiceOutstanding, held in ls_LabelKey,
                    ' with the display label in ls_verificationCode; here OutstandingInvoices
                    ' inside InvoiceOutstanding, and the following cases read InvoiceNumber,
                    ' InvoiceDate, InvoiceAmount, Paid and Remaining from that section.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICENUMBER_STATEMENT"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceOutstanding"
                    ls_verificationCode = "InvoiceNumber"
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICEDATE_STATEMENT"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceOutstanding"
                    ls_verificationCode = "InvoiceDate"
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_INVOICEAMOUNT_STATEMENT"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceOutstanding"
                    ls_verificationCode = "InvoiceAmount"
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_PAID_STATEMENT"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceOutstanding"
                    ls_verificationCode = "Paid"
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"
                Case "LBL_REMAINING_STATEMENT"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceOutstanding"
                    ls_verificationCode = "Remaining"
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "LBL_CODE"
                    On Error Resume Next
                    ls_LabelKey = "InvoiceSlips"
                    ls_verificationCode = "Code"
                    ' Code is read from section InvoiceSlips, the same section used by LBL_HOURS
                    ' and LBL_DATE_SLIPS.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "LBL_REMIT_BY"
                    On Error Resume Next
                    ls_verificationCode = "PleaseRemitBy"
                    ls_LabelKey = ""
                    ' PleaseRemitBy is the same lookup as LBL_PLEASEREMITBY, so both formulas show
                    ' one custom text.
                    ls_CustomLabel = fp_GetPrefCustomLabel(ls_verificationCode, ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "LBL_DATE_FORMAT"
                    On Error Resume Next
                    ' The user's date_format locale preference is quoted into the formula only
                    ' when non-empty.
                    ls_ReportSQL = pref_User_functions.gf_GetPreferenceLocaleValue("date_format")
                    If ls_ReportSQL <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_ReportSQL & """"

                Case "REPORT_HEADER_PATH"
                    On Error Resume Next
                    ls_LabelKey = "report_header"
                    ' The four path formulas read <name>_Path from ol_client through
                    ' fp_GetLogoPath, so report_header reads report_header_Path; an empty result
                    ' leaves the template's own path text.
                    ls_CustomLabel = fp_GetLogoPath(ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "REPORT_FOOTER_PATH"
                    On Error Resume Next
                    ls_LabelKey = "report_footer"
                    ls_CustomLabel = fp_GetLogoPath(ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "INVOICE_HEADER_PATH"
                    On Error Resume Next
                    ls_LabelKey = "invoice_header"
                    ls_CustomLabel = fp_GetLogoPath(ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "INVOICE_FOOTER_PATH"
                    On Error Resume Next
                    ls_LabelKey = "invoice_footer"
                    ls_CustomLabel = fp_GetLogoPath(ls_LabelKey)
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"


                Case "INVOICE_NUMBER_SORT"
                    On Error Resume Next
                    ' The caller's invoice sort text is quoted into the formula; an empty value
                    ' leaves the designed sort.
                    ls_CustomLabel = pInvoiceNumberSort
                    If ls_CustomLabel <> "" Then _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = "" & """" & ls_CustomLabel & """"

                Case "SHOWRATE"
                    On Error Resume Next
                    ' The TimeExpense view_values security result is converted with CStr and
                    ' written unquoted, so the template reads it as a literal rather than as text.
                    ls_verificationCode = CStr(gf_GetOneSecurity(SecModules.TimeExpense, "view_values"))
                    _rptDoc_view_report.DataDefinition.FormulaFields.Item(intFormula).Text = ls_verificationCode
            End Select
        Next

        ' Verification runs after every logon and formula is set; under Resume Next a failure here
        ' does not stop the export below.
        _rptDoc_view_report.VerifyDatabase()

        'Create the directory in Reports area of current customer to export reports
        Dim li_ReportsIndex As Integer

        Dim ls_inv As String
        ' InStr is one-based, so Remove(index) keeps the path up to and including the backslash
        ' before Reports: C:\Site\ReportCenter\Reports\x.rpt gives index 21, C:\Site\ReportCenter\
        ' is kept and ReportExport appended. Without \Reports\ in the path the index is 0 and only
        ' ReportExport remains.
        li_ReportsIndex = InStr(HttpContext.Current.Server.MapPath(ReportPath).Replace("/", "\"), "\Reports\")
        ' The ReportExport folder beside Reports is created when missing, so the exports below
        ' always have a target folder.
        If Not Directory.Exists((HttpContext.Current.Server.MapPath(ReportPath).Remove(li_ReportsIndex) + "ReportExport")) Then
            Directory.CreateDirectory((HttpContext.Current.Server.MapPath(ReportPath).Remove(li_ReportsIndex) + "ReportExport"))
        End If
        Dim ExportAOPath As String
        ' The relative export path loses its ReportCenter segment when the mapped parent folder
        ' already contains ReportCenter, turning ..\ReportCenter\ReportExport\ into
        ' ..\ReportExport\.
        ExportAOPath = "..\ReportCenter\ReportExport\"
        If (HttpContext.Current.Server.MapPath("..")).Contains("ReportCenter") Then
            ExportAOPath = ExportAOPath.Replace("\ReportCenter", String.Empty)
        End If
        Dim ExportDirectory As New System.IO.DirectoryInfo(HttpContext.Current.Server.MapPath(ReportPath).Remove(li_ReportsIndex) + "ReportExport")
        ' HOST sessions also get a subfolder named by the session DBID under the mapped export
        ' path, created when missing.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            If Not Directory.Exists(HttpContext.Current.Server.MapPath(ExportAOPath) & HttpContext.Current.Session("DBID")) Then
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath(ExportAOPath) & HttpContext.Current.Session("DBID"))
            End If
        End If

        ' Angle brackets are removed so the invoice number can appear in a file name; without a
        ' session invoice ls_inv stays Nothing, which the path helper turns into an empty string.
        If Not IsNothing(HttpContext.Current.Session("IR_InvNum")) Then
            ls_inv = HttpContext.Current.Session("IR_InvNum").ToString.Replace("<", "")
            ls_inv = ls_inv.Replace(">", "")
        End If
        ' The project number of the session invoice is read for the export file name; apostrophes
        ' in the invoice number are doubled. For non-invoice loads the result is empty, so no
        ' project segment is added.
        ls_ProjNo = gf_ExecuteQueryScalar("SELECT [Project_Number] FROM [Project] WHERE [Project_ID] = (SELECT project_ID FROM invoice WHERE invoice_number ='" & Replace(CStr(HttpContext.Current.Session("IR_InvNum")), "'", "''") & "')", HttpContext.Current.Session("cnGlobal"))

        ' A template with runtime parameters is forced to VIEWER; no Case below handles VIEWER, so
        ' nothing is exported and the document is only left in session.
        If fp_CheckParametrizedReport(_rptDoc_view_report) = 1 AndAlso sViewOption.ToUpper <> "VIEWER" Then
            sViewOption = "VIEWER"
        End If

        ' Clearing Err here means only errors raised inside the export switch reach the test at
        ' the end of the method.
        Err.Clear()
        Select Case (sViewOption)
            ' PDF, RTF and EXPORT differ only in the extension passed on; the helper picks the
            ' Crystal format from it, with EXPORT writing the ExcelRecord format to a .CSV name.
            Case "PDF"
                fp_SantizeReportInvoicePath(ls_report_path, ls_ProjNo, ls_inv, li_ReportsIndex, ExportDirectory, ".PDF")
            Case "RTF"
                fp_SantizeReportInvoicePath(ls_report_path, ls_ProjNo, ls_inv, li_ReportsIndex, ExportDirectory, ".RTF")
            Case "EXPORT"
                fp_SantizeReportInvoicePath(ls_report_path, ls_ProjNo, ls_inv, li_ReportsIndex, ExportDirectory, ".CSV")
            Case "EMAIL"
                Dim maintoaddress As CrystalDecisions.Shared.MicrosoftMailDestinationOptions
                maintoaddress = New CrystalDecisions.Shared.MicrosoftMailDestinationOptions()
                Dim sResult() As String = Nothing
                Dim InvToEmail As String = ""
                Dim InvCcEmail As String = ""
                ' emailString is split on the two-character separator |. so element 0 is the To
                ' list and element 1 the CC list; first|.second gives To first and CC second.
                ' Split of an empty string still returns one empty element, so To is empty rather
                ' than missing.
                sResult = Split(emailString, "|.")
                If sResult.Length <> 0 Then
                    InvToEmail = sResult(0)
                End If
                If sResult.Length > 1 Then
                    InvCcEmail = sResult(1)
                End If

                ' The array is grown to five slots so slots 2 (subject) and 3 (message) can be
                ' filled below; ReDim Preserve keeps To and CC. Slot 4 gets the EMAIL_CCMAILTO
                ' setting, while only slots 0 to 3 are copied into the mail options.
                If sResult.Length < 5 Then ReDim Preserve sResult(4)
                sResult.SetValue(gf_GetSettings("", "EMAIL_CCMAILTO", "", "String"), 4)
                Dim sEmailElements(3) As String
                Dim sEmailSubjectDef As String = ""
                Dim sInvProjectNumber As String = ""
                ' Only .RPC templates count as invoices here: the subject default becomes INVOICE
                ' and a project number is parsed from the upper-cased record selection. The
                ' formula is split on AND; with at least two parts, the text after the first = of
                ' the first part is taken, so {INVOICE.PROJECT_NUMBER}='P-7' AND {INVOICE.ID}=3
                ' yields 'P-7' with its quotes and a trailing space.
                If _rptDoc_view_report.FileName.ToUpper.EndsWith(".RPC") Then
                    sEmailSubjectDef = "INVOICE"
                    Dim tmpArr() As String = {"AND"}
                    If _rptDoc_view_report.RecordSelectionFormula.ToUpper.Split(tmpArr, StringSplitOptions.RemoveEmptyEntries).Length > 1 Then
                        If _rptDoc_view_report.RecordSelectionFormula.ToUpper.Split(tmpArr, StringSplitOptions.RemoveEmptyEntries)(0).Split("="c).Length > 1 Then
                            sInvProjectNumber = _rptDoc_view_report.RecordSelectionFormula.ToUpper.Split(tmpArr, StringSplitOptions.RemoveEmptyEntries)(0).Split("="c)(1)
                        End If
                    End If
                End If
                ' gf_BuildEmailElements gets the subject default, the parsed project number and
                ' the selection formula as combined earlier; only slots it returns as non-Nothing
                ' override the subject and message.
                sEmailElements = gf_BuildEmailElements(sEmailSubjectDef, sInvProjectNumber, ls_SelectionFormula)
                If sEmailElements(0) <> Nothing Then
                    sResult(2) = sEmailElements(0)
                End If
                If sEmailElements(1) <> Nothing Then
                    Dim sAutoAttachDoc As String = sEmailElements(1)
                End If
                If sEmailElements(2) <> Nothing Then
                    sResult(3) = sEmailElements(2)
                End If
                Dim srptDocEmail As ArrayList = New ArrayList
                srptDocEmail.Add(_rptDoc_view_report)
                ' Invoice mail goes through gp_SendReportMail as PDF and returns String.Empty at
                ' once, so for invoices the session currentReport is not updated and the Crystal
                ' mail export below is not used.
                If sEmailSubjectDef.ToString.ToUpper = ("INVOICE") Then
                    gp_SendReportMail(_rptDoc_view_report, "PDF", InvToEmail, InvCcEmail, sInvProjectNumber, "INVOICE")
                    Return String.Empty
                End If

                ' Non-invoice mail copies To, CC, subject and message into Crystal's mail
                ' destination options and exports the report as PDF through that destination.
                maintoaddress.MailToList = sResult(0)
                maintoaddress.MailCCList = sResult(1)
                maintoaddress.MailSubject = sResult(2)
                maintoaddress.MailMessage = sResult(3)

                _rptDoc_view_report.ExportOptions.DestinationOptions = maintoaddress
                _rptDoc_view_report.ExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
                _rptDoc_view_report.ExportOptions.ExportDestinationType = ExportDestinationType.MicrosoftMail
                _rptDoc_view_report.Export()

        End Select
        ' The document is kept in session for later pages; every path that reaches the end of the
        ' method stores it, whatever the view option.
        HttpContext.Current.Session("currentReport") = _rptDoc_view_report
        ' False is returned only when an error is left from the export step and the option is not
        ' EMAIL; an error while mailing still yields String.Empty.
        If Err.Number <> 0 AndAlso sViewOption <> "EMAIL" Then Return (False)
        Return (String.Empty)
    End Function

    ''' <summary>
    ''' Turns the template path into an export file path and writes the document there in the format
    ''' named by ExportOption (.PDF, .RTF or .CSV). The name gets today's date, invoice templates
    ''' (.rpc) get project and invoice numbers in place of the template name, an optional
    ''' calling-page segment is added, and the Reports folder is redirected to the matching export
    ''' folder. sPath and ExportDirectory are ByVal, so changes stay local; errors are rethrown to
    ''' Load_report, where Resume Next records them in Err.
    ''' </summary>
    Private Sub fp_SantizeReportInvoicePath(sPath As String, ls_PNumber As String, ls_InvNum As String, iLocation As String, ExportDirectory As System.IO.DirectoryInfo, Optional ExportOption As String = "pdf")
        Try

            ' An empty or whitespace path exports nothing and returns normally, so Load_report
            ' sees no error for it.
            If String.IsNullOrEmpty(sPath) Or String.IsNullOrWhiteSpace(sPath) Then
                Exit Sub
            End If
            sPath = sPath.Replace("/", "\")
            'Add Current Date to the file name
            sPath = Replace(sPath, ".rpt", "_" & Date.Today.ToShortDateString.Replace("/", "_") & ExportOption, 1, -1, CompareMethod.Text)

            ' For .rpt templates the extension is already replaced, so ls_FileName is the name
            ' plus today's date, such as Sales_Summary_<date>; for .rpc templates ls_FileName is
            ' just the template name without extension. Spaces become underscores in both.
            Dim ls_FileName As String
            ls_FileName = Path.GetFileName(sPath)
            ls_FileName = ls_FileName.Remove(ls_FileName.LastIndexOf(".")).Replace(" ", "_")
            'Replace special characters
            If ls_InvNum Is Nothing Then ls_InvNum = ""
            ls_InvNum = ls_InvNum.Replace(" ", "_")
            ' Without a project number, .rpc is replaced by invoice number and extension, so
            ' Standard.rpc with invoice 1001 becomes Standard1001.PDF. CompareMethod.Text makes
            ' this and the following replacements case-insensitive.
            If IsNothing(ls_PNumber) Or ls_PNumber = "" Then
                sPath = Replace(sPath, ".rpc", ls_InvNum & ExportOption, 1, -1, CompareMethod.Text)
            ElseIf sPath.ToUpper.Contains("\REPORTS\CUSTOM\") Then
                ' Custom invoice templates: Standard.rpc with project P 7 and invoice 1001 first
                ' becomes Standard_P_7_Inv1001.PDF; removing Standard_ and then any remaining
                ' Standard leaves P_7_Inv1001.PDF. Both removals apply to the whole path, not only
                ' the file name.
                sPath = Replace(sPath, ".rpc", "_" & ls_PNumber.Replace(" ", "_") & "_Inv" & ls_InvNum & ExportOption, 1, -1, CompareMethod.Text)
                sPath = Replace(sPath, ls_FileName & "_", "", 1, -1, CompareMethod.Text)
                sPath = Replace(sPath, ls_FileName, "", 1, -1, CompareMethod.Text)
            Else
                ' Other invoices get the segment without a leading underscore,
                ' StandardP_7_Inv1001.PDF, and the template name is removed only when the loaded
                ' document's file ends in .RPC, leaving P_7_Inv1001.PDF.
                sPath = Replace(sPath, ".rpc", ls_PNumber.Replace(" ", "_") & "_Inv" & ls_InvNum & ExportOption, 1, -1, CompareMethod.Text)
                If _rptDoc_view_report.FileName.ToUpper.EndsWith(".RPC") Then
                    'Remove the template name from the beginning or end of the invoice file name
                    sPath = Replace(sPath, ls_FileName & "_", "", 1, -1, CompareMethod.Text)
                    sPath = Replace(sPath, ls_FileName, "", 1, -1, CompareMethod.Text)
                End If
            End If

            Dim returnVal As String
            ' When the calling page is known, its name and today's date are inserted after the
            ' template-derived name, so a page value Projects turns Sales_Summary_<date> into
            ' Sales_Summary_<date>_Projects_<date>; invoice names whose template part was removed
            ' contain no match and stay as they are.
            If HttpContext.Current.Session("PAGECALLEDFROM") IsNot Nothing Then
                sPath = Replace(sPath, ls_FileName, ls_FileName & "_" & HttpContext.Current.Session("PAGECALLEDFROM").ToString & "_" & Date.Today.ToShortDateString.Replace("/", "_"), 1, -1, CompareMethod.Text)
            End If

            Dim ExportAOPath As String
            ExportAOPath = "..\ReportCenter\ReportExport\"
            ' Same ReportCenter adjustment as in Load_report, but tested against the application
            ' root from MapPath("~") rather than the parent folder.
            If (HttpContext.Current.Server.MapPath("~")).Contains("ReportCenter") Then
                ExportAOPath = ExportAOPath.Replace("\ReportCenter", String.Empty)
            End If
            'Exception for Custom Folder

            If sPath.ToUpper.Contains("\REPORTS\CUSTOM\") Then
                ' Files under Reports\Custom are redirected to a ReportExport folder in the
                ' Reports folder's place, so ...\Reports\Custom\x.PDF becomes
                ' ...\ReportExport\x.PDF.
                sPath = Replace(sPath, "\REPORTS\CUSTOM\", "\ReportExport\", , , CompareMethod.Text)
            ElseIf (sPath.ToUpper.Contains("\CUSTOM REPORTS\") AndAlso HttpContext.Current.Session("Mode") = "HOST") AndAlso (HttpContext.Current.Session("isCustomReport") = True Or HttpContext.Current.Session("isCustomInvoice") = True) Then
                ' HOST custom reports in a Custom Reports folder: the folder part of ReportPath,
                ' up to its last backslash, is swapped for the per-DBID export folder, which is
                ' created if missing and becomes the folder whose permissions are applied.
                ' isCustomInvoice is cleared afterwards, so a later load in the session only takes
                ' the physical-path branch if isCustomReport is still set.
                iLocation = ReportPath.LastIndexOf("\")
                If Not Directory.Exists(HttpContext.Current.Server.MapPath(ExportAOPath) & HttpContext.Current.Session("DBID")) Then
                    Directory.CreateDirectory(HttpContext.Current.Server.MapPath(ExportAOPath) & HttpContext.Current.Session("DBID"))
                End If
                returnVal = ReportPath.Remove(iLocation)
                ExportDirectory = New System.IO.DirectoryInfo(HttpContext.Current.Server.MapPath(ExportAOPath) & HttpContext.Current.Session("DBID"))
                sPath = Replace(sPath, returnVal, HttpContext.Current.Server.MapPath(ExportAOPath) & HttpContext.Current.Session("DBID"), 1, -1, CompareMethod.Text)
                HttpContext.Current.Session("isCustomInvoice") = False 'reset to normal report center
            ElseIf HttpContext.Current.Session("Mode") = "HOST" Then
                ' Other HOST exports replace \Reports\ with \REPORTEXPORT\<DBID>\, matching the
                ' per-DBID folder created in Load_report; non-HOST exports use the shared
                ' ReportExport folder.
                sPath = Replace(sPath, "\REPORTS\", "\REPORTEXPORT\" & HttpContext.Current.Session("DBID") & "\", , , CompareMethod.Text)
            Else
                sPath = Replace(sPath, "\REPORTS\", "\ReportExport\", , , CompareMethod.Text)
            End If

            ' Backslashes are converted to the platform separator, which on Windows is the
            ' backslash again.
            sPath = sPath.Replace("\", Path.DirectorySeparatorChar)
            ' Permissions are applied to the export folder and target file, then an existing file
            ' of the same name is deleted so the export always writes a fresh file.
            gp_ApplyFolderPermission(ExportDirectory)
            gp_ApplyFolderFilePermission(sPath)
            If File.Exists(sPath) Then
                File.Delete(sPath)
            End If

            Select Case ExportOption.ToUpper
                Case ".PDF"
                    _rptDoc_view_report.ExportToDisk(ExportFormatType.PortableDocFormat, sPath)

                Case ".RTF"
                    _rptDoc_view_report.ExportToDisk(ExportFormatType.RichText, sPath)
                Case ".CSV"
                    ' CSV output uses an explicit ExportOptions object: ExcelRecord format to a
                    ' disk file with isolated section export; permissions and deletion are
                    ' repeated just before Export so the target is in the same state as for PDF
                    ' and RTF.
                    Dim CsvOption As New ExportOptions()
                    Dim DiskOpts As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions()
                    CsvOption.FormatOptions = CsvExportSectionsOption.ExportIsolated
                    CsvOption.ExportFormatType = ExportFormatType.ExcelRecord
                    CsvOption.ExportDestinationType = ExportDestinationType.DiskFile
                    DiskOpts.DiskFileName = sPath
                    CsvOption.ExportDestinationOptions = DiskOpts
                    gp_ApplyFolderPermission(ExportDirectory)
                    gp_ApplyFolderFilePermission(sPath)
                    If File.Exists(sPath) Then
                        File.Delete(sPath)
                    End If
                    _rptDoc_view_report.Export(CsvOption)
            End Select


        Catch ex As Exception
            ' The exception is rethrown unchanged so the caller's error handling, not this method,
            ' decides what happens.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns paramvalue from pref_bill_label where display_label with spaces removed equals
    ''' pDisplayLabel, and also rep_section equals pSectionName when a section is given; a stored
    ''' label Balance Due therefore matches BalanceDue. An exception leaves the function without a
    ''' return value, so it yields Nothing, which callers' &lt;&gt; "" test treats like an empty
    ''' label.
    ''' </summary>
    Private Function fp_GetPrefCustomLabel(ByRef pDisplayLabel As String, Optional ByRef pSectionName As String = "") As String
        Try
            Dim ls_Query As String
            If pSectionName <> "" Then
                ls_Query = "SELECT [paramvalue] FROM [pref_bill_label] WHERE REPLACE([display_label],' ','') = '" & pDisplayLabel & "' AND rep_section='" & pSectionName & "';"
            Else
                ls_Query = "SELECT [paramvalue] FROM [pref_bill_label] WHERE REPLACE([display_label],' ','') = '" & pDisplayLabel & "';"
            End If
            Return (gf_ExecuteQueryScalar(ls_Query, HttpContext.Current.Session("cnGlobal")))
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The column name is built from the argument, so invoice_footer reads invoice_footer_Path from
    ''' the first row returned from ol_client; an exception yields Nothing, which callers treat as
    ''' no path.
    ''' </summary>
    Private Function fp_GetLogoPath(ByRef pFieldName As String) As String
        Try
            Return (gf_ExecuteQueryScalar("SELECT TOP 1 " & pFieldName & "_Path  FROM [ol_client];", HttpContext.Current.Session("cnGlobal")))
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' This function concatinates and returns search critieria of a searchable screen
    ''' </summary>
    ''' <returns>String concatinating the search criteria of a searchable screen</returns>
    ''' <remarks></remarks>
    Private Function fp_DisplayReportFilters(Optional ByVal pCurrentTableName As String = "") As String
        ' An empty table name returns an empty string at once. Otherwise the caption source is
        ' chosen by Search.currentTable, not by the parameter, and each table name reads its own
        ' session search-control key.
        If pCurrentTableName = "" Then
            Return ""
        End If

        Dim strFilterDisplay As String = Nothing
        Select Case (Search.currentTable)
            Case "contact"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("ContactSearchFindControl"))
            Case "note"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("NotesSearchFindControl"))
            Case "time_expense"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("TimeSearchFindControl"))
            Case "Project"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("ProjectSearchFindControl"))
            Case "submittal"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("SubmittalsSearchFindControl"))
            Case "Invoice"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("BillingSearchControl"))
            Case "transaction_table"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("TransactionSearchFindControl"))
            Case "Document"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("DocumentSearchControl"))
            Case "event"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("CalendarSearchFindControl"))
            Case "project_task"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("TaskSearchFindControl"))
            Case "rfi"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("RFISearchFindControl"))
            Case "DRAWING"
                strFilterDisplay = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("DrawingSearchFindControl"))
        End Select
        ' The caption is turned into Crystal formula pieces: ToDate and FromDate become spaced
        ' words, |. between a field and its value becomes a colon and space, and |~ between
        ' filters becomes a closing quote, + chr(10) + and an opening quote so each filter starts
        ' a new line. Status|.Open|~Type|.A becomes Status: Open" + chr(10) + "Type: A before the
        ' final 15 characters are cut.
        strFilterDisplay = strFilterDisplay.Replace("ToDate", " To ")
        strFilterDisplay = strFilterDisplay.Replace("FromDate", " From ")
        strFilterDisplay = strFilterDisplay.Replace("|.", ": ")
        strFilterDisplay = strFilterDisplay.Replace("|~", """ + chr(10) + """)
        strFilterDisplay = strFilterDisplay.Remove(strFilterDisplay.Length() - 15)
        ' The prefix closes and reopens the string around Chr(10), so once Load_report wraps the
        ' result in quotes the formula reads "Search Criteria:" + Chr(10) + "<filters>".
        strFilterDisplay = "Search Criteria:" & ControlChars.Quote & " + Chr(10) + " & ControlChars.Quote & strFilterDisplay
        Return strFilterDisplay
    End Function
    ''' <summary>
    ''' Runs a stored report by name without a prepared report object: it loads the report row,
    ''' builds the SQL, runs it into a DataSet also kept in session ReportDS, binds a filtered and
    ''' sorted view and calls Load_report with the PDF option, so the report is exported to PDF and
    ''' its document stored in session as ReportDocument_&lt;name&gt;. Returns String.Empty on
    ''' success, the exception message when the query fails, and Nothing when the template file does
    ''' not exist.
    ''' </summary>
    Public Shared Function PrintReport(ByVal pReportName As String, ByVal pFormulaCount As Int16, ByVal pReportSelection As String, ByVal ls_WhereClause As String, ByRef ls_formulaName() As String, ByRef ls_formulaValue() As String, ByRef lb_AppendFormula As Boolean, Optional ByRef ls_rowFilter As String = "", Optional ByRef ls_sortField As String = "") As String
        Dim rptCurrentReport As New report
        Dim rptSQL As String
        Dim rptDT As DataTable
        Dim rptDR As DataRow = Nothing
        Dim rptDR_path As String = Nothing
        Dim strrptSQLQuery As String
        ' GetReportID returns Guid.Empty when no report has this name, and that id then matches no
        ' row in the query below.
        Dim rptID As String = GetReportID(pReportName).ToString
        rptSQL = "SELECT report_id, sql_query, name, SPExeCommand FROM report WHERE report_id = '" & rptID & "';"
        rptDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), rptSQL)

        If rptDT IsNot Nothing AndAlso rptDT.Rows.Count > 0 Then
            rptDR = rptDT.Rows(0)
            ' The template path is derived from the report's name, so a name Time Summary gives
            ' ../ReportCenter/Reports/Time Summary.rpt.
            rptDR_path = "../ReportCenter/Reports/" & rptDR("name") & ".rpt"
        End If

        ' A non-Nothing where clause, even an empty one, or either of two fixed report ids
        ' switches the query text to the trimmed SPExeCommand; the change is made only to the
        ' in-memory row, not the database.
        If ls_WhereClause IsNot Nothing _
            OrElse rptID = "00000119-0000-0000-0000-000000000000" _
            OrElse rptID = "00000028-0000-0000-0000-000000000000" Then
            ' Drop everything before the first SELECT keyword of the stored command
            rptDR("sql_query") = rptDR("SPExeCommand").TrimStart().Remove(0, rptDR("SPExeCommand").TrimStart().IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
        End If

        ' Mon to Sun reports need SET DATEFIRST before the query runs
        If fp_OverrideDayOfWeek(rptID) = True Then
            ' The stored start day uses 1 for Sunday through 7 for Saturday (as in the GETFIRSTDAY
            ' formula), while SQL Server's DATEFIRST uses 1 for Monday and 7 for Sunday: stored 1
            ' gives 7, stored 2 gives 1, stored 7 gives 6, and anything else gives 7.
            Dim day_of_week As String
            day_of_week = "select start_of_week_day_number from invoice_defaults"
            day_of_week = gf_ExecuteQueryScalar(day_of_week, HttpContext.Current.Session("cnGlobal"))
            Select Case (day_of_week)
                Case 1
                    day_of_week = 7
                Case 2
                    day_of_week = 1
                Case 3
                    day_of_week = 2
                Case 4
                    day_of_week = 3
                Case 5
                    day_of_week = 4
                Case 6
                    day_of_week = 5
                Case 7
                    day_of_week = 6
                Case Else
                    day_of_week = 7
            End Select

            ' For these reports the SET DATEFIRST prefix is used instead of placeholder
            ' substitution; fp_ReplaceSQLParameters is not called for them.
            strrptSQLQuery = "SET DATEFIRST " & day_of_week & "; " & rptDR("sql_query")
        Else
            ' All other reports get their @ placeholders replaced from the caller's formula
            ' values.
            strrptSQLQuery = fp_ReplaceSQLParameters(rptDR("sql_query"), rptID, ls_formulaValue)
        End If
        If rptID = "00000028-0000-0000-0000-000000000000" Then
            ' After substitution, the four named placeholders of this report are each replaced by
            ' the literal '%%'.
            strrptSQLQuery = strrptSQLQuery.Replace("@ProjectNo", "'%%'").Replace("@ProjectName", "'%%'").Replace("@Employee", "'%%'").Replace("@Type", "'%%'")
        End If

        ' The extra clause is inserted just after the last WHERE, ahead of the existing condition:
        ' WHERE a=1 with clause b=2 AND becomes WHERE b=2 AND a=1. The query must contain WHERE,
        ' and the clause must end with a connector for the result to be valid SQL.
        If Not IsNothing(ls_WhereClause) Then
            If Not String.IsNullOrEmpty(strrptSQLQuery) Then
                ls_WhereClause = " " & ls_WhereClause

                strrptSQLQuery = strrptSQLQuery.Insert(strrptSQLQuery.LastIndexOf("WHERE", StringComparison.OrdinalIgnoreCase) + 5, ls_WhereClause)
            End If
        End If

        ' The PDF view option is fixed, so Load_report exports to PDF unless the template's
        ' parameter check forces VIEWER.
        rptCurrentReport.ReportPath = rptDR_path
        rptCurrentReport.sViewOption = "PDF"
        HttpContext.Current.Session("ViewOption") = rptCurrentReport.sViewOption
        Dim rDS As DataSet
        Try
            Dim rptSqlNative As New SQLNative
            rDS = New DataSet
            ' A failing query is caught and its message returned; no template is loaded in that
            ' case.
            rDS = rptSqlNative.ExecuteSqlDataSet(strrptSQLQuery, "ReportDS")

            HttpContext.Current.Session("ReportDS") = rDS
        Catch ex As Exception
            Return (ex.Message)
        End Try

        ' Only when the mapped template exists is the view built and Load_report called; the
        ' filter and sort strings use DataView syntax and are skipped when empty.
        If System.IO.File.Exists(HttpContext.Current.Server.MapPath(rptDR_path)) Then

            Dim rptReportView As DataView = New DataView(rDS.Tables(0))
            If ls_rowFilter <> "" Then _
                           rptReportView.RowFilter = ls_rowFilter
            If ls_sortField <> "" Then _
                           rptReportView.Sort = ls_sortField
            rptCurrentReport.dsViewReport = rptReportView
            ' pFormulaCount is ByVal here, so Load_report's overwrite of the count stays local;
            ' the formula name and value arrays are passed on ByRef, and the group-by value is
            ' Nothing.
            rptCurrentReport.Load_report(pReportSelection, pFormulaCount, ls_formulaName, ls_formulaValue, lb_AppendFormula, Nothing)
            ' One session key per report name, so documents of different reports can be held side
            ' by side.
            HttpContext.Current.Session("ReportDocument_" & pReportName) = rptCurrentReport.RptDoc_view_report
            Try
                ' Cleanup is wrapped so a failure while disposing cannot change the returned
                ' result.
                rptDT.Dispose()
                rptDR = Nothing
            Catch ex As Exception
                'do nothing
            End Try
            Return (String.Empty)
        End If

    End Function

    ''' <summary>
    ''' True only for two fixed report ids. With no declared type the result is an Object holding a
    ''' Boolean, and ReportID is compared as given, without upper-casing.
    ''' </summary>
    Public Shared Function fp_OverrideDayOfWeek(ByRef ReportID As String)
        'Only for Issued Invoices Reports - Mon-Sun and Periodic Mon-Sun
        If ReportID = "00000095-0000-0000-0000-000000000000" Or ReportID = "00000096-0000-0000-0000-000000000000" Then
            Return True
        Else
            Return False
        End If
    End Function

    'This function replaces the @parameter placeholders of the report query with the actual values from the formula values
    Public Shared Function fp_ReplaceSQLParameters(ByVal ls_ReportSQLQuery As String, ByVal ls_ReportID As String, ByVal ls_formulaValue() As String)
        ' A parent report id held in session also takes part in the match, so a child report run
        ' under a listed parent gets the same date substitution. Both ids are upper-cased because
        ' the list spells hex letters in capitals, such as 2C.
        Dim rpt As String
        If HttpContext.Current.Session("Reports_Parent_report_id") IsNot Nothing Then
            rpt = HttpContext.Current.Session("Reports_Parent_report_id").ToString
        Else
            rpt = ls_ReportID
        End If

        ls_ReportID = ls_ReportID.ToUpper()
        rpt = rpt.ToUpper()
        If ls_ReportID = "00000028-0000-0000-0000-000000000000" Or ls_ReportID = "00000092-0000-0000-0000-000000000000" Or ls_ReportID = "00000029-0000-0000-0000-000000000000" Or _
            ls_ReportID = "00000085-0000-0000-0000-000000000000" Or ls_ReportID = "0000002C-0000-0000-0000-000000000000" Or ls_ReportID = "0000002D-0000-0000-0000-000000000000" Or _
            ls_ReportID = "00000087-0000-0000-0000-000000000000" Or ls_ReportID = "00000079-0000-0000-0000-000000000000" Or ls_ReportID = "00000105-0000-0000-0000-000000000000" Or _
            ls_ReportID = "0000002E-0000-0000-0000-000000000000" Or ls_ReportID = "00000093-0000-0000-0000-000000000000" Or ls_ReportID = "0000002F-0000-0000-0000-000000000000" Or _
            ls_ReportID = "00000030-0000-0000-0000-000000000000" Or ls_ReportID = "00000123-0000-0000-0000-000000000000" Or rpt = "00000028-0000-0000-0000-000000000000" Or _
             rpt = "00000092-0000-0000-0000-000000000000" Or rpt = "00000029-0000-0000-0000-000000000000" Or rpt = "00000085-0000-0000-0000-000000000000" Or rpt = "0000002C-0000-0000-0000-000000000000" Or _
             rpt = "0000002D-0000-0000-0000-000000000000" Or rpt = "00000087-0000-0000-0000-000000000000" Or rpt = "00000079-0000-0000-0000-000000000000" Or rpt = "00000105-0000-0000-0000-000000000000" Or _
             rpt = "0000002E-0000-0000-0000-000000000000" Or rpt = "00000093-0000-0000-0000-000000000000" Or rpt = "0000002F-0000-0000-0000-000000000000" Or rpt = "00000030-0000-0000-0000-000000000000" Or (rpt = "00000123-0000-0000-0000-000000000000") Then
            ' For the listed reports, formula values 3 and 4 supply @FromDate and @ToDate: double
            ' quotes are stripped, the text is parsed to year-month-day, apostrophes are doubled
            ' and the result is wrapped in single quotes, so a value parsing to the fifth day of
            ' month 3 of year Y becomes 'Y-3-5'. ls_formulaValue must hold at least five entries.
            ls_ReportSQLQuery = ls_ReportSQLQuery.Replace("@FromDate", "'" + CStr(gf_GetUniversalSQLDateFormat(ls_formulaValue(3).Replace("""", ""))).Replace("'", "''") + "'").Replace("@ToDate", "'" + CStr(gf_GetUniversalSQLDateFormat(ls_formulaValue(4).Replace("""", ""))).Replace("'", "''") + "'")
        ElseIf ls_ReportID = "00000119-0000-0000-0000-000000000000" Then
            ' Report 119 replaces @PROJID with formula value 0 in single quotes, apostrophes
            ' doubled.
            ls_ReportSQLQuery = ls_ReportSQLQuery.Replace("@PROJID", "'" & ls_formulaValue(0).ToString.Replace("'", "''") & "'")
            ls_formulaValue = Nothing ' To hide the runtime parameter form in report center
        End If
        ' If Project Selected - Employee Activity Summary
        If ls_ReportID = "00000028-0000-0000-0000-000000000000" Then
            ' Users without view_hours_all on TimeExpense get a filter on their own gs_user_id
            ' appended to the end of the query text, so the query must end inside a WHERE clause
            ' that has a table aliased ut.
            If gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") = False Then
                ls_ReportSQLQuery = ls_ReportSQLQuery + "AND ut.user_id = '" & HttpContext.Current.Session("gs_user_id") & "'"
            End If
        End If
        Return (ls_ReportSQLQuery)
    End Function
    ''' <summary>
    ''' Date.TryParse uses the current culture, so the same text can parse differently for users
    ''' with different cultures. The output is year-month-day without zero padding, so the seventh
    ''' day of month 5 in year Y becomes Y-5-7; unparsable text is returned unchanged. The untyped
    ''' result is an Object holding a String.
    ''' </summary>
    Public Shared Function gf_GetUniversalSQLDateFormat(ByVal ls_Date As String)
        Dim dt As Date

        'TryParse is used to avoid error handling
        If Date.TryParse(ls_Date, dt) Then
            Return (dt.Year & "-" & dt.Month & "-" & dt.Day)
        Else
            Return (ls_Date)
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when the report has a parameter that appears among the result fields or whose
    ''' Usage value is anything but 2, unless that parameter's description is the runtime marker
    ''' text, in which case the loop stops and 0 is returned. Only the first qualifying parameter
    ''' decides. Any exception, such as no client document being available, gives 0.
    ''' </summary>
    Function fp_CheckParametrizedReport(ByRef prpt As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Int16
        Dim iParamMode As Int16 = 0
        Dim rptClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Try
            rptClientDoc = prpt.ReportClientDocument
            Dim i As Integer
            For i = 0 To rptClientDoc.DataDefController.DataDefinition.ParameterFields.Count - 1
                If rptClientDoc.DataDefController.DataDefinition.ResultFields.FindIndexOf(rptClientDoc.DataDefController.DataDefinition.ParameterFields(i)) <> -1 OrElse CObj(rptClientDoc.DataDefController.DataDefinition.ParameterFields(i)).Usage <> 2 Then
                    'BRINOMEX_RUNTIME_PARAMETER has to be used for ALL runtime parameters
                    If rptClientDoc.DataDefController.DataDefinition.ParameterFields(i).Description = "BRINOMEX_RUNTIME_PARAMETER" Then
                        Exit For
                    End If
                    iParamMode = 1
                    Exit For
                End If
            Next
            Return iParamMode
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Construction resets every field, so properties start unset and Insert_report or
    ''' Update_report write nothing until they are assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' The getter reads Value of a Nullable, which throws InvalidOperationException when the field
    ''' was never set; the other Integer properties below behave the same way.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return (_ol_client_id.Value)
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property
    ''' <summary>
    ''' Guid properties return Guid.Empty until set, which Insert_report and Update_report treat as
    ''' "leave this column alone".
    ''' </summary>
    Public Property report_id() As Guid
        Get
            Return (_report_id)
        End Get
        Set(ByVal value As Guid)
            _report_id = value
        End Set
    End Property
    Public Property name() As String
        Get
            Return (_name)
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return (_description)
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return (_sort_order.Value)
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property code() As String
        Get
            Return (_code)
        End Get
        Set(ByVal value As String)
            _code = value
        End Set
    End Property
    Public Property user_id() As Guid
        Get
            Return (_user_id)
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property
    Public Property report_type() As String
        Get
            Return (_report_type)
        End Get
        Set(ByVal value As String)
            _report_type = value
        End Set
    End Property
    Public Property flag_default() As Integer
        Get
            Return (_flag_default.Value)
        End Get
        Set(ByVal value As Integer)
            _flag_default = value
        End Set
    End Property
    Public Property query_select() As String
        Get
            Return (_query_select)
        End Get
        Set(ByVal value As String)
            _query_select = value
        End Set
    End Property
    Public Property query_from() As String
        Get
            Return (_query_from)
        End Get
        Set(ByVal value As String)
            _query_from = value
        End Set
    End Property
    Public Property query_where() As String
        Get
            Return (_query_where)
        End Get
        Set(ByVal value As String)
            _query_where = value
        End Set
    End Property
    Public Property query_order() As String
        Get
            Return (_query_order)
        End Get
        Set(ByVal value As String)
            _query_order = value
        End Set
    End Property
    Public Property parent_id() As Guid
        Get
            Return (_parent_id)
        End Get
        Set(ByVal value As Guid)
            _parent_id = value
        End Set
    End Property
    Public Property query_order_display() As String
        Get
            Return (_query_order_display)
        End Get
        Set(ByVal value As String)
            _query_order_display = value
        End Set
    End Property
    Public Property base_table_name() As String
        Get
            Return (_base_table_name)
        End Get
        Set(ByVal value As String)
            _base_table_name = value
        End Set
    End Property
    Public Property flag_system() As Integer
        Get
            Return (_flag_system.Value)
        End Get
        Set(ByVal value As Integer)
            _flag_system = value
        End Set
    End Property
    Public Property output_format() As String
        Get
            Return (_output_format)
        End Get
        Set(ByVal value As String)
            _output_format = value
        End Set
    End Property
    Public Property preview_image() As String
        Get
            Return (_preview_image)
        End Get
        Set(ByVal value As String)
            _preview_image = value
        End Set
    End Property
    Public Property report_category_id() As String
        Get
            Return (_report_category_id)
        End Get
        Set(ByVal value As String)
            _report_category_id = value
        End Set
    End Property
    Public Property header_path() As String
        Get
            Return (_header_path)
        End Get
        Set(ByVal value As String)
            _header_path = value
        End Set
    End Property
    Public Property footer_path() As String
        Get
            Return (_footer_path)
        End Get
        Set(ByVal value As String)
            _footer_path = value
        End Set
    End Property
    Public Property title() As String
        Get
            Return (_title)
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    Public Property sql_query() As String
        Get
            Return (_sql_query)
        End Get
        Set(ByVal value As String)
            _sql_query = value
        End Set
    End Property
    Public Property tab_id() As Guid
        Get
            Return (_tab_id)
        End Get
        Set(ByVal value As Guid)
            _tab_id = value
        End Set
    End Property
    Public Property tab_msg() As String
        Get
            Return (_tab_msg)
        End Get
        Set(ByVal value As String)
            _tab_msg = value
        End Set
    End Property
    Public Property find_array_nrelements() As Integer
        Get
            Return (_find_array_nrelements.Value)
        End Get
        Set(ByVal value As Integer)
            _find_array_nrelements = value
        End Set
    End Property
    Public Property find_array_nrrecords() As Integer
        Get
            Return (_find_array_nrrecords.Value)
        End Get
        Set(ByVal value As Integer)
            _find_array_nrrecords = value
        End Set
    End Property
    Public Property report_file_join_id() As Guid
        Get
            Return (_report_file_join_id)
        End Get
        Set(ByVal value As Guid)
            _report_file_join_id = value
        End Set
    End Property
    Public Property flag_public() As Integer
        Get
            Return (_flag_public.Value)
        End Get
        Set(ByVal value As Integer)
            _flag_public = value
        End Set
    End Property
    Public Property find_array() As String
        Get
            Return (_find_array)
        End Get
        Set(ByVal value As String)
            _find_array = value
        End Set
    End Property
    Public Property find_array_dataproviders() As String
        Get
            Return (_find_array_dataproviders)
        End Get
        Set(ByVal value As String)
            _find_array_dataproviders = value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return (_shuffle.Value)
        End Get
        Set(ByVal value As Integer)
            _shuffle = value
        End Set
    End Property
    Public Property flag_active() As Integer
        Get
            Return (_flag_active.Value)
        End Get
        Set(ByVal value As Integer)
            _flag_active = value
        End Set
    End Property
    Public Property IsCustom() As Integer
        Get
            Return (_IsCustom.Value)
        End Get
        Set(ByVal value As Integer)
            _IsCustom = value
        End Set
    End Property

    ''' <summary>
    ''' Guid fields assigned Nothing become Guid.Empty and Nullable fields lose their value, which
    ''' are exactly the states Insert_report and Update_report test to skip a column.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _ol_client_id = Nothing
        _report_id = Nothing
        _name = Nothing
        _description = Nothing
        _sort_order = Nothing
        _code = Nothing
        _user_id = Nothing
        _report_type = Nothing
        _flag_default = Nothing
        _query_select = Nothing
        _query_from = Nothing
        _query_where = Nothing
        _query_order = Nothing
        _parent_id = Nothing
        _query_order_display = Nothing
        _base_table_name = Nothing
        _flag_system = Nothing
        _output_format = Nothing
        _preview_image = Nothing
        _report_category_id = Nothing
        _header_path = Nothing
        _footer_path = Nothing
        _title = Nothing
        _sql_query = Nothing
        _tab_id = Nothing
        _tab_msg = Nothing
        _find_array_nrelements = Nothing
        _find_array_nrrecords = Nothing
        _report_file_join_id = Nothing
        _flag_public = Nothing
        _find_array = Nothing
        _find_array_dataproviders = Nothing
        _shuffle = Nothing
        _flag_active = Nothing
        _IsCustom = Nothing
        _dsViewReport = Nothing
        _ReportPath = Nothing
        _rptDoc_view_report = Nothing
    End Sub

    ''' <summary>
    ''' Inserts one report row built from the fields that are set and returns True; failures from
    ''' Fill or Update propagate to the caller as exceptions.
    ''' </summary>
    Public Function Insert_report() As Boolean
        ' WHERE 1=2 returns no rows, only the table's columns, which gives NewRow the schema and
        ' the command builder what it needs to generate the INSERT.
        _da_report = New SqlDataAdapter("SELECT * FROM report WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report = New DataSet
        _da_report.Fill(_ds_report)
        _cmdBuilder = New SqlCommandBuilder(_da_report)
        Dim newRow As DataRow = _ds_report.Tables(0).NewRow()
        newRow.BeginEdit()
        ' Unset fields are never assigned, so their columns keep the new row's defaults; a
        ' report_id left as Guid.Empty leaves that column for the database to fill.
        If _ol_client_id.HasValue Then newRow("ol_client_id") = _ol_client_id
        If _report_id <> Guid.Empty Then newRow("report_id") = _report_id
        If _name IsNot Nothing Then newRow("name") = _name
        If _description IsNot Nothing Then newRow("description") = _description
        If _sort_order.HasValue Then newRow("sort_order") = _sort_order
        If _code IsNot Nothing Then newRow("code") = _code
        If _user_id <> Guid.Empty Then newRow("user_id") = _user_id
        If _report_type IsNot Nothing Then newRow("report_type") = _report_type
        If _flag_default.HasValue Then newRow("flag_default") = _flag_default
        If _query_select IsNot Nothing Then newRow("query_select") = _query_select
        If _query_from IsNot Nothing Then newRow("query_from") = _query_from
        If _query_where IsNot Nothing Then newRow("query_where") = _query_where
        If _query_order IsNot Nothing Then newRow("query_order") = _query_order
        If _parent_id <> Guid.Empty Then newRow("parent_id") = _parent_id
        If _query_order_display IsNot Nothing Then newRow("query_order_display") = _query_order_display
        If _base_table_name IsNot Nothing Then newRow("base_table_name") = _base_table_name
        If _flag_system.HasValue Then newRow("flag_system") = _flag_system
        If _output_format IsNot Nothing Then newRow("output_format") = _output_format
        If _preview_image IsNot Nothing Then newRow("preview_image") = _preview_image
        If _report_category_id IsNot Nothing Then newRow("report_category_id") = _report_category_id
        If _header_path IsNot Nothing Then newRow("header_path") = _header_path
        If _footer_path IsNot Nothing Then newRow("footer_path") = _footer_path
        If _title IsNot Nothing Then newRow("title") = _title
        If _sql_query IsNot Nothing Then newRow("sql_query") = _sql_query
        If _tab_id <> Guid.Empty Then newRow("tab_id") = _tab_id
        If _tab_msg IsNot Nothing Then newRow("tab_msg") = _tab_msg
        If _find_array_nrelements.HasValue Then newRow("find_array_nrelements") = _find_array_nrelements
        If _find_array_nrrecords.HasValue Then newRow("find_array_nrrecords") = _find_array_nrrecords
        If _report_file_join_id <> Guid.Empty Then newRow("report_file_join_id") = _report_file_join_id
        If _flag_public.HasValue Then newRow("flag_public") = _flag_public
        If _find_array IsNot Nothing Then newRow("find_array") = _find_array
        If _find_array_dataproviders IsNot Nothing Then newRow("find_array_dataproviders") = _find_array_dataproviders
        If _shuffle.HasValue Then newRow("shuffle") = _shuffle
        If _flag_active.HasValue Then newRow("flag_active") = _flag_active
        If _IsCustom.HasValue Then newRow("IsCustom") = _IsCustom
        newRow.EndEdit()
        _ds_report.Tables(0).Rows.Add(newRow)
        ' Update sends only the single added row, through the INSERT generated by the command
        ' builder.
        _da_report.Update(_ds_report)
        Return True
    End Function

    ''' <summary>
    ''' Changes the report row with id p_id, returning False when no such row exists and True after
    ''' the update; other failures propagate as exceptions.
    ''' </summary>
    Public Function Update_report(ByVal p_id As Guid) As Boolean
        ' Only seven columns are fetched, including the report_id key the command builder needs,
        ' so the edited row holds only output_format, description, title, sql_query,
        ' base_table_name, parent_id and report_id; callers are expected to set only fields among
        ' these before calling.
        Dim ls_Query As String = "SELECT report_id,output_format,description,title,sql_query,base_table_name,parent_id FROM report WHERE report_id = '" & p_id.ToString & "';"
        _da_report = New SqlDataAdapter(ls_Query, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report = New DataSet
        _da_report.Fill(_ds_report)
        _cmdBuilder = New SqlCommandBuilder(_da_report)
        ' No matching row means nothing is changed and False is returned.
        If _ds_report.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim editRow As DataRow = _ds_report.Tables(0).Rows(0)
            editRow.BeginEdit()
            If _ol_client_id.HasValue Then editRow("ol_client_id") = _ol_client_id
            If _report_id <> Guid.Empty Then editRow("report_id") = _report_id
            If _name IsNot Nothing Then editRow("name") = _name
            If _description IsNot Nothing Then editRow("description") = _description
            If _sort_order.HasValue Then editRow("sort_order") = _sort_order
            If _code IsNot Nothing Then editRow("code") = _code
            If _user_id <> Guid.Empty Then editRow("user_id") = _user_id
            If _report_type IsNot Nothing Then editRow("report_type") = _report_type
            If _flag_default.HasValue Then editRow("flag_default") = _flag_default
            If _query_select IsNot Nothing Then editRow("query_select") = _query_select
            If _query_from IsNot Nothing Then editRow("query_from") = _query_from
            If _query_where IsNot Nothing Then editRow("query_where") = _query_where
            If _query_order IsNot Nothing Then editRow("query_order") = _query_order
            If _parent_id <> Guid.Empty Then editRow("parent_id") = _parent_id
            If _query_order_display IsNot Nothing Then editRow("query_order_display") = _query_order_display
            If _base_table_name IsNot Nothing Then editRow("base_table_name") = _base_table_name
            If _flag_system.HasValue Then editRow("flag_system") = _flag_system
            If _output_format IsNot Nothing Then editRow("output_format") = _output_format
            If _preview_image IsNot Nothing Then editRow("preview_image") = _preview_image
            If _report_category_id IsNot Nothing Then editRow("report_category_id") = _report_category_id
            If _header_path IsNot Nothing Then editRow("header_path") = _header_path
            If _footer_path IsNot Nothing Then editRow("footer_path") = _footer_path
            If _title IsNot Nothing Then editRow("title") = _title
            If _sql_query IsNot Nothing Then editRow("sql_query") = _sql_query
            If _tab_id <> Guid.Empty Then editRow("tab_id") = _tab_id
            If _tab_msg IsNot Nothing Then editRow("tab_msg") = _tab_msg
            If _find_array_nrelements.HasValue Then editRow("find_array_nrelements") = _find_array_nrelements
            If _find_array_nrrecords.HasValue Then editRow("find_array_nrrecords") = _find_array_nrrecords
            If _report_file_join_id <> Guid.Empty Then editRow("report_file_join_id") = _report_file_join_id
            If _flag_public.HasValue Then editRow("flag_public") = _flag_public
            If _find_array IsNot Nothing Then editRow("find_array") = _find_array
            If _find_array_dataproviders IsNot Nothing Then editRow("find_array_dataproviders") = _find_array_dataproviders
            If _shuffle.HasValue Then editRow("shuffle") = _shuffle
            If _flag_active.HasValue Then editRow("flag_active") = _flag_active
            If _IsCustom.HasValue Then editRow("IsCustom") = _IsCustom
            editRow.EndEdit()
            ' The command builder turns the edited row into an UPDATE keyed on report_id.
            _da_report.Update(_ds_report)
            Return True
        End If
    End Function

    Public Function Delete_report(ByVal p_id As Guid) As Boolean
        ' The id is formatted with Guid.ToString inside the literal; the method returns True when
        ' ExecuteSql returns anything other than zero.
        Dim ls_Query As String = "DELETE FROM report WHERE report_id = '" & p_id.ToString & "';"
        Dim objSqlNative As New SQLNative
        Return objSqlNative.ExecuteSql(ls_Query, False) <> 0
    End Function

    Public Shared Function GetReportName(ByVal rpID As String) As String
        Dim objSqlNative As New SQLNative
        ' For reports with flag_system 0 and IsCustom 1 the title is returned; every other report
        ' returns its name. Apostrophes in the id are doubled.
        Dim ls_Query As String = "select Case WHEN flag_system=0 AND IsCustom =1 THEN title else name END AS name from report where report_id='" & Replace(rpID, "'", "''") & "';"
        Return CStr(objSqlNative.ExecuteScalar(ls_Query))
    End Function

    Public Shared Function GetReportID(ByVal ReportName As String) As Guid
        Dim objSqlNative As New SQLNative
        ' Looks the report up by exact name; no match gives Guid.Empty, and the found value is
        ' cast directly to Guid.
        Dim ls_Query As String = "select report_id from report where name='" & Replace(ReportName, "'", "''") & "';"
        Dim objResult As Object = objSqlNative.ExecuteScalar(ls_Query)
        If objResult Is Nothing Then
            Return Guid.Empty
        End If
        Return DirectCast(objResult, Guid)
    End Function

    Public Shared Function fp_IsCategory(ByVal pRptID As String) As Boolean
        ' Counts the report with this id only when it has a name, no sql_query and at least one
        ' child whose parent_id points at it, so a positive count marks a category node.
        Dim ls_Query As String = "SELECT count(report_id) FROM report R WHERE (name is not null) AND sql_query IS NULL AND"
        ls_Query = ls_Query & "(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) > 0 AND report_id = '" & Replace(pRptID, "'", "''") & "';"
        ls_Query = gf_ExecuteQueryScalar(ls_Query, HttpContext.Current.Session("cnGlobal"))
        ' A non-numeric scalar result, such as an empty one, is treated as 0 so the conversion
        ' below cannot fail.
        If Not IsNumeric(ls_Query) Then
            ls_Query = CStr(0)
        End If
        If CDbl(ls_Query) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class

' Works with Crystal Reports documents in an ASP.NET session. It repoints every database
' connection of a report at the SQL Server server and catalog kept in session state, rewrites date
' and currency formats in a report and its subreports, opens the report viewer page in a popup,
' and gives the folder for report exports. Apart from the formatting method, each routine reads
' HttpContext.Current, so it can only run inside a request. The two public lists are module
' fields, so one instance of each is shared by every session and request of the application.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.SessionState

Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.Controllers

Imports System.Type
Imports System.Activator
Imports System.Runtime.InteropServices
Imports CrystalDecisions.ReportAppServer.ReportDefModel

Public Module mdlReports
    ''' <summary>
    ''' As a module field this list lives for the life of the application and is the same object for
    ''' every session and thread.
    ''' </summary>
    Public g_ReportObject As New ArrayList
    ''' <summary>
    ''' Starts with one element, an empty inner ArrayList, so index 0 exists from the start.
    ''' </summary>
    Public g_ReportObjectMulEmail As New ArrayList From {New ArrayList}

    ''' <summary>
    ''' Rebinds each connection of the report's in-process RAS client document to the session's
    ''' server and catalog. For each connection it keeps a copy of the original, edits the logon
    ''' properties and attributes, then hands the old and new connection to ReplaceConnection. An
    ''' empty fs_ArchiveConnectString selects the main catalog and any other value the archive
    ''' catalog; the string's content is not otherwise read.
    ''' </summary>
    Public Sub Use_in_proc_RAS(ByRef m_crNetDoc As ReportDocument, ByRef fs_ArchiveConnectString As String)
        Dim pISCReportClientDocument As ISCDReportClientDocument
        Dim pdmPTbl As Fields
        Dim docConnections As ConnectionInfos
        Dim logonCI As ConnectionInfos
        Dim pCI As ConnectionInfo
        Dim protoCI As ConnectionInfo
        Dim props As PropertyBag


        ' These objects are created from class IDs. pCI, props, logonCI and pdmPTbl are all
        ' reassigned inside the loop, while protoCI keeps this instance and serves as the copy
        ' target on every pass.
        pdmPTbl = Activator.CreateInstance(Type.GetTypeFromCLSID(New System.Guid("FB13415D-7F5B-4315-87BF-1A19DB016338")))
        logonCI = Activator.CreateInstance(Type.GetTypeFromCLSID(New System.Guid("28B4D5F6-C147-4897-B7A1-E615CB6C86C9")))
        pCI = Activator.CreateInstance(Type.GetTypeFromCLSID(New System.Guid("0F0EEB0E-21BE-4BE8-98EB-79B21E5B4DA5")))
        protoCI = Activator.CreateInstance(Type.GetTypeFromCLSID(New System.Guid("0F0EEB0E-21BE-4BE8-98EB-79B21E5B4DA5")))
        props = Activator.CreateInstance(Type.GetTypeFromCLSID(New System.Guid("EC75982C-37CF-4F20-8736-92901B9FCAD7")))

        pISCReportClientDocument = m_crNetDoc.ReportClientDocument
        docConnections = pISCReportClientDocument.DatabaseController.GetConnectionInfos(Nothing)

        Dim CurrentConnection As Int16
        ' With zero connections the body never runs; the Int16 counter caps the index at 32767.
        For CurrentConnection = 0 To docConnections.Count - 1
            pCI = docConnections.Item(CurrentConnection)
            ' Copies the connection as it stands before any edit into protoCI, which
            ' ReplaceConnection later receives as the connection to be replaced, so this copy has
            ' to be taken before the edits below.
            CType(docConnections.Item(CurrentConnection), ISCRConnectionInfo).CopyTo(protoCI, True)

            ' props is rebound to the connection's own logon property bag, so the edits below act
            ' on that bag, which is written back into the attributes after the attribute edits.
            props = pCI.Attributes.Item("QE_LogonProperties")

            ' Each key is first added with the value "0"; the With block below then sets the value
            ' each key ends with, so Initial Catalog and Integrated Security end up with the
            ' session-based values rather than "0".
            props.Add("Connect Timeout", "0")
            props.Add("General Timeout", "0")
            props.Add("Initial Catalog", "0")
            props.Add("Integrated Security", "0")
            props.Add("Tag with column collation when possible", "0")
            props.Add("Use Encryption for Data", "0")

            'For this function to work correctly on Compatibility Mode (the default Report mode in IIS6), 
            'it's necessary to remove the "Database Type" parameter from the Connection Properties


            props.Remove("Database Type")


            With props
                ' The server name from session "gs_ServerName" is also written to
                ' QE_ServerDescription below, so the two stay in step.
                .Item("Data Source") = HttpContext.Current.Session("gs_ServerName")
                .Item("Locale Identifier") = "1033"
                .Item("OLE DB Services") = "-5"
                .Item("Provider") = "SQLOLEDB"
                .Item("Connect Timeout") = "15"
                .Item("General Timeout") = "0"
                ' Example: with session catalog "Sales", an empty archive string gives "Sales" and
                ' any non-empty string gives "SalesARK". A Nothing argument compares equal to ""
                ' in Visual Basic and takes the first branch.
                If fs_ArchiveConnectString = "" Then
                    .Item("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog")
                Else
                    .Item("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                End If
                ' A session value of 0 means a SQL Server login and anything else integrated
                ' security; the same test below decides whether a user name and password are
                ' written.
                If HttpContext.Current.Session("UseWinAuth") = 0 Then
                    .Item("Integrated Security") = "0"
                Else
                    .Item("Integrated Security") = "1"
                End If
                .Item("Tag with column collation when possible") = "0"
                .Item("Use Encryption for Data") = "0"
            End With

            With pCI.Attributes
                If fs_ArchiveConnectString = "" Then
                    ' QE_DatabaseName repeats the Initial Catalog choice made above, so the
                    ' attribute and the logon property name the same database.
                    .Item("QE_DatabaseName") = HttpContext.Current.Session("gs_InitialCatalog")
                Else
                    .Item("QE_DatabaseName") = HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                End If
                .Item("QE_ServerDescription") = HttpContext.Current.Session("gs_ServerName")
            End With


            ' With integrated security the connection's user name and password are left as the
            ' report has them; otherwise the session's gs_saUID and gs_saPWD are written to the
            ' connection in the document's collection.
            If HttpContext.Current.Session("UseWinAuth") = 0 Then
                docConnections.Item(CurrentConnection).UserName = CStr(HttpContext.Current.Session("gs_saUID"))
                docConnections.Item(CurrentConnection).Password = CStr(HttpContext.Current.Session("gs_saPWD"))
            End If
            ' Puts the edited property bag back under QE_LogonProperties so the connection carries
            ' the new server, catalog and security settings.
            pCI.Attributes.Item("QE_LogonProperties") = props


            ' logonCI receives pCI and is then rebound to the document's connection collection, so
            ' pCI is reread from the document at the current index before the swap.
            logonCI.Add(pCI)
            logonCI.Item(CurrentConnection) = pCI

            logonCI = docConnections
            pCI = logonCI.Item(CurrentConnection)
            ' The data definition's parameter fields are passed to ReplaceConnection along with
            ' the old connection (protoCI) and the edited one (pCI).
            pdmPTbl = pISCReportClientDocument.DataDefController.DataDefinition.ParameterFields
            pISCReportClientDocument.DatabaseController.ReplaceConnection(protoCI, pCI, pdmPTbl, 4)
        Next CurrentConnection

    End Sub

    ''' <summary>The folder of this session's report exports (mail attachments, uploads) under the site's ReportExport folder, made if missing.</summary>
    Public Function gf_GetReportExportsPhysicalFolderPath(ByVal pSessionFolder As Boolean) As String
        ' With pSessionFolder False the ReportExport root is returned without being checked or
        ' created.
        Dim ls_Path As String = HttpContext.Current.Server.MapPath("~/ReportExport")
        ' CreateDirectory returns the existing folder when it is already there, so repeated calls
        ' in one session give the same path: the ReportExport root combined with the SessionID.
        If pSessionFolder Then ls_Path = System.IO.Directory.CreateDirectory(System.IO.Path.Combine(ls_Path, HttpContext.Current.Session.SessionID)).FullName
        Return ls_Path
    End Function

    ''' <summary>
    ''' Records the report in session and registers a script that opens the report viewer page in a
    ''' popup when the page renders. The name decides which session keys are cleared and what
    ''' Report_Name holds; the viewer page opened is always the same, and ChangePath only chooses
    ''' how its relative URL is written. FiltersEnabled False stores ReportFromNavigator True, and
    ''' the reverse.
    ''' </summary>
    Public Sub gp_OpenReport(ByVal ReportName As String, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal Page1 As System.Web.UI.Page, Optional ByVal ChangePath As Boolean = False, Optional ByVal FiltersEnabled As Boolean = False)
        Dim ReportText As String

        'FiltersEnabled is not enabled if we call gp_OpenReport from NAVIGATOR

        If ReportName.ToUpper <> "IR" And ReportName.ToUpper <> "BR" Then
            ' Names other than IR and BR, compared case-insensitively, clear CalledFrom and
            ' TempCalledFrom; for IR and BR both keys keep whatever was set before.
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing
        End If

        System.Web.HttpContext.Current.Session("currentReport") = Nothing

        'Generates Unique File Names
        Session("Report_Name") = ReportName

        ' The GUID is appended after Report_Name has been stored, so the session keeps the plain
        ' name and only the local copy carries the suffix.
        Dim NewGuid As System.Guid
        NewGuid = System.Guid.NewGuid()
        ReportName = ReportName & NewGuid.ToString

        If FiltersEnabled = True Then
            Session("ReportFromNavigator") = False
        Else
            Session("ReportFromNavigator") = True
        End If


        ' InStr returns a position, 0 when absent, and Or on the positions is nonzero while any of
        ' the five characters is present. One pass clears them all, since Replace removes every
        ' occurrence, and "&" and "+" are removed as well. Example: "Sales (Q1)" plus its GUID
        ' becomes "SalesQ1" followed by the GUID's 32 hex digits, with the hyphens and the space
        ' stripped.
        While InStr(ReportName, " ") Or InStr(ReportName, "(") Or _
            InStr(ReportName, ")") Or InStr(ReportName, "-") Or _
            InStr(ReportName, ",")
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")

        End While

        Dim Opts(0) As String
        Dim Flags(0) As String

        Dim vs_Path As String
        ' The browser resolves this relative URL against the calling page's folder, so True suits
        ' callers one folder deeper than those that pass False.
        If ChangePath = True Then
            vs_Path = "../ReportCenter/ReportView.aspx"
        Else
            vs_Path = "ReportCenter/ReportView.aspx"
        End If

        ' The popup's window name is the fixed "Reports", so every call targets the same named
        ' browser window and one still open is reused instead of a new one being opened.
        ReportName = "Reports"

        ' The block is registered under type Page and key "MyWin"; ASP.NET emits one block per
        ' type and key, so a second call in the same request adds nothing. The window is 900 by
        ' 800 at left 70, top 20, with scrollbars and resizing, and is given focus.
        Page1.ClientScript.RegisterClientScriptBlock( _
           GetType(System.Web.UI.Page), "MyWin", _
           "<script language=Javascript> var RptWnd=" & _
           "window.open('" & vs_Path & "','" & ReportName & "'," & _
           "'status=0,top=20,left=70,toolbar=0," & _
           "height=800,scrollbars=1,resizable=1," & _
           " width=900');RptWnd.focus();</script>")

    End Sub

    ''' <summary>
    ''' Rewrites formats in place on the report's RAS client document. Currency fields get a
    ''' trailing floating symbol, and date and date-time fields show day, month and four-digit year
    ''' with leading zeros, dot separators and no time part. In text objects every embedded field
    ''' element receives both the date and the currency settings, whatever that field holds.
    ''' Subreport objects in the main report get the same pass through their own client document,
    ''' and objects of other kinds are left alone.
    ''' </summary>
    Public Sub gp_AdaptFinnishInvoices(ByRef prpt As ReportDocument)
        'Este procedimiento ajusta los formatos de separación decimal, de moneda
        'y de fechas para las facturas finlandesas, de manera que se ajuste al
        'formato local

        Dim RO As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
        Dim FO As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject

        Dim [TO] As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject
        Dim Prgphs As Paragraphs
        Dim pEl As ParagraphElements
        Dim pEl1 As ParagraphElement

        Dim SRO As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject
        Dim SROS As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
        Dim NRO As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
        Dim NFO As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject
        Dim SRC As SubreportClientDocument

        Dim NTO As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject 'Esto para que busque en los subreports
        Dim NPrgphs As Paragraphs
        Dim NpEl As ParagraphElements 'Esto para que busque en los subreports
        Dim NpEl1 As ParagraphElement 'Esto para que busque en los subreports

        ' Any exception ends the pass and is passed on to the caller. Objects already modified
        ' keep the new format and the rest keep their old one.
        Try
            Dim prcd As ISCDReportClientDocument
            prcd = prpt.ReportClientDocument

            Dim ROS As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
            ROS = prcd.ReportDefController.ReportObjectController.GetAllReportObjects()

            For Each RO In ROS
                ' Field objects of other value types, such as strings, pass through unchanged.
                If RO.Kind = CrReportObjectKindEnum.crReportObjectKindField Then
                    FO = RO

                    If FO.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField Then
                        FO.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                        FO.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                        ' Each changed object is handed back to the controller with Modify,
                        ' passing it as both the object to replace and its replacement.
                        prcd.ReportDefController.ReportObjectController.Modify(FO, FO)


                    ElseIf FO.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateField Or _
                          FO.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then

                        ' Example: day 5 of month 3 prints as 05.03 followed by the four-digit
                        ' year. NotUsingDefaults makes the field use these settings instead of the
                        ' system date defaults.
                        FO.FieldFormat.DateFormat.DateFirstSeparator = "."
                        FO.FieldFormat.DateFormat.DateSecondSeparator = "."
                        FO.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                        FO.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                        FO.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                        FO.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear
                        FO.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                        FO.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                        prcd.ReportDefController.ReportObjectController.Modify(FO, FO)
                    End If
                ElseIf RO.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                    [TO] = RO
                    Prgphs = [TO].Paragraphs
                    For Each TPrgrph As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph In Prgphs
                        pEl = TPrgrph.ParagraphElements
                        For Each pEl1 In pEl
                            ' Only field elements are changed; plain text runs stay as written.
                            If pEl1.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                Dim PFO As ParagraphFieldElement
                                PFO = pEl1
                                PFO.FieldFormat.DateFormat.DateFirstSeparator = "."
                                PFO.FieldFormat.DateFormat.DateSecondSeparator = "."
                                PFO.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                PFO.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                                PFO.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                PFO.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                PFO.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                PFO.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear

                                PFO.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                PFO.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                                ' Modify runs once for each field element found, so a text object
                                ' holding three fields is committed three times, each time with
                                ' all changes made so far.
                                prcd.ReportDefController.ReportObjectController.Modify([TO], [TO])
                            End If
                        Next
                    Next
                ElseIf RO.Kind = CrReportObjectKindEnum.crReportObjectKindSubreport Then
                    SRO = RO
                    ' The subreport is opened by name through the SubreportController, and its
                    ' objects are edited and committed through that subreport's own controller,
                    ' not the main report's.
                    SRC = prcd.SubreportController.GetSubreport(SRO.SubreportName)
                    SROS = SRC.ReportDefController.ReportObjectController.GetAllReportObjects

                    For Each NRO In SROS
                        ' Inside the subreport only field and text objects are handled, with the
                        ' same settings as in the main report.
                        If NRO.Kind = CrReportObjectKindEnum.crReportObjectKindField Then
                            NFO = NRO

                            If NFO.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField Then
                                NFO.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                NFO.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                                SRC.ReportDefController.ReportObjectController.Modify(NFO, NFO)


                            ElseIf NFO.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateField Or _
                                   NFO.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then

                                NFO.FieldFormat.DateFormat.DateFirstSeparator = "."
                                NFO.FieldFormat.DateFormat.DateSecondSeparator = "."
                                NFO.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                NFO.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                                NFO.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                NFO.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear
                                NFO.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                NFO.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                SRC.ReportDefController.ReportObjectController.Modify(NFO, NFO)

                            End If
                        ElseIf NRO.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                            NTO = NRO
                            NPrgphs = NTO.Paragraphs
                            For Each NPrgrph As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph In NPrgphs
                                NpEl = NPrgrph.ParagraphElements
                                For Each NpEl1 In NpEl
                                    If NpEl1.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                        Dim NPFO As ParagraphFieldElement
                                        NPFO = NpEl1
                                        NPFO.FieldFormat.DateFormat.DateFirstSeparator = "."
                                        NPFO.FieldFormat.DateFormat.DateSecondSeparator = "."
                                        NPFO.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                        NPFO.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                                        NPFO.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                        NPFO.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                        NPFO.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                        NPFO.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear

                                        NPFO.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                        NPFO.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                                        ' As in the main report, a subreport text object is
                                        ' committed once for each field element it holds.
                                        SRC.ReportDefController.ReportObjectController.Modify(NTO, NTO)
                                    End If
                                Next
                            Next
                        End If
                    Next
                End If
            Next
        Catch
            Throw
        End Try

    End Sub

End Module

' Opens invoice reports in a new browser window by registering a window.open script on the current
' page, and advances a project's stored invoice number; InvoiceLineItem can insert itself through
' the data layer. Multi-invoice previews do not put their data in the URL. Instead they write it
' to an AOSTable settings row whose name ends in a per-user counter one above the highest found,
' and pass that row name to ReportCenter.aspx. The preview helpers read the user ID and shared
' connection from session state and cast the current handler to a Page, so they work only inside a
' page request.
Imports System.Web

Partial Public Class Invoice

    Enum Action
        Deleted = 0
        Finalized = 1
    End Enum

    ''' <summary>
    ''' Opens one invoice in ReportCenter. When pAttachIntoSingle or pOpenMultiWindow is True, the
    ''' invoice number and email string are saved in a new settings row, and the row name is sent in
    ''' place of the invoice number. Otherwise pInvNo goes into the URL directly. Always returns
    ''' True.
    ''' </summary>
    Public Shared Function gf_PreviewInvoice(ByVal pInvNo As String, _
                                             Optional pIsEmail As Boolean = False, _
                                             Optional pEmailString As String = "", _
                                             Optional pAttachIntoSingle As Boolean = False, _
                                             Optional pOpenMultiWindow As Boolean = False) As Boolean

        Dim strSql As String
        If pAttachIntoSingle Or pOpenMultiWindow Then

            '--- Begin call to new GT window ---
            strSql = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'MUL_INV_EMAIL_" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "_%' ORDER BY LEN(ParamName) DESC, ParamName DESC"
            ' With names ending _9 and _10, text order alone would rank _9 first; ordering by
            ' length first picks _10.
            strSql = gf_ExecuteQueryScalar(strSql, _
                                            HttpContext.Current.Session("cnGlobal"))

            If strSql = String.Empty Then
                ' No earlier row for this user, so the counter starts at 1; the Integer is
                ' implicitly converted to the string "1".
                strSql = 1
            Else
                ' The longest name, then the highest, carries the highest suffix. Everything after
                ' its last "_" is read: a name ending in "_14" gives suffix 15, and a non-numeric
                ' ending falls back to 1.
                strSql = strSql.Substring(strSql.LastIndexOf("_") + 1)
                If IsNumeric(strSql) Then
                    strSql = Val(strSql) + 1
                Else
                    strSql = 1
                End If
            End If

            ' Builds the row name from the user ID and the counter; for example, user 42 with
            ' counter 3 gives MUL_INV_EMAIL_42_3.
            strSql = "MUL_INV_EMAIL_" & HttpContext.Current.Session("gs_UserID") & "_" & strSql
            ' The stored value is the invoice number, then the separator "||..", then the cleaned
            ' email string; for example, invoice 1001 is stored as 1001||.. followed by the
            ' cleaned text.
            gf_WriteSettings("", strSql, pInvNo & "||.." & gf_CleanString(pEmailString))

        Else
            strSql = pInvNo
        End If

        Dim pg As System.Web.UI.Page
        ' CType throws InvalidCastException when the current handler is not a Page.
        pg = CType(HttpContext.Current.Handler, System.Web.UI.Page)

        ' InvoiceNo (the row name or the invoice number) and EmailString are URL-encoded. The
        ' booleans render as True or False, and the session's UniqueKeyInvoice value is appended
        ' as is. EmailString is sent even when it was also saved in the settings row.
        strSql = "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & System.Web.HttpUtility.UrlEncode(strSql) & "&IsEmail=" & pIsEmail & "&EmailString=" & System.Web.HttpUtility.UrlEncode(pEmailString) & "&AttachIntoSingle=" & pAttachIntoSingle & "&UniqueKeyInvoice=" & HttpContext.Current.Session("UniqueKeyInvoice") & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>"
        ' RegisterClientScriptBlock keeps only the first block per type and key in a request. The
        ' bulk preview uses the same key, MyWin, so a second preview call in the same request
        ' opens no extra window.
        pg.ClientScript.RegisterClientScriptBlock(pg.GetType(), "MyWin", strSql)

        ' Nothing here resets this flag, so it stays True in the session until other code clears
        ' it.
        HttpContext.Current.Session("AbortTemplateLoad") = True
        Return True

    End Function

    ''' <summary>
    ''' Opens ReportCenter for many invoices at once. The numbers are saved comma-joined in a new
    ''' INV_NUMS_ settings row, and only the row name is sent. Returns False without writing
    ''' anything when the array is empty; a Nothing array throws at the Length check.
    ''' </summary>
    Public Shared Function gf_BulkPreviewInvoice(ByVal pInvNo() As String, _
                                                 ByVal pCalledFrom As String) As Boolean
        Dim strSql As String
        Dim pg As System.Web.UI.Page
        pg = CType(HttpContext.Current.Handler, System.Web.UI.Page)

        '--- Begin call to new GT window ---
        If pInvNo.Length > 0 Then
            strSql = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'INV_NUMS_" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "_%' ORDER BY LEN(ParamName) DESC, ParamName DESC"
            strSql = gf_ExecuteQueryScalar(strSql, _
                                           HttpContext.Current.Session("cnGlobal"))

            If strSql = String.Empty Then
                strSql = 1
            Else
                ' Same suffix rule as the single preview: the number after the last "_" of the
                ' found name plus one, otherwise 1.
                strSql = strSql.Substring(strSql.LastIndexOf("_") + 1)
                If IsNumeric(strSql) Then
                    strSql = Val(strSql) + 1
                Else
                    strSql = 1
                End If
            End If

            ' For example, user 42 whose highest row ends in _7 gets INV_NUMS_42_8; strSql keeps
            ' this name for the URL below.
            strSql = "INV_NUMS_" & HttpContext.Current.Session("gs_UserID") & "_" & strSql
            ' Three numbers are stored as A1,A2,A3; the whole joined text goes through
            ' gf_CleanString after joining.
            gf_WriteSettings("", strSql, gf_CleanString(String.Join(",", pInvNo)))
        Else
            Return False
        End If

        ' The report page receives the settings row name as InvoiceNos, never the numbers
        ' themselves, plus pCalledFrom.
        strSql = "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=BULKINVOICE&InvoiceNos=" & strSql & "&PAGECALLEDFROM=" & pCalledFrom & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>"

        pg.ClientScript.RegisterClientScriptBlock(pg.GetType(), "MyWin", strSql)

        Return True
    End Function

    ''' <summary>
    ''' Reads the project's current invoice number from project_bill and increments the digits after
    ''' the last delimiter, keeping the prefix and the zero width; INV-0099 yields INV-0100. When
    ''' IncReq is True it writes that next number back. The return value is the number read before
    ''' incrementing, not the computed one.
    ''' </summary>
    Public Shared Function projectSpecific_invoiceNumber_increment(pProjectID As String, Optional IncReq As Boolean = True) As String
        Dim sql As New SQLNative
        Dim strSQL As String
        Dim DatFld As String


        strSQL = "SELECT Top 1 invoice_number FROM project_bill WHERE project_id = '" & Replace(pProjectID, "'", "''") & "'"
        DatFld = sql.ExecuteScalar(strSQL)
        ' VB string equality treats an empty string as equal to Nothing, so both a Nothing result
        ' and an empty number fall back to the random TEMP - placeholder.
        If DatFld = Nothing Then
            DatFld = "TEMP - " & New Random().Next()
        End If

        Dim sout As String

        ' The delimiters are tried in this order as regular expressions, stopping at the first
        ' that matches. As a pattern, "." matches any character, so any non-empty number without
        ' "-" or a space stops at "." even when it holds no literal dot.
        Dim delims() As String = New [String]() {"-", " ", "."}
        Dim y As Integer

        Dim delim As String = ""
        y = 0
        Dim mc As Integer
        Dim rg As System.Text.RegularExpressions.Regex

        For Each delim In delims
            rg = New System.Text.RegularExpressions.Regex(delim)
            mc = rg.Matches(DatFld).Count
            If mc > 0 Then
                Exit For
            End If
        Next

        Dim LastPos
        If mc > 0 Then
            ' LastIndexOf searches literally, so it returns -1 when "." was chosen only through
            ' the regex wildcard. The slicing below then treats the whole string as the numeric
            ' tail: 1005 becomes 1006 with an empty prefix.
            LastPos = DatFld.LastIndexOf(delim)
        Else
            LastPos = 0
        End If

        If LastPos >= DatFld.Length Then LastPos = DatFld.Length - 1

        Dim leftPart As String = DatFld.Substring(LastPos + 1)

        ' cntPadding counts the delimiter plus the tail (5 for INV-0099), and textPart keeps
        ' everything up to and including the delimiter (INV-).
        Dim cntPadding As Integer = DatFld.Length - LastPos
        Dim textPart As String = DatFld.Substring(0, DatFld.Length - cntPadding + 1)

        Dim numPart As Long
        If IsNumeric(leftPart) Then
            ' A non-numeric tail leaves numPart at 0, so INV-ABC gives textPart INV- and sout
            ' INV-000.
            numPart = CLng(CDbl(leftPart) + 1)
        End If
        Dim padding As String = ""
        ' Pads with zeros to the tail's original width, cntPadding - 1. A number that outgrows
        ' that width gets no padding, so INV-99 becomes INV-100.
        For y = 1 To cntPadding - numPart.ToString.Length - 1
            padding = padding & "0"
        Next

        sout = textPart & padding & numPart.ToString

        ' With IncReq False nothing is written, and the call only reads and returns the current
        ' number.
        If IncReq = True Then
            ' An in-use candidate is written to project_bill first. Each recursive call then reads
            ' the number last written, writes its own next number and returns the number it read,
            ' so the loop advances one step per call until a returned number is not in use.
            If fp_checkInvoiceNumberInUse(sout) = True Then
                strSQL = "UPDATE project_bill SET invoice_number='" & Replace(sout, "'", "''") & "' WHERE project_id = '" & Replace(pProjectID, "'", "''") & "';"
                sql.ExecuteScalar(strSQL)
                While fp_checkInvoiceNumberInUse(sout) = True
                    sout = projectSpecific_invoiceNumber_increment(pProjectID)
                End While
            End If

            strSQL = "UPDATE project_bill SET invoice_number='" & Replace(sout, "'", "''") & "' WHERE project_id = '" & Replace(pProjectID, "'", "''") & "';"
            sql.ExecuteScalar(strSQL)
        End If

        Return DatFld
    End Function

End Class


Public Class InvoiceLineItem

#Region " Properties "
    Private _invoice_lineitem_id As System.Guid
    Public Property invoice_lineitem_id() As System.Guid
        Get
            Return _invoice_lineitem_id
        End Get
        Set(ByVal Value As System.Guid)
            _invoice_lineitem_id = Value
        End Set
    End Property

    Private _project_id As Nullable(Of System.Guid)
    Public Property project_id() As Nullable(Of System.Guid)
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Nullable(Of System.Guid))
            _project_id = Value
        End Set
    End Property

    Private _invoice_id As Nullable(Of System.Guid)
    Public Property invoice_id() As Nullable(Of System.Guid)
        Get
            Return _invoice_id
        End Get
        Set(ByVal Value As Nullable(Of System.Guid))
            _invoice_id = Value
        End Set
    End Property

    Private _ol_client_id As Nullable(Of Integer)
    Public Property ol_client_id() As Nullable(Of Integer)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _ol_client_id = Value
        End Set
    End Property

    Private _project_phase_id As Nullable(Of System.Guid)
    Public Property project_phase_id() As Nullable(Of System.Guid)
        Get
            Return _project_phase_id
        End Get
        Set(ByVal Value As Nullable(Of System.Guid))
            _project_phase_id = Value
        End Set
    End Property

    Private _project_jobcode_id As Nullable(Of System.Guid)
    Public Property project_jobcode_id() As Nullable(Of System.Guid)
        Get
            Return _project_jobcode_id
        End Get
        Set(ByVal Value As Nullable(Of System.Guid))
            _project_jobcode_id = Value
        End Set
    End Property

    Private _flag_cap As Nullable(Of Integer)
    Public Property flag_cap() As Nullable(Of Integer)
        Get
            Return _flag_cap
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _flag_cap = Value
        End Set
    End Property

    Private _amount As Nullable(Of Double)
    Public Property amount() As Nullable(Of Double)
        Get
            Return _amount
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _amount = Value
        End Set
    End Property

    Private _qblinkid As String
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property

    Private _modify_date As Nullable(Of DateTime)
    Public Property modify_date() As Nullable(Of DateTime)
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _modify_date = Value
        End Set
    End Property

    ''' <summary>
    ''' BoState.New makes gf_Save insert the item; any other state makes gf_Save write nothing.
    ''' </summary>
    Private _State As BoState
    Public Property State() As BoState
        Get
            Return _State
        End Get
        Set(ByVal Value As BoState)
            _State = Value
        End Set
    End Property

    Private _clc_budget_percent As Nullable(Of Double)
    Public Property clc_budget_percent() As Nullable(Of Double)
        Get
            Return _clc_budget_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_budget_percent = Value
        End Set
    End Property

    Private _clc_budget_fees_fixed As Nullable(Of Double)
    Public Property clc_budget_fees_fixed() As Nullable(Of Double)
        Get
            Return _clc_budget_fees_fixed
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_budget_fees_fixed = Value
        End Set
    End Property

    Private _clc_actual_percent As Nullable(Of Double)
    Public Property clc_actual_percent() As Nullable(Of Double)
        Get
            Return _clc_actual_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_actual_percent = Value
        End Set
    End Property

    Private _clc_invoiced_percent As Nullable(Of Double)
    Public Property clc_invoiced_percent() As Nullable(Of Double)
        Get
            Return _clc_invoiced_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_invoiced_percent = Value
        End Set
    End Property

    Private _clc_invoiced_fees_fixed As Nullable(Of Double)
    Public Property clc_invoiced_fees_fixed() As Nullable(Of Double)
        Get
            Return _clc_invoiced_fees_fixed
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_invoiced_fees_fixed = Value
        End Set
    End Property

    Private _invoice_bill_percent As Nullable(Of Double)
    Public Property invoice_bill_percent() As Nullable(Of Double)
        Get
            Return _invoice_bill_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _invoice_bill_percent = Value
        End Set
    End Property

    Private _invoice_bill_fees As Nullable(Of Double)
    Public Property invoice_bill_fees() As Nullable(Of Double)
        Get
            Return _invoice_bill_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _invoice_bill_fees = Value
        End Set
    End Property

    Private _clc_invoiced_fees_remaining As Nullable(Of Double)
    Public Property clc_invoiced_fees_remaining() As Nullable(Of Double)
        Get
            Return _clc_invoiced_fees_remaining
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_invoiced_fees_remaining = Value
        End Set
    End Property

    Private _node_expanded_for_billing As Nullable(Of Integer)
    Public Property node_expanded_for_billing() As Nullable(Of Integer)
        Get
            Return _node_expanded_for_billing
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _node_expanded_for_billing = Value
        End Set
    End Property

    Private _flag_show_on_invoice As Nullable(Of Integer)
    Public Property flag_show_on_invoice() As Nullable(Of Integer)
        Get
            Return _flag_show_on_invoice
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _flag_show_on_invoice = Value
        End Set
    End Property
#End Region

#Region " Contructors "
    ''' <summary>
    ''' Default construction marks the item as new, so gf_Save will insert it.
    ''' </summary>
    Public Sub New()
        _State = BoState.New
    End Sub

    ''' <summary>
    ''' Passing a state other than New, as for an item loaded from storage, keeps gf_Save from
    ''' inserting it.
    ''' </summary>
    Public Sub New(ByVal state As BoState)
        _State = state
    End Sub

#End Region

#Region " Methods "
    ''' <summary> 
    ''' Creates InvoiceLineItem 
    ''' </summary> 
    Public Function gf_Save() As Integer
        Dim clSQL As New SQLNative()
        Try
            Using cn As New SqlClient.SqlConnection(clSQL.ConnectionString)
                If cn.State <> ConnectionState.Open Then cn.Open()

                If State = BoState.New Then
                    ' Only the New state is handled. The connection opened above is passed in,
                    ' with Nothing as the third argument, and the DAL result is returned.
                    Return InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(Me, cn, Nothing)
                End If
            End Using
            ' Reached for any state other than New: nothing is written and 0 is returned. State is
            ' not changed here after an insert.
            Return 0
        Catch sqlExc As System.Data.SqlClient.SqlException
            Throw sqlExc
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

End Class

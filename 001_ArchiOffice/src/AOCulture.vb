Imports System.Globalization
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class AOCulture

    ''' <summary>
    ''' Raw date-format preference as loaded. The DateFormat getter reduces it to one of two .NET
    ''' patterns.
    ''' </summary>
    Private _dateformat As String
    Private _TimeFormat As String
    Private _phoneFormat As String
    Private _PhoneNumberExtensionSpliter As String
    ''' <summary>
    ''' When True, PhoneFormat reports an empty pattern whatever is stored in _phoneFormat.
    ''' </summary>
    Private _NoPhoneFormat As Boolean
    ''' <summary>
    ''' Locale name used to build the session CultureInfo. gf_Reset turns underscores into hyphens
    ''' before use.
    ''' </summary>
    Private _Cultrue As String
    ''' <summary>
    ''' 1 puts the currency symbol after the amount, 0 before it. gf_Reset turns this into
    ''' CultureInfo currency patterns.
    ''' </summary>
    Private _ShowCurrencySymbolOnRight As Int16 = 0
    Private Shared _MyCulture As AOCulture
    ''' <summary>
    ''' Where the currency symbol falls relative to the digits, as worked out by AOCultSymbPos.
    ''' </summary>
    Enum CurrPosition As Integer
        Prefix = 0
        Postfix
    End Enum
    ''' <summary>
    ''' Kinds of display formatting handled by ApplyFormat and RemoveFormat. AOCurrency takes the
    ''' implicit value 3.
    ''' </summary>
    Enum Format As Integer
        AODate = 0
        AODateTime = 1
        AODateLong = 2
        AOCurrency
    End Enum
    Public Property DateFormat() As String
        Get
            ' Only a case-insensitive "DD/MM/YYYY" selects day-first. Anything else, including
            ' Nothing or an empty string, falls back to "MM/dd/yyyy", so this getter never returns
            ' an empty string. The & "" turns Nothing into an empty string before ToUpper.
            If (_dateformat & "").ToUpper = "DD/MM/YYYY" Then Return "dd/MM/yyyy"
            Return "MM/dd/yyyy"
        End Get
        Set(ByVal value As String)
            _dateformat = value
        End Set
    End Property

    Public Property TimeFormat() As String
        Get
            Return _TimeFormat
        End Get
        Set(ByVal value As String)
            _TimeFormat = value
        End Set
    End Property

    Public Property PhoneFormat() As String
        Get
            If NoPhoneFormat Then Return String.Empty ' pretty weird but..done
            Return _phoneFormat
        End Get
        Set(ByVal value As String)
            If _phoneFormat <> value Then _phoneFormat = value
        End Set
    End Property

    Public Property PhoneNumberExtensionSpliter() As String
        Get
            Return _PhoneNumberExtensionSpliter
        End Get
        Set(ByVal value As String)
            _PhoneNumberExtensionSpliter = value
        End Set
    End Property

    Public Property NoPhoneFormat() As Boolean
        Get
            Return _NoPhoneFormat
        End Get
        Set(ByVal value As Boolean)
            _NoPhoneFormat = value
        End Set
    End Property

    Public Property Cultrue() As String
        Get
            Return _Cultrue
        End Get
        Set(ByVal value As String)
            _Cultrue = value
        End Set
    End Property

    Public Property ShowCurrencySymbolOnRight() As Int16
        Get
            Return _ShowCurrencySymbolOnRight
        End Get
        Set(ByVal value As Int16)
            _ShowCurrencySymbolOnRight = value
        End Set
    End Property

    Public ReadOnly Property AOCultInfo() As CultureInfo
        Get
            Return _aoCultureInfo
        End Get
    End Property

    Public ReadOnly Property AOCultSymbPos() As CurrPosition
        Get
            ' Formats 1234 as currency in the session culture and tests its first character. With
            ' the symbol on the right the text starts with the digit "1", giving Postfix. A
            ' leading symbol such as "$" gives Prefix.
            If IsNumeric((1234).ToString("c", _aoCultureInfo).ToCharArray()(0)) Then
                Return CurrPosition.Postfix
            End If
            Return CurrPosition.Prefix
        End Get
    End Property

    ''' <summary>
    ''' Session key for the stored AOCulture instance. It is built from the current SessionID, so it
    ''' needs an active HttpContext and session.
    ''' </summary>
    Public Shared ReadOnly Property CultureID As String
        Get
            Return "AOCultrue" & System.Web.HttpContext.Current.Session.SessionID
        End Get
    End Property
    ''' <summary>
    ''' Separate session key holding the CultureInfo that all number and date formatting in this
    ''' class uses.
    ''' </summary>
    Public Shared ReadOnly Property _AoCultureID As String
        Get
            Return "_AOCultrue" & System.Web.HttpContext.Current.Session.SessionID
        End Get
    End Property

    Public Shared ReadOnly Property MyCulture() As AOCulture
        Get
            ' Lazily creates an empty AOCulture in the session. Values are filled in only by
            ' gf_Reset.
            If System.Web.HttpContext.Current.Session(CultureID) Is Nothing Then
                System.Web.HttpContext.Current.Session(CultureID) = New AOCulture
            End If
            Return System.Web.HttpContext.Current.Session(CultureID)
        End Get
    End Property

    ''' <summary>
    ''' Every shared formatter reads this per-session CultureInfo. When it is missing, it is built
    ''' from the locale name of the session AOCulture. Reaching that through gf_GetAoCulture may
    ''' load the user's preferences first.
    ''' </summary>
    Private Shared Property _aoCultureInfo() As CultureInfo
        Get
            If System.Web.HttpContext.Current.Session(_AoCultureID) Is Nothing Then
                System.Web.HttpContext.Current.Session(_AoCultureID) = New CultureInfo(gf_GetAoCulture.Cultrue & "")
            End If
            Return System.Web.HttpContext.Current.Session(_AoCultureID)
        End Get
        Set(ByVal value As CultureInfo)
            System.Web.HttpContext.Current.Session(_AoCultureID) = value
        End Set
    End Property
    ''' <summary>
    ''' Private constructor, so instances come only from the session-backed MyCulture property.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Shared Function gf_GetAoCulture() As AOCulture

        ' Preferences are read from the locale table only the first time in a session. Later calls
        ' return the cached session instance without touching the data table.
        If System.Web.HttpContext.Current.Session(CultureID) Is Nothing Then
            gf_Reset()
            System.Web.HttpContext.Current.Session(CultureID) = MyCulture
        End If

        Return CType(System.Web.HttpContext.Current.Session(CultureID), AOCulture)
    End Function
    Public Shared Sub gf_Reset()
        _MyCulture = New AOCulture
        ' Only the first row of the locale preference table is used. With no table or no rows, the
        ' properties keep their defaults.
        Dim dt As DataTable = pref_User_functions.gf_GetPreferenceLocaleDataTable

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            MyCulture.PhoneFormat = dt.Rows(0)("phone_number_format").ToString
            MyCulture.Cultrue = dt.Rows(0)("currency_locale").ToString
            MyCulture.DateFormat = dt.Rows(0)("date_format").ToString
            MyCulture.TimeFormat = dt.Rows(0)("time_format").ToString
            MyCulture.PhoneNumberExtensionSpliter = dt.Rows(0)("phone_number_split_extension").ToString

            ' The flag columns are compared as text, and only the string "1" counts as on.
            If dt.Rows(0)("flag_use_no_phone_format").ToString = "1" Then MyCulture.NoPhoneFormat = True
            If dt.Rows(0)("flag_show_currency_to_right").ToString = "1" Then
                MyCulture.ShowCurrencySymbolOnRight = 1
            Else : MyCulture.ShowCurrencySymbolOnRight = 0
            End If
        End If
        ' Runs whether or not a preference row was found. A stored locale such as "en_US" becomes
        ' "en-US" for the CultureInfo constructor. A missing locale becomes "", which gives the
        ' invariant culture.
        MyCulture.Cultrue = (MyCulture.Cultrue & "").Replace("_", "-")
        ' Replaces the session CultureInfo. The following lines change this same instance's
        ' currency patterns, so the symbol-position preference overrides the locale default.
        _aoCultureInfo = New CultureInfo(MyCulture.Cultrue)
        If MyCulture.ShowCurrencySymbolOnRight = 1 Then
            ' Pattern 1 is "n$" and negative pattern 4 is "(n$)", so 1234.5 in en-US shows as
            ' "1,234.50$" and -5 as "(5.00$)". Patterns 0 and 0 below give "$1,234.50" and
            ' "($5.00)".
            _aoCultureInfo.NumberFormat.CurrencyPositivePattern = 1
            _aoCultureInfo.NumberFormat.CurrencyNegativePattern = 4
        Else
            _aoCultureInfo.NumberFormat.CurrencyPositivePattern = 0
            _aoCultureInfo.NumberFormat.CurrencyNegativePattern = 0
        End If
    End Sub

    Public Shared Function gf_ApplyCurrencyFormat(ByVal value As Object, Optional ByVal pDecPlaces As Integer = 2) As String
        Dim dPVal As Decimal
        ' Makes sure the session culture exists before _aoCultureInfo is read.
        gf_GetAoCulture()
        Try
            If value Is Nothing Then Return "0"
            ' Nothing, non-numeric text and any exception all come back as the string "0", not as
            ' an error.
            If Not IsNumeric(value.ToString) Then Return "0"
            value = CDec(value)
            If Decimal.TryParse(value, dPVal) Then
                ' "c" plus the digit count, e.g. "c2", formats with the session culture's symbol,
                ' separators and the patterns set in gf_Reset.
                Return dPVal.ToString("c" & pDecPlaces, _aoCultureInfo)
            Else : Return value
            End If
        Catch ex As Exception
            Return "0"
        End Try
    End Function



    Public Shared Function gf_ApplyPercentageFormat(ByVal value As Object, Optional ByVal pDecPlaces As Integer = 2) As String
        Dim dPVal As Decimal
        gf_GetAoCulture()
        Try
            If value Is Nothing Then Return "0"
            If Not IsNumeric(value.ToString) Then Return "0"
            value = CDec(value)
            If Decimal.TryParse(value, dPVal) Then
                ' "P" multiplies by 100 and appends the culture's percent sign, so 0.125 with two
                ' places becomes 12.50 with the percent symbol placed per the culture.
                Return dPVal.ToString("P" & pDecPlaces, _aoCultureInfo)
            Else : Return value
            End If
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    Public Shared Function gf_ApplyDecimalFormat(ByVal value As Object, Optional ByVal pDecPlaces As Integer = 2) As String
        Dim dPVal As Decimal
        gf_GetAoCulture()
        Try
            If value Is Nothing Then Return "0"
            If Not IsNumeric(value.ToString) Then Return "0"
            value = CDec(value)
            If Decimal.TryParse(value, dPVal) Then
                ' "f" gives fixed-point output with no group separators. With two places, 1234.5
                ' becomes "1234.50", using the session culture's decimal separator.
                Return dPVal.ToString("f" & pDecPlaces, _aoCultureInfo)
            Else : Return value
            End If
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    Public Shared Function gf_getCurrencySymbol() As String
        ' Reads _aoCultureInfo directly. The property getter builds the culture lazily if the
        ' session has none yet.
        Return _aoCultureInfo.NumberFormat.CurrencySymbol
    End Function

    Public Shared Function gf_getDecimalSeparator() As String
        Return _aoCultureInfo.NumberFormat.CurrencyDecimalSeparator
    End Function

    ''' <summary>
    ''' A lone String argument binds to this overload rather than the Object one. The text is parsed
    ''' with the server's current culture and re-emitted in the session culture's general format. It
    ''' is left untouched unless the locale name contains a hyphen.
    ''' </summary>
    Public Shared Function gf_ApplyDecimalFormat(ByVal value As String) As String
        Dim dPVal As Decimal
        gf_GetAoCulture()
        If Decimal.TryParse(value, dPVal) AndAlso MyCulture.Cultrue <> "" AndAlso MyCulture.Cultrue.Contains("-") Then
            Return dPVal.ToString(_aoCultureInfo)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Turns currency text shown in the session culture into a Decimal, by stripping the symbol and
    ''' mapping separators to the server's current culture before parsing. Empty input, bad input
    ''' and any exception all yield 0.
    ''' </summary>
    Public Shared Function gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(ByVal value As String) As Decimal
        If String.IsNullOrEmpty(value) Then Return 0
        Try
            value = value.Replace(_aoCultureInfo.NumberFormat.CurrencySymbol, "")
            value = value.Trim()

            ' A "." group separator is removed outright before any "," is mapped. This keeps it
            ' from becoming a decimal point. Example: de-DE text "1.234,56 €" goes to "1234,56",
            ' then under an en-US server to "1234.56", which parses to 1234.56.
            If _aoCultureInfo.NumberFormat.CurrencyGroupSeparator = "." Then
                value = value.Replace(".", "")
            End If
            If _aoCultureInfo.NumberFormat.CurrencyDecimalSeparator = "," Then
                value = value.Replace(_aoCultureInfo.NumberFormat.CurrencyDecimalSeparator, CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
            End If
            ' For cultures whose separators are not "." and ",", each separator is mapped to the
            ' server culture's one. When both cultures are the same, these replacements change
            ' nothing.
            If _aoCultureInfo.NumberFormat.CurrencyGroupSeparator <> "." Then
                value = value.Replace(_aoCultureInfo.NumberFormat.CurrencyGroupSeparator, CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator)
            End If
            If _aoCultureInfo.NumberFormat.CurrencyDecimalSeparator <> "," Then
                value = value.Replace(_aoCultureInfo.NumberFormat.CurrencyDecimalSeparator, CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
            End If
            value = value.Trim()
            ' Parses with the server's current culture. NumberStyles.Currency also accepts its
            ' symbol, a sign, parentheses and surrounding white space.
            Return Decimal.Parse(value, NumberStyles.Currency)

        Catch fe As FormatException
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function


    Public Shared Function gf_ConvertAODecToSysDecValue(ByVal value As String) As Decimal
        If String.IsNullOrEmpty(value) Then Return 0

        Try
            value = value.Replace(_aoCultureInfo.NumberFormat.CurrencySymbol, "")
            ' The first attempt uses the session culture but allows only digits, a decimal point
            ' and group separators. A sign or surrounding spaces make it fail and fall through to
            ' the remapping path.
            Dim style = NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands
            If Decimal.TryParse(value, style, _aoCultureInfo, Nothing) Then
                Return Decimal.Parse(value, style, _aoCultureInfo)
            End If
            ' Fallback: maps the session culture's number separators to the server's and parses
            ' leniently. For a de-DE session on an en-US server, "-1,5" fails the strict attempt,
            ' becomes "-1.5", and returns -1.5.
            value = value.Replace(_aoCultureInfo.NumberFormat.NumberGroupSeparator, CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator)
            value = value.Replace(_aoCultureInfo.NumberFormat.NumberDecimalSeparator, CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

            Return Decimal.Parse(value.Trim, NumberStyles.Currency)


        Catch fe As FormatException
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Shared Function gf_ApplyDateFormat(ByVal value As String) As String
        gf_GetAoCulture()
        Try
            If String.IsNullOrEmpty(value) Then Return value
            Dim date1 As DateTime
            ' Text that is not a date is formatted as today's date rather than rejected. Only null
            ' or empty input comes back unchanged.
            If Not DateTime.TryParse(value, date1) Then date1 = Today

            If String.IsNullOrEmpty(MyCulture.DateFormat) = False Then
                If MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                    ' In a custom format, "/" is replaced by the current culture's date separator.
                    ' Replacing it back forces a literal slash, so a server using "." still yields
                    ' "MM/dd/yyyy" text with slashes.
                    Return String.Format("{0:MM/dd/yyyy}", date1).Replace(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator, "/")
                ElseIf MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                    Return String.Format("{0:dd/MM/yyyy}", date1).Replace(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator, "/")
                End If

            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function gf_ApplyDateTimeFormat(ByVal value As Date, format As Format) As String
        gf_GetAoCulture()
        If format = Format.AODateLong Then
            ' The long form takes the first three letters of the localized day name. The length
            ' check keeps Substring from failing on day names shorter than three characters; those
            ' use the full-name pattern below.
            If value.ToString("dddd", _aoCultureInfo).Length > 2 Then

                ' Right-to-left cultures get year before day after the month name, e.g. "Mon,
                ' <month> yyyy,dd" instead of "Mon, <month> dd,yyyy".
                If _aoCultureInfo.TextInfo.IsRightToLeft = True Then
                    Return value.ToString("dddd", _aoCultureInfo).Substring(0, 3) & value.ToString(", MMMM yyyy,dd", _aoCultureInfo)
                Else
                    Return value.ToString("dddd", _aoCultureInfo).Substring(0, 3) & value.ToString(", MMMM dd,yyyy", _aoCultureInfo)
                End If
            Else
                Return value.ToString("dddd, MMMM dd,yyyy", _aoCultureInfo)
            End If
        Else
            ' For AODate and AODateTime, the value is rendered with a fixed English culture's
            ' default date-and-time pattern. en-US gives month-first with AM/PM, and en-GB gives
            ' day-first with a 24-hour clock.
            If String.IsNullOrEmpty(MyCulture.DateFormat) = False Then
                If MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                    Return value.ToString(New CultureInfo("en-US"))
                ElseIf MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then

                    Return value.ToString(New CultureInfo("en-GB"))
                End If
            End If
        End If
        Return value.ToShortDateString
    End Function

    Public Shared Function gf_ConvertToSystemDate(ByVal value As String) As DateTime
        gf_GetAoCulture()
        Try
            Dim datevalue As Date
            ' Pads the first two slash-separated parts to two digits so the exact two-digit
            ' patterns below can match. For example "3/5/yyyy" becomes "03/05/yyyy". The year part
            ' is not padded.
            If value.Contains("/") Then
                Dim strtdates() = value.Split("/")
                strtdates(0) = If(strtdates(0).Length < 2, "0" & strtdates(0), strtdates(0))
                strtdates(1) = If(strtdates(1).Length < 2, "0" & strtdates(1), strtdates(1))
                value = String.Join("/", strtdates)
            End If

            If String.IsNullOrEmpty(MyCulture.DateFormat) = False Then
                If MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                    ' Month-first users: the exact pattern is tried under two English cultures,
                    ' then a general parse with the server culture.
                    If Date.TryParseExact(value, "MM/dd/yyyy", (System.Globalization.CultureInfo.GetCultureInfo("en-US")), DateTimeStyles.None, datevalue) Then
                        Return datevalue
                    ElseIf Date.TryParseExact(value, "MM/dd/yyyy", (System.Globalization.CultureInfo.GetCultureInfo("en-GB")), DateTimeStyles.None, datevalue) Then
                        Return datevalue
                    ElseIf Date.TryParse(value, datevalue) Then
                        Return datevalue
                    End If
                ElseIf MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                    ' Day-first users: the exact patterns use the server culture, where "/" means
                    ' its date separator. Day-first is tried, then month-first, then a general
                    ' parse.
                    If Date.TryParseExact(value, "dd/MM/yyyy", CultureInfo.CurrentCulture, DateTimeStyles.None, datevalue) Then
                        Return datevalue
                    ElseIf Date.TryParseExact(value, "MM/dd/yyyy", CultureInfo.CurrentCulture, DateTimeStyles.None, datevalue) Then
                        Return datevalue
                    ElseIf Date.TryParse(value, datevalue) Then
                        Return datevalue
                    End If
                End If


            End If
            ' Reached when no earlier attempt matched. A failure here, or a Nothing input, is
            ' caught and turned into today's date rather than raised.
            Return Date.Parse(value, System.Globalization.CultureInfo.GetCultureInfo("en-US"))

        Catch ex As Exception
            Return Now.Date
        End Try
    End Function


    Public Shared Sub gf_AddDateFormatAndCurrencyInfo(ByRef sender As System.Web.UI.Page)
        gf_GetAoCulture()
        If _aoCultureInfo IsNot Nothing Then
            ' The currency fields are created only together with a new container. If the container
            ' already exists, the fields are assumed to be there, and each is looked up before
            ' being written.
            If sender.FindControl("crInfocontainer") Is Nothing Then
                lf_addCurrencyFields(sender)
            End If

            Dim Container As Web.UI.WebControls.Panel = CType(sender.Form.FindControl("crInfocontainer"), Web.UI.WebControls.Panel)
            Dim numInfo As NumberFormatInfo = _aoCultureInfo.NumberFormat
            ' These hidden fields expose the session culture's currency symbol, a sample formatted
            ' amount and its separators to the page.
            If Container.FindControl("CrSymbol") IsNot Nothing Then DirectCast(Container.FindControl("CrSymbol"), System.Web.UI.WebControls.HiddenField).Value = numInfo.CurrencySymbol
            Dim testCurr As New Decimal(-539301320, 2, 0, False, 3)
            If Container.FindControl("crTestValue") IsNot Nothing Then DirectCast(Container.FindControl("crTestValue"), System.Web.UI.WebControls.HiddenField).Value = (testCurr.ToString("c", _aoCultureInfo))
            If Container.FindControl("CrDecimalSeperator") IsNot Nothing Then DirectCast(Container.FindControl("CrDecimalSeperator"), System.Web.UI.WebControls.HiddenField).Value = numInfo.CurrencyDecimalSeparator
            If Container.FindControl("CrGroupSeperator") IsNot Nothing Then DirectCast(Container.FindControl("CrGroupSeperator"), System.Web.UI.WebControls.HiddenField).Value = numInfo.CurrencyGroupSeparator
            ' The date-format field is added or refreshed on every call, unlike the currency
            ' fields.
            lf_addAODateFields(sender)
        End If
    End Sub

    Public Shared Sub gf_AddSystemCurrencyInfo(ByRef sender As System.Web.UI.Page)
        ' Fills the "sys" hidden fields with the server's current-culture separators and symbol.
        ' Each field is written only when FindControl locates it.
        If _aoCultureInfo IsNot Nothing Then
            If sender.FindControl("sysInfocontainer") Is Nothing Then
                lf_addSysCurrencyFields(sender)
            End If

            Dim Container As Web.UI.WebControls.Panel = CType(sender.Form.FindControl("sysInfocontainer"), Web.UI.WebControls.Panel)
            Dim numInfo As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat

            'to add system currency format
            If Container.FindControl("sysSymbol") IsNot Nothing Then DirectCast(Container.FindControl("sysSymbol"), System.Web.UI.WebControls.HiddenField).Value = numInfo.CurrencySymbol
            Dim testCurr As New Decimal(-539301320, 2, 0, False, 3)
            If Container.FindControl("sysTestValue") IsNot Nothing Then DirectCast(Container.FindControl("sysTestValue"), System.Web.UI.WebControls.HiddenField).Value = ((123456.256).ToString("c", _aoCultureInfo))
            If Container.FindControl("sysDecimalSeperator") IsNot Nothing Then DirectCast(Container.FindControl("sysDecimalSeperator"), System.Web.UI.WebControls.HiddenField).Value = numInfo.CurrencyDecimalSeparator
            If Container.FindControl("sysGroupSeperator") IsNot Nothing Then DirectCast(Container.FindControl("sysGroupSeperator"), System.Web.UI.WebControls.HiddenField).Value = numInfo.CurrencyGroupSeparator

            ' Number separators are published as well as currency ones, because the two can differ
            ' within one culture.
            If Container.FindControl("NumDecimalSeperator") IsNot Nothing Then DirectCast(Container.FindControl("NumDecimalSeperator"), System.Web.UI.WebControls.HiddenField).Value = numInfo.NumberDecimalSeparator
            If Container.FindControl("NumGroupSeperator") IsNot Nothing Then DirectCast(Container.FindControl("NumGroupSeperator"), System.Web.UI.WebControls.HiddenField).Value = numInfo.NumberGroupSeparator

        End If
    End Sub
    ''' <summary>
    ''' Adds the four currency hidden fields without checking for existing ones. Callers invoke it
    ''' only when the container was just created, so IDs are not duplicated.
    ''' </summary>
    Public Shared Sub lf_addCurrencyFields(ByRef sender As System.Web.UI.Page)
        Dim container As Web.UI.WebControls.Panel = lf_AddContainer(sender)

        Dim hdnCurrencySymbol As New System.Web.UI.WebControls.HiddenField
        hdnCurrencySymbol.ID = "CrSymbol"
        container.Controls.Add(hdnCurrencySymbol)

        Dim hdnDecimalSeperator As New System.Web.UI.WebControls.HiddenField
        hdnDecimalSeperator.ID = "CrDecimalSeperator"
        container.Controls.Add(hdnDecimalSeperator)

        Dim hdnGroupSeperator As New System.Web.UI.WebControls.HiddenField
        hdnGroupSeperator.ID = "CrGroupSeperator"
        container.Controls.Add(hdnGroupSeperator)

        Dim hdnTestValue As New System.Web.UI.WebControls.HiddenField
        hdnTestValue.ID = "crTestValue"
        container.Controls.Add(hdnTestValue)
    End Sub
    Public Shared Sub lf_addSysCurrencyFields(ByRef sender As System.Web.UI.Page)
        Dim container As Web.UI.WebControls.Panel = lf_AddContainer(sender)

        Dim hdnCurrencySymbol As New System.Web.UI.WebControls.HiddenField
        hdnCurrencySymbol.ID = "sysSymbol"
        container.Controls.Add(hdnCurrencySymbol)

        Dim hdnDecimalSeperator As New System.Web.UI.WebControls.HiddenField
        hdnDecimalSeperator.ID = "sysDecimalSeperator"
        container.Controls.Add(hdnDecimalSeperator)

        Dim hdnGroupSeperator As New System.Web.UI.WebControls.HiddenField
        hdnGroupSeperator.ID = "sysGroupSeperator"
        container.Controls.Add(hdnGroupSeperator)

        Dim hdnTestValue As New System.Web.UI.WebControls.HiddenField
        hdnTestValue.ID = "sysTestValue"
        container.Controls.Add(hdnTestValue)
    End Sub

    Public Shared Sub lf_addAODateFields(ByRef sender As System.Web.UI.Page)
        Dim container As Web.UI.WebControls.Panel = lf_AddContainer(sender)
        ' Updates the field in place if present, otherwise adds it. The stored value is the
        ' uppercased pattern, e.g. "dd/MM/yyyy" becomes "DD/MM/YYYY".
        If container.FindControl("AODateFormat") IsNot Nothing Then
            CType(container.FindControl("AODateFormat"), System.Web.UI.WebControls.HiddenField).Value = MyCulture.DateFormat.ToUpper
        Else
            Dim hdnDateFormat As New System.Web.UI.WebControls.HiddenField
            hdnDateFormat.ID = "AODateFormat"
            hdnDateFormat.Value = MyCulture.DateFormat.ToUpper
            container.Controls.Add(hdnDateFormat)
        End If
    End Sub


    ''' <summary>
    ''' Returns the existing hidden panel, or creates one. The new panel uses style display:none and
    ''' is appended to the page form. The field helpers all go through here so they share one
    ''' container.
    ''' </summary>
    Public Shared Function lf_AddContainer(ByRef sender As System.Web.UI.Page) As Web.UI.WebControls.Panel
        If sender.FindControl("crInfocontainer") Is Nothing Then
            Dim container As New System.Web.UI.WebControls.Panel
            container.ID = "crInfocontainer"
            container.Style.Add("display", "none")

            sender.Form.Controls.Add(container)
            Return container
        Else
            Return CType(sender.FindControl("crInfocontainer"), Web.UI.WebControls.Panel)

        End If
    End Function
    Public Shared Sub gf_AddDateFormatInfo(ByRef sender As System.Web.UI.Page)

        gf_GetAoCulture()
        If _aoCultureInfo IsNot Nothing Then
            ' Ensures the container exists before lf_addAODateFields looks inside it. That helper
            ' would create it anyway.
            If sender.FindControl("crInfocontainer") Is Nothing Then
                lf_AddContainer(sender)
            End If

            Dim Container As Web.UI.WebControls.Panel = CType(sender.Form.FindControl("crInfocontainer"), Web.UI.WebControls.Panel)
            Dim numInfo As NumberFormatInfo = _aoCultureInfo.NumberFormat

            lf_addAODateFields(sender)
        End If
    End Sub

    ''' <summary>
    ''' Overload for the range-selector control: the date-format field is placed directly in the
    ''' selector's own Controls instead of the page container.
    ''' </summary>
    Public Shared Sub gf_AddDateFormatInfo(ByRef sender As DateTimeRangeSelector)

        gf_GetAoCulture()
        If _aoCultureInfo IsNot Nothing Then
            Dim _cultInfo As Globalization.NumberFormatInfo = _aoCultureInfo.NumberFormat
            If sender.FindControl("AODateFormat") Is Nothing Then
                Dim hdnDateFormat As New System.Web.UI.WebControls.HiddenField
                hdnDateFormat.ID = "AODateFormat"
                hdnDateFormat.Value = MyCulture.DateFormat.ToUpper
                sender.Controls.Add(hdnDateFormat)
            Else
                CType(sender.FindControl("AODateFormat"), System.Web.UI.WebControls.HiddenField).Value = MyCulture.DateFormat.ToUpper
            End If
        End If
    End Sub

    'apply AO Format ui after save
    Public Shared Sub gf_ApplyFormat(ByVal AOformat As Format, ByVal ParamArray _cntr() As Control)
        For Each cntrl As Control In _cntr
            ' Controls are matched by exact runtime type name, so a subclass with a different name
            ' falls to Case Else and is left unformatted.
            Select Case cntrl.GetType.Name
                Case "TextBox"
                    If AOformat = Format.AODateLong Then
                        ' Before a long-date TextBox is reformatted, its raw text is copied into a
                        ' sibling HiddenField named "<ID>_HdenValue" when one exists, so the
                        ' unformatted value survives.
                        If (CType(cntrl, TextBox).Page.FindControl(cntrl.ID & "_HdenValue") IsNot Nothing) Then
                            CType(cntrl.Page.FindControl(cntrl.ID & "_HdenValue"), HiddenField).Value = CType(cntrl, TextBox).Text
                        End If
                    End If
                    CType(cntrl, TextBox).Text = ApplyFormat(CType(cntrl, TextBox).Text, AOformat)
                Case "Label"
                    CType(cntrl, Label).Text = ApplyFormat(CType(cntrl, Label).Text, AOformat)
                Case "Hidden", "HiddenField"
                    CType(cntrl, HiddenField).Value = ApplyFormat(CType(cntrl, HiddenField).Value, AOformat)
                ' Name of the compiled range-selector user control. Each of its two dates is
                ' converted to text with CStr, reformatted, and written back through
                ' lf_SetTextBoxDate.
                Case "datetimerangeselector_ascx"
                    Dim rangeSelector As DateTimeRangeSelector = CType(cntrl, DateTimeRangeSelector)
                    If rangeSelector.ToDate IsNot Nothing Then
                        rangeSelector.lf_SetTextBoxDate(DateTimeRangeSelector.DateType.ToDate, ApplyFormat(CStr(rangeSelector.ToDate.Value), AOformat))
                    End If

                    If rangeSelector.FromDate IsNot Nothing Then
                        rangeSelector.lf_SetTextBoxDate(DateTimeRangeSelector.DateType.FromDate, ApplyFormat(CStr(rangeSelector.FromDate.Value), AOformat))
                    End If


                Case Else
            End Select

        Next
    End Sub
    'apply AO Format ui value

    Public Shared Function ApplyFormat(ByVal _value As String, ByVal _aoformat As Format)
        If Not String.IsNullOrEmpty(_value) Then
            Dim decVal1 As Decimal
            Dim datval As Date
            Select Case _aoformat
                Case Format.AOCurrency
                    ' Plain text is parsed with the server culture first. Only if that fails is it
                    ' treated as session-culture currency text, which yields 0 when unparseable.
                    If Not Decimal.TryParse(_value, decVal1) Then decVal1 = gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(_value)
                    ' Zero, including text that could not be parsed, is returned as a formatted
                    ' zero, e.g. "$0.00" for en-US. Other amounts get two decimals.
                    If decVal1 <> 0 Then
                        _value = gf_ApplyCurrencyFormat(decVal1, 2)
                    Else : Return gf_ApplyCurrencyFormat("0.00", 2)
                    End If


                Case Format.AODate
                    ' Text that does not parse as a date is returned unchanged, unlike
                    ' gf_ApplyDateFormat, which would substitute today.
                    If Date.TryParse(_value, datval) Then
                        _value = gf_ApplyDateFormat(_value)
                    Else : Return _value
                    End If
                Case Format.AODateTime, Format.AODateLong
                    ' The string is converted implicitly to a Date when passed to
                    ' gf_ApplyDateTimeFormat.
                    If Date.TryParse(_value, datval) Then _value = gf_ApplyDateTimeFormat(_value, _aoformat) Else Return _value
            End Select
        End If
        Return _value
    End Function

    'remove AO Format ui after save
    Public Shared Sub gf_RemoveFormat(ByVal AOformat As Format, ByVal ParamArray _cntr() As Control)
        For Each cntrl As Control In _cntr
            Select Case cntrl.GetType.Name
                Case "TextBox"
                    CType(cntrl, TextBox).Text = RemoveFormat(CType(cntrl, TextBox).Text, AOformat)
                Case "Label"
                    CType(cntrl, Label).Text = RemoveFormat(CType(cntrl, Label).Text, AOformat)
                ' "Hidden" and "HiddenField" are handled the same way. Range selectors are not
                ' handled here and fall through unchanged.
                Case "Hidden"
                    CType(cntrl, HiddenField).Value = RemoveFormat(CType(cntrl, HiddenField).Value, AOformat)
                Case "HiddenField"
                    CType(cntrl, HiddenField).Value = RemoveFormat(CType(cntrl, HiddenField).Value, AOformat)

                Case Else
            End Select

        Next
    End Sub

    'remove AO Format ui value
    Public Shared Function RemoveFormat(ByVal _value As String, ByVal _aoformat As Format)
        If Not String.IsNullOrEmpty(_value) Then
            Select Case _aoformat
                Case Format.AOCurrency
                    ' Returns a Decimal or Date boxed as Object. When callers assign it to Text or
                    ' Value, it is turned back into a string in the server's current culture. For
                    ' example, a de-DE "1.234,56 €" becomes "1234.56" on an en-US server.
                    ' AODateLong has no case and leaves the text unchanged.
                    Return gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(_value)

                Case Format.AODate
                    Return gf_ConvertToSystemDate(_value)
                Case Format.AODateTime
                    Return gf_ConvertToSystemDate(_value)
            End Select
        End If
        Return _value
    End Function

#Region "Page State Save"

    Private Shared Function lf_SqlText(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        ' Nothing becomes an empty string. Each single quote is doubled so the text can sit inside
        ' a single-quoted SQL literal.
        Return value.ToString.Replace("'", "''")
    End Function

    Public Shared Sub gf_SaveUserPageView(ByRef sender As System.Web.UI.Page, ByVal sendermodule As Security.SecModules, ByVal tabName As String, Optional ByVal id As String = "")
        Try
            ' Nothing is saved unless the user's maintain-state flag is on. Any error, including a
            ' database failure, is swallowed silently.
            If gf_flag_maintain_state(sender) = False Then Exit Sub

            ' Upsert: the row for this user and uppercased module name is updated first, and a new
            ' row is inserted only when the update reports 0.
            If mdlData.gf_ExecuteQuery(CType(sender.Session("cnGlobal"), SqlClient.SqlConnection), "UPDATE user_Registry SET selected_tab='" & lf_SqlText(tabName) & "' ,selectedID='" & lf_SqlText(id) & "'  where user_id='" & lf_SqlText(sender.Session("gs_user_id")) & "' and module_name='" & sendermodule.ToString.ToUpper() & "'") = 0 Then
                mdlData.gf_ExecuteQuery(CType(sender.Session("cnGlobal"), SqlClient.SqlConnection), "INSERT INTO  user_Registry (user_id,module_name, selected_tab,selectedID) VALUES('" & lf_SqlText(sender.Session("gs_user_id")) & "' ,'" & sendermodule.ToString.ToUpper() & "','" & lf_SqlText(tabName) & "','" & lf_SqlText(id) & "')")
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub gf_SetUserPageView(ByRef sender As System.Web.UI.Page, ByVal sendermodule As Security.SecModules)
        Try
            If gf_flag_maintain_state(sender) = False Then Exit Sub
            ' Restoration is skipped when the request already carries navigation state, or when it
            ' is itself the result of a restore.
            If gf_PageHasState(sender, sendermodule) Then Exit Sub
            Dim dt As DataTable = TypeHelper.gf_GetDataTable("SELECT selected_tab,selectedid FROM user_Registry where user_id='" & lf_SqlText(sender.Session("gs_user_id")) & "' and module_name='" & sendermodule.ToString.ToUpper & "'")
            ' Set before any row is examined. After one attempt, gf_PageHasState returns True for
            ' this module and further restores are skipped until another module overwrites this
            ' session value.
            System.Web.HttpContext.Current.Session("DetailPage") = sendermodule.ToString
            For Each r As Object In dt.Rows
                Dim Pagetostay As String
                Select Case sendermodule
                    Case Security.SecModules.TimeExpense
                        ' Every target URL carries PVR=1, so the transferred page sees
                        ' gf_PageHasState as True and does not redirect again.
                        Pagetostay = "../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=" & r("selected_tab") & "&id=" & r("selectedID") & "&PVR=1"
                        If r("selected_tab") = "TEList" Then
                            Pagetostay = "../TimeExpense/TEList.aspx?Page=Time&PVR=1"
                        End If


                    Case Security.SecModules.Contacts
                        ' The "List" tab is the default view, so the loop exits without any
                        ' transfer.
                        If r("selected_tab") <> "List" Then
                            Pagetostay = "../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & r("selectedID") & "&cancel=" & r("selected_tab") & "&ContactStatus=True&PVR=1"
                        Else
                            Exit For
                        End If
                    Case Security.SecModules.Calendar
                        Pagetostay = "../Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=" & r("selected_tab") & "&pEventID=" & r("selectedID") & "&PVR=1"
                        If r("selected_tab") = "Calendar" Then Exit For
                        ' If the request already shows the saved tab, the method returns instead
                        ' of transferring the page to itself.
                        If sender.Request.QueryString("SelectedTab") IsNot Nothing AndAlso sender.Request.QueryString("SelectedTab") = r("selected_tab") Then Exit Sub
                        If r("selected_tab") = "MyList" Then
                            Pagetostay = "../Cal/EventList.aspx?Page=Calendar&PVR=1"
                        End If
                    Case Security.SecModules.Projects
                        Pagetostay = "../Project/ProjectDetailView.aspx?Page=Project&_setTab=" & r("selected_tab") & "&pid=" & r("selectedID") & "&PVR=1"
                        If r("selected_tab") = "MyList" Then Exit For
                        If sender.Request.QueryString("SelectedTab") IsNot Nothing AndAlso sender.Request.QueryString("SelectedTab") = r("selected_tab") Then Exit Sub
                    Case Security.SecModules.Preferances
                        Pagetostay = r("selected_tab")
                        If Not String.IsNullOrEmpty(Pagetostay) Then
                            ' Preferences are restored on the client side. The saved tab text is
                            ' JavaScript-encoded into a startup script that sets sNodeText.
                            Pagetostay = "<script type=""text/javascript"">  sNodeText='" & System.Web.HttpUtility.JavaScriptStringEncode(Pagetostay) & "';  </script>"
                            sender.ClientScript.RegisterStartupScript(sender.GetType, "RestoreView", Pagetostay, False)
                        End If
                        Exit Sub
                    Case Security.SecModules.Reports
                        ' The saved tab is used as a TreeView value path. If the node is found, it
                        ' is selected and its ancestors are expanded. A missing tree control
                        ' throws, and the empty Catch ignores it.
                        Dim node As Web.UI.WebControls.TreeNode = CType(sender.FindControl("tvStandardReports"), System.Web.UI.WebControls.TreeView).FindNode(r("selected_tab"))
                        If node Is Nothing Then Exit Sub
                        node.Selected = True
                        expandeNodeParent(node)
                        Exit Sub
                    Case Security.SecModules.BillingPayments
                        If r("selected_tab") = "projectsTab" Then Exit Sub

                        Pagetostay = "../Billing/Billing.aspx?Page=Billing&SelTab=" & r("selected_tab") & "&pid=" & r("selectedID") & "&PVR=1"

                    Case Else
                        ' Modules without a case here never restore a saved view.
                        Exit Sub
                End Select

                ' Server.Transfer ends the current request, so Exit For is normally not reached
                ' after a transfer.
                sender.Server.Transfer(Pagetostay)
                Exit For

            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recurses to the root first, so nodes expand from the top down to the given node.
    ''' </summary>
    Private Shared Sub expandeNodeParent(ByRef node As Web.UI.WebControls.TreeNode)
        If node.Parent IsNot Nothing Then
            expandeNodeParent(node.Parent)
        End If
        node.Expand()

    End Sub

    Public Shared Function gf_PageHasState(ByRef sender As System.Web.UI.Page, ByVal sendermodule As Security.SecModules) As Boolean
        Try
            ' PVR=1 marks a request produced by gf_SetUserPageView. Search and log links also
            ' count as having state.
            If sender.Request.QueryString("PVR") IsNot Nothing AndAlso sender.Request.QueryString("PVR") = "1" Then
                Return True
            ElseIf sender.Request.QueryString("requestFromSearch") IsNot Nothing OrElse sender.Request.QueryString("LogPage") IsNot Nothing Then
                Return True
            End If

            ' Each module has its own query-string markers that show the page was opened
            ' deliberately and should not be redirected.
            Select Case sendermodule
                Case Security.SecModules.TimeExpense
                    If (sender.Request.QueryString("destinationpage") IsNot Nothing) Then
                        System.Web.HttpContext.Current.Session("DetailPage") = sendermodule.ToString
                        Return True
                    End If
                Case Security.SecModules.Contacts
                    If (sender.Request.QueryString("List") IsNot Nothing) Then
                        Return True
                    ElseIf (sender.Request.QueryString("AssignContact") IsNot Nothing) Then
                        Return True
                    End If

                Case Security.SecModules.Calendar
                    If (sender.Request.QueryString("SelectedTab") IsNot Nothing) Then
                        ' A Calendar request only counts as having state when it asks for a tab
                        ' other than the default "Calendar" view.
                        If sender.Request.QueryString("SelectedTab") <> "Calendar" Then
                            Return True
                        End If
                    End If

                Case Security.SecModules.Projects
                    If (sender.Request.QueryString("_setTab") IsNot Nothing) Then
                        Return True
                    ElseIf (sender.Request.QueryString("ListType") IsNot Nothing) Then
                        Return True
                    End If
                Case Security.SecModules.BillingPayments
                    If (sender.Request.QueryString("SelTab") IsNot Nothing) Then
                        Return True
                    End If


            End Select
            ' Falls back to the session marker written by gf_SetUserPageView, so a module already
            ' restored once in this session counts as having state.
            If System.Web.HttpContext.Current.Session("DetailPage") IsNot Nothing Then
                If System.Web.HttpContext.Current.Session("DetailPage") = sendermodule.ToString Then Return True

            End If
            Return False
        Catch ex As Exception
        End Try
    End Function

    Public Shared Function gf_flag_maintain_state(ByRef sender As System.Web.UI.Page) As Boolean
        Try
            ' The flag is queried once and cached in the session. An empty or missing cached value
            ' triggers a fresh query.
            If sender.Session("maintain_state") Is Nothing OrElse String.IsNullOrEmpty(sender.Session("maintain_state").ToString()) Then
                Dim sSQLCmd As Object = "SELECT isnull(flag_maintain_state,0) FROM [user_table] WHERE [user_id] = '" & lf_SqlText(sender.Session("gs_user_id")) & "';"
                sender.Session("maintain_state") = mdlData.gf_ExecuteQueryScalar(sSQLCmd, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            End If
            ' The scalar may come back as an integer or a boolean, so both "1" and "True" count as
            ' on. A Nothing result makes ToString throw; the Catch returns False, and the next
            ' call queries again.
            Return sender.Session("maintain_state").ToString() = "1" OrElse sender.Session("maintain_state").ToString() = "True"
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region


End Class
